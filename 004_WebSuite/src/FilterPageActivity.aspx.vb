Imports System.Web.UI.WebControls
Imports System.Data.OleDb

''' <summary>
''' The activity filter, as FilterPageExpense is the expense filter: the user ticks activity codes
''' and Save writes them to the user's ACTIVITY_FILTERS setting as a quoted list ('A','B') that the
''' time, expense, purchase and fee-schedule lists put into their IN clauses.
''' </summary>
Public Class FilterPageActivity
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            Me.Page.Title = Session("Activity_CustomLabel") & " Filters"
            Label1.Text = Session("Activity_CustomLabel") & " Filters"
            fp_LoadGrid()
            fp_LoadFilters()
        End If
    End Sub

    Private Sub fp_LoadGrid()
        Dim dtGridData As New DataTable
        Dim sSQLQuery As String = "SELECT ActivityID, ActivityDescription FROM Activity "
        ' Under employee control (slot 11 of the activity rights, as ActivityCodes reads it) only
        ' the codes assigned to the user (ControlType 2) are listed.
        Dim lbEmployeeControl As Boolean = Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" AndAlso
            TimeLockRegLic.gs_ProdFlavor <> "BAS" AndAlso TimeLockRegLic.gs_ProdFlavor <> "LITE" AndAlso Not gf_GetSingleSecuritySetting(SecurityModuleID.Activity, 11)
        If lbEmployeeControl Then
            sSQLQuery &= "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 2 AND EmployeeID = ?) EC ON Activity.ActivityID = EC.ControlID "
        End If
        sSQLQuery &= "WHERE IsInActive <> -1 ORDER BY ActivityID;"
        Using daActivity As New OleDbDataAdapter(sSQLQuery, CType(Session("cnGlobal"), OleDbConnection))
            If lbEmployeeControl Then daActivity.SelectCommand.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            daActivity.Fill(dtGridData)
        End Using
        gridActivity.DataSource = dtGridData
        gridActivity.DataBind()
    End Sub

    Private Sub fp_LoadFilters()
        Dim strSavedFilter As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))
        For Each giRow As DataGridItem In gridActivity.Items
            ' The quotes stop a partial match, so a saved "'AB'" does not tick the row for A.
            CType(giRow.FindControl("chkSel"), CheckBox).Checked = strSavedFilter.IndexOf("'" & giRow.Cells(1).Text & "'") >= 0
        Next
    End Sub

    Private Sub lnkSaveProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveProjFilters.Click
        Dim strSelectedValue As String = ""
        Try
            For Each giRow As DataGridItem In gridActivity.Items
                If CType(giRow.FindControl("chkSel"), CheckBox).Checked Then
                    strSelectedValue &= "'" & giRow.Cells(1).Text & "',"
                End If
            Next
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", strSelectedValue.TrimEnd(","c), True, CStr(Session("gs_UserID")).ToUpper)
            Label2.Text = " Changes Applied Successfully"
        Catch Ex As Exception
            Label2.Text = " Error Saving Data!" & Ex.Message
        End Try
    End Sub

    Private Sub LinkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        Me.MaintainScrollPositionOnPostBack = False
        ' From the home page only this window closes; a page that opened the filter in its own
        ' window (ReturnURL) is opened again; a pop-up closes and refreshes its opener, which reads
        ' FromFilterPage and focuses Control_ID.
        If Session("FilterCalledFrom") = "Home" Then
            Session("FilterCalledFrom") = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageActivity), "1", "<script language=Javascript>  LogoutNavigator(false); </script>")
        ElseIf Session("ReturnURL") <> "" Then
            Response.Redirect("../" & Session("ReturnURL"), False)
        Else
            Session("FromFilterPage") = "True"
            Session("Control_ID") = Request.QueryString("Control_ID") & ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPageActivity), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")
        End If
    End Sub
End Class
