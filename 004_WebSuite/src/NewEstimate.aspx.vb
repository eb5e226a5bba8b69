Imports System.Data.OleDb
Imports System.Web

Public Class NewEstimate
    Inherits System.Web.UI.Page

    Dim fs_SQL As String
    Dim f_dt As DataTable
    Dim f_drow As DataRow

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs the session guard first, then does one-time setup on the first request, or on a
    ''' postback restores EstimateMode when the session was flagged as expired.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        gp_HandleSessionTimeout(Me.ViewState)

        ' A stored session ID that differs from the current SessionID is treated as an expired
        ' session. The timeout message is written and Response.End stops the request, so none of
        ' the setup below runs.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Setup runs only on the first request. On postbacks the controls keep their values
        ' through ViewState, and refilling the dropdown would lose the chosen based-on estimate.
        If IsPostBack = False Then

            Call fp_fillCombo()

            ' Appending "" turns a missing session value into an empty string so the comparison
            ' holds. With no custom label, the designer's default texts stay.
            If Session("Estimate_CustomLabel") & "" <> "" Then
                chkBasedOn.Text = " Base " & Session("Estimate_CustomLabel") & " On"
                lblTitle.Text = "Create New " & Session("Estimate_CustomLabel")
            End If
            Call fp_MacSettings()

            lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_estimate.htm',false)")

            txtID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            txtID.Attributes.Add("onblur", "javascript:CleanString(this)")
            lnkNewCancel.Attributes.Add("onclick", "javascript:window.close()")

            txtID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        Else
            ' Page_PreRender copies EstimateMode into ViewState on every render. That lets the
            ' value be put back into the session here after an expired session was restored.
            If Session("SessionExpired") = "True" Then
                Session("EstimateMode") = Me.ViewState("EstimateMode")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Gives the ID, description and based-on inputs the same fixed width of 266 so they line up.
    ''' </summary>
    Private Sub fp_MacSettings()

        Me.txtID.Style.Add("width", "266")
        Me.txtDesc.Style.Add("width", "266")
        Me.ddBasedOn.Style.Add("width", "266")

    End Sub

    ''' <summary>
    ''' Both branches build the same display text, for example "E100 |. Kitchen". SQL joins strings
    ''' with +, while the other provider uses &amp; with the quotes doubled inside the VB string.
    ''' Only active rows with IsEstimate = -1 are listed, which is the same flag value the insert
    ''' writes.
    ''' </summary>
    Private Sub fp_fillCombo()
        ' ***********************************************************************************
        ' Description:  Populate combo box with Budget.BudgetID
        ' ***********************************************************************************
        If UCase(Session("gs_DataProvider")) = "SQL" Then

            fs_SQL = "SELECT BudgetID,  " & _
                "BudgetID + ' |. ' + BudgetGroupDesc as myText  "

        Else

            fs_SQL = "SELECT BudgetID, " & _
               "BudgetID & "" |. "" & BudgetGroupDesc as myText  "

        End If

        fs_SQL = fs_SQL & " FROM Budget WHERE Status =" & Chr(39) & "Active" & Chr(39)
        fs_SQL = fs_SQL & " AND IsEstimate = -1"

        ddBasedOn.DataValueField = "BudgetID"
        ddBasedOn.DataTextField = "myText"

        f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)

        ' A blank first row gives the dropdown an empty choice meaning "no base". Item(0) is
        ' BudgetID, the first selected column, and fp_SaveEstimate tests and resets SelectedValue
        ' against "".
        f_drow = f_dt.NewRow
        f_drow.Item(0) = ""

        f_dt.Rows.InsertAt(f_drow, 0)

        ddBasedOn.DataSource = f_dt
        ddBasedOn.DataBind()

    End Sub

    Private Sub lnkNewOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_SaveEstimate()
    End Sub


    Private Sub fp_SaveEstimate()

        Dim CustomFlagLab As String = ""

        ' An ID that contains a period or is blank after trimming is refused with a client alert,
        ' and nothing is saved. For example, "E1.2" is rejected.
        If InStr(txtID.Text, ".") > 0 Or txtID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','Status: Please enter valid " & Session("Estimate_CustomLabel") & " ID.'); </script>")
            Exit Sub
        End If

        '**Duplicate check
        If ff_DuplicatebudgetID(txtID.Text) Then Exit Sub

        ' Date literals need provider-specific delimiters: quotes for SQL and # for the other
        ' provider. The same UTC timestamp fills both LastUpdated and CreatedOn.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            CustomFlagLab = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
        Else
            CustomFlagLab = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
        End If

        'Insert new record
        fs_SQL = "INSERT INTO Budget(BudgetID,BudgetGroupDesc,Status,IsEstimate,EmployeeID,LastUpdated,CreatedOn,HasLinkedFiles,ApprovalStatus)"
        ' EmployeeID is copied from the budget selected in ddBasedOn. This lookup runs even when
        ' chkBasedOn is unchecked. Single quotes in the typed text are doubled before it is
        ' embedded.
        fs_SQL = fs_SQL & "VALUES('" & Replace(txtID.Text.Trim, "'", "''") & "','" & Replace(txtDesc.Text, "'", "''") & "','Active',-1,'" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Budget WHERE BudgetID=" & Chr(39) & Replace(ddBasedOn.SelectedValue, "'", "''") & Chr(39), CType(Session("cnGlobal"), OleDbConnection)) & "'," & CustomFlagLab & "," & CustomFlagLab & ","

        ' HasLinkedFiles and ApprovalStatus start as NULL.
        fs_SQL = fs_SQL & " NULL, NULL );"

        Try
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), fs_SQL)

            ' Lines are copied only when the box is checked and a budget is selected: activities
            ' first, then expenses. The copy reads txtID, so it must run before the Finally block
            ' clears it.
            If chkBasedOn.Checked And ddBasedOn.SelectedValue <> "" Then
                fs_SQL = "Select * from BudgetActivity where BudgetID ='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'"
                fp_Add_Estimate_Services_Expenses(fs_SQL)
                fs_SQL = "Select * from BudgetExpense where BudgetID ='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'"
                fp_Add_Estimate_Services_Expenses(fs_SQL)
            End If

            ' Refilling makes the new estimate appear as a based-on option.
            fp_fillCombo()
            Session("EstimateMode") = "New Activity"
            ' Closes the popup and asks the opener to refresh. If that call throws, the script
            ' just closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewEstimateID") = txtID.Text.Trim
        Catch ex As Exception

            gp_ExceptionHandler(ex, True, "")

        Finally
            ' The inputs are cleared on success and on failure alike, so a failed save must be
            ' retyped.
            txtID.Text = ""
            txtDesc.Text = ""
            chkBasedOn.Checked = False
            ddBasedOn.SelectedValue = ""
        End Try

    End Sub
    ''' <summary>
    ''' Each fetched row is duplicated into the same table with a new Guid in the first column and
    ''' BudgetID set to the new estimate. Update then inserts only the Added rows through the
    ''' command builder's generated INSERT. For example, 3 activity rows for E1 become 6 rows in the
    ''' table, and 3 are inserted under the new ID.
    ''' </summary>
    Sub fp_Add_Estimate_Services_Expenses(ByVal sSql As String)

        ' **************************************************************
        ' Description: Add bulk Budget activity and expenses
        '
        ' Parameters: SQL String
        ' ***************************************************************

        Dim cmdNew As New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
        Dim dtaRcTable As DataTable
        Dim drowNew As DataRow
        Dim objCommandBuilder As OleDbCommandBuilder

        dtaRcTable = New DataTable

        objCommandBuilder = New OleDbCommandBuilder(cmdNew)
        cmdNew.Fill(dtaRcTable)

        Dim lngRowCounter As Integer
        Dim lngRowtotal As Integer

        lngRowtotal = dtaRcTable.Rows.Count

        If lngRowtotal > 0 Then
            ' The loop bound is the original row count, so rows added inside the loop are not
            ' copied again.
            For lngRowCounter = 0 To lngRowtotal - 1
                drowNew = dtaRcTable.NewRow
                drowNew.ItemArray = dtaRcTable.Rows(lngRowCounter).ItemArray
                drowNew(0) = Guid.NewGuid
                drowNew("BudgetID") = txtID.Text.Trim
                dtaRcTable.Rows.Add(drowNew)
            Next lngRowCounter
            cmdNew.Update(dtaRcTable)
        End If
        dtaRcTable = Nothing
    End Sub

    ''' <summary>
    ''' Returns True and queues an alert when the ID already exists. It shares the "Alert Message"
    ''' key with the invalid-ID alert, but only one of them runs per save.
    ''' </summary>
    Function ff_DuplicatebudgetID(lv_NewId As String) As Boolean
        Dim lv_Count As Integer
        lv_Count = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Budget WHERE BudgetID ='" & Replace(lv_NewId, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection), "Double")
        If lv_Count > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("Estimate_CustomLabel") & "','You have entered a duplicate " & Session("Estimate_CustomLabel") & " ID. " & Session("Estimate_CustomLabel") & "  ID must be a unique value.'); </script>")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves EstimateMode into ViewState on every render so Page_Load can restore it after a
    ''' session expiry.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        txtID.Attributes.Add("autocomplete", "off")
        ViewState("EstimateMode") = Session("EstimateMode")
    End Sub

End Class
