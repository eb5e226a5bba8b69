Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Public Class FilterPageExpense
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Code Analysis - 25-Apr-08

        'If the user is logged on with the wrong security version (EC or EL), trap it and kick back to the logon page
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then

            ' The page title and the heading both use the per-site custom label.
            Me.Page.Title = Session("EC_CustomLabel") & " Filters"
            Label1.Text = Session("EC_CustomLabel") & " Filters"

            'Get the security setting for Expense
            gp_GetExpenseSecurity(Session("gs_UserID").ToString, Me)

            Dim dtGridData As New DataTable
            Dim sSQLQuery As String = "SELECT ExpID, ExpDescription, ExpBillable "
            sSQLQuery &= "FROM Expense "
            ' Unless employee control is skipped, security is off or the user is SUPERVISOR, only
            ' codes assigned to this user (ControlType 3) are listed. Quotes in the user id are
            ' doubled so they stay inside the literal.
            If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSQLQuery += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                sSQLQuery &= " ON Expense.ExpID = EC.ControlID "
            End If
            ' Rows whose IsInActive is -1 are left out.
            sSQLQuery &= "WHERE IsInActive <> -1 ORDER BY ExpID;"
            dtGridData.BeginLoadData()
            dtGridData = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLQuery, 0, 10, CInt(Session("MaximumRecords")), True)
            dtGridData.EndLoadData()
            gridExpense.DataSource = dtGridData
            gridExpense.DataBind()
            fp_LoadFilters()
        End If
    End Sub

    Private Sub gridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridExpense.SortCommand
        'Code Analysis - 02-Dec-2010

        Dim dtGridData As DataTable
        Dim sSQLQuery As String
        Dim fs_SortOrder As String

        'If sort order is desc while field remain same, sort by desc
        If Session("fs_LastSortField") = e.SortExpression.ToString Then
            If Session("fs_LastSortOrder") = "ASC" Then
                fs_SortOrder = e.SortExpression.ToString & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                fs_SortOrder = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            fs_SortOrder = e.SortExpression.ToString & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If
        'Set Session Values
        Session("fs_LastSortField") = e.SortExpression.ToString

        ''Re-fetch data
        'SQL string for the DataGrid
        dtGridData = New DataTable
        sSQLQuery = "SELECT ExpID, ExpDescription, ExpBillable "
        sSQLQuery &= "FROM Expense "
        If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            sSQLQuery += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            sSQLQuery &= " ON Expense.ExpID = EC.ControlID "
        End If
        sSQLQuery &= "WHERE IsInActive <> -1  "
        sSQLQuery &= "ORDER BY " & fs_SortOrder & ";"
        dtGridData = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQLQuery, 0, 10, CInt(Session("MaximumRecords")), True)
        gridExpense.DataSource = dtGridData
        gridExpense.DataBind()
        ' Rebinding recreates the checkboxes unticked, so the saved setting is applied again.
        ' Ticks that were not saved are lost.
        fp_LoadFilters()
    End Sub

    Private Sub fp_SaveFilters()
        'Code Analysis - 02-Dec-2010

        Try
            Dim strLBClientID As String = String.Empty
            Dim strSelectedValue As String = String.Empty

            'Save Filter Setting
            Dim intItemCount As Integer = CType(gridExpense.Items.Count, Integer)
            Dim index As Integer
            Dim strCtl As String = String.Empty

            For index = 0 To CType(intItemCount - 1, Integer)
                Dim chkSelect As CheckBox

                ' DataGrid rows are named from ctl02 upward, and ids below 10 are zero-padded.
                ' Index 0 maps to "gridExpense$ctl02$chkSel", index 7 to ctl09 and index 8 to
                ' ctl10.
                If index < 8 Then
                    strCtl = 0 & CType(index + 2, String)
                    chkSelect = CType(Me.FindControl("gridExpense" & "$ctl" & strCtl & "$chkSel"), CheckBox)
                Else
                    chkSelect = CType(Me.FindControl("gridExpense" & "$ctl" & CType(index + 2, String) & "$chkSel"), CheckBox)
                End If

                If chkSelect IsNot Nothing Then
                    If chkSelect.Checked = True Then
                        ' Cells(1) holds ExpID. The setting is built as a quoted list, e.g.
                        ' 'A','B', with a trailing comma.
                        strSelectedValue = String.Concat(strSelectedValue, "'", gridExpense.Items(index).Cells(1).Text, "',")
                    End If
                End If

            Next

            ' When nothing is ticked, an empty string is saved, and fp_LoadFilters then ticks
            ' nothing.
            If strSelectedValue <> "" Then
                strSelectedValue = strSelectedValue.TrimEnd(CType(",", Char))
            End If

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", strSelectedValue, True, CStr(Session("gs_UserID").ToUpper))

            'Display Message
            Label2.Visible = True

            ' colorR is one of 0, 10, ..., 90, so the blue component stays between 165 and 255.
            Dim colorR As Integer = (New Random(Me.GetHashCode()).Next() Mod 10) * 10

            Label2.ForeColor = Color.FromArgb(0, 0, 0, 255 - colorR)
            Label2.Text = " Changes Applied Successfully"
            'Client Side Script
            'Run only if attached with Event
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageExpense), "Alert Message", "<script language=Javascript> window.status= 'Changes Applied Successfully.'; </script>")

        Catch Ex As Exception
            'Display Message
            Label2.Visible = True

            Label2.Text = " Error Saving Data!" & Ex.Message.ToString

            'Client Side Script
            'Run only if attached with Event
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageExpense), "Alert Message", "<script language=Javascript> window.status= 'Error Saving Data!'; </script>")
        End Try
        ' Written after both success and failure, so the session always holds the latest outcome
        ' of this save.
        Session("showStatus") = "Expense Filters:-" & Label2.Text
    End Sub

    Private Sub lnkSaveProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveProjFilters.Click
        fp_SaveFilters()
    End Sub

    Private Sub cmdSaveProjFilters_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_SaveFilters()
    End Sub

    Private Sub LinkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        fp_CloseFilterWindow()
    End Sub

    Private Sub cmdReturn_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_CloseFilterWindow()
    End Sub

    Private Sub fp_CloseFilterWindow()
        'Code Analysis - 02-Dec-2010

        Try
            Me.MaintainScrollPositionOnPostBack = False

            'Added to check if user has come from Homepage and is clicked on Filter link. In this case we should only close the filter page.
            If Session("FilterCalledFrom") = "Home" Then
                Session("FilterCalledFrom") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageExpense), "1", "<script language=Javascript>  LogoutNavigator(false); </script>")
            Else 'In this case code will be executed from Add / Edit .aspx page. Here we close filter page and reload Add / Edit .aspx page with Return URL.

                'ReturnURL is used to Reload .aspx page (EL1.aspx)  which is opened this 'Filter page.
                If Session("ReturnURL") <> "" Then
                    ' The value of ReturnURL only selects this branch; the target is always
                    ' EL1.aspx. Passing False lets the current response finish normally.
                    Response.Redirect("../TimeExpense/EL1.aspx", False)
                ElseIf Session("ReturnURL") = "" Then
                    'Client Side Script
                    'Run only if attached with Event
                    Session("FromFilterPage") = "True"
                    ' Control_ID is handed on through the session, and is empty when not in the
                    ' query string.
                    If Request.QueryString("Control_ID") <> Nothing And Request.QueryString("Control_ID") <> "" Then
                        Session("Control_ID") = Request.QueryString("Control_ID")
                    Else
                        Session("Control_ID") = ""
                    End If
                    Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageExpense), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")
                End If
            End If

        Catch ex As Exception
            'Client Side Script
            'Run only if attached with Event
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageExpense), "2", "<script language=Javascript>window.close();</script>")
        End Try
    End Sub

    Private Sub fp_LoadFilters()
        'Code Analysis - 02-Dec-2010

        Dim index As Integer
        Dim strTemp As String
        Dim strCtl As String = String.Empty

        'Read Filter Setting
        Dim intItemCount As Integer = CType(gridExpense.Items.Count, Integer)
        Dim strSavedFilter As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))
        Dim strCompare As String

        If strSavedFilter <> "" Then
            For index = 0 To CType(intItemCount - 1, Integer)
                Dim chkSelect As CheckBox
                strCompare = gridExpense.Items(index).Cells(1).Text

                ' The quotes stop a partial match, so a saved "'AB'" does not tick the row for A.
                If strSavedFilter.IndexOf("'" & strCompare & "'") >= 0 Then

                    If index < 8 Then
                        strCtl = 0 & CType(index + 2, String)
                        chkSelect = CType(Me.FindControl("gridExpense" & "$ctl" & strCtl & "$chkSel"), CheckBox)
                    Else
                        chkSelect = CType(Me.FindControl("gridExpense" & "$ctl" & CType(index + 2, String) & "$chkSel"), CheckBox)
                    End If

                    ' The checkbox is assumed to exist for every bound row.
                    chkSelect.Checked = True
                End If
            Next
        End If
    End Sub

    Private Sub gridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridExpense.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                Dim headerCheckBox As CheckBox
                headerCheckBox = CType(e.Item.FindControl("chkHeader"), CheckBox)
                If headerCheckBox IsNot Nothing Then
                    ' The handler is attached to the header checkbox so it can tick every chkSel
                    ' box in gridExpense. The value 2 matches the row naming offset used when
                    ' saving.
                    headerCheckBox.Attributes.Add("onclick", "javascript: selectAllChk('" + headerCheckBox.ClientID + "','chkSel','gridExpense',2);")
                End If
        End Select
    End Sub
End Class
