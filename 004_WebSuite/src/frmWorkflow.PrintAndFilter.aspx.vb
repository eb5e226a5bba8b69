' Part of the workflow page that handles rejecting a linked budget, forwarding an entry to the
' submit form, and printing filtered workflow reports. It also covers grid sorting and restoring
' the user's last filter choices. Shared state moves through ViewState (LinkedRecordID, EntryType,
' WorkFlowType, EmpID, LAST_WORKFLOW_FILTER), through Session (cnGlobal, gs_UserID, ReportsPath)
' and through the filter controls.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Drawing
Imports BQData
Partial Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page
#Region "Reject Function"
    ''' <summary>
    ''' Sets the status to 4 and records the current user as approver, but only when the budget's
    ''' status is 1 or 3. Single quotes in the user ID and record ID are doubled so that they stay
    ''' inside the SQL string literals.
    ''' </summary>
    Private Sub fpRejectBudget()
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE BUDGET SET ApprovalStatus= 4, ApprovedBy='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND BudgetID = '" & Replace(CStr(ViewState("LinkedRecordID")), "'", "''") & "';")
    End Sub
    Protected Sub lnkReject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReject.Click
        fp_Reject()
    End Sub
#End Region
    Protected Sub lnkForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkForward.Click
        ' The flag tells the submit form that the request came from the workflow page. The
        ' redirect passes the current record's identifiers in the query string.
        Session("FROM_Workflow") = True

        Response.Redirect("../TimeExpense/SubmitForm.aspx?pLinkedRecordID=" & ViewState("LinkedRecordID") & "&pEntryType=" & ViewState("EntryType") & "&pWorkFlowType=" & ViewState("WorkFlowType") & "&pEmpID=" & ViewState("EmpID") & "")
    End Sub
    ''' <summary>
    ''' Builds a selection formula from the module and action filters and prints the named report
    ''' with it. A module value of "0" or an action value of "-1" adds no condition, so printing
    ''' with both unfiltered sends an empty formula. For example, module 2 and action 5 give
    ''' "({WorkFlowView.EntryType} = 2) AND  ({WorkFlowView.WorkFlowAction} = 5)". Errors are handed
    ''' to gp_ExceptionHandler instead of being thrown.
    ''' </summary>
    Private Sub fp_PrintWorkFlowReport(ByVal str_RptName As String)
        Try
            Dim wstr_CrystalPath As String = Session("ReportsPath") & str_RptName
            Dim str_CrystalSelectionFormula As String = ""

            If cmbModuleId.Text <> "0" Then
                str_CrystalSelectionFormula = "({WorkFlowView.EntryType} = " & cmbModuleId.SelectedValue & ")"
            End If
            If cmbActionType.Text <> "-1" Then
                If str_CrystalSelectionFormula <> "" Then str_CrystalSelectionFormula = str_CrystalSelectionFormula & " AND "
                str_CrystalSelectionFormula = str_CrystalSelectionFormula & " ({WorkFlowView.WorkFlowAction} = " & cmbActionType.SelectedValue & ")"
            End If

            gp_PrintReportWithFilters(wstr_CrystalPath, str_CrystalSelectionFormula, Nothing, Nothing)

        Catch Ex As Exception
            gp_ExceptionHandler(Ex, False, "")
        Finally

        End Try
    End Sub

    Protected Sub lnkPrintWF1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintWF1.Click
        fp_PrintWorkFlowReport("\Company\Work Flow detail.rpt")
    End Sub
    Protected Sub lnkPrintWF2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintWF2.Click
        fp_PrintWorkFlowReport("\Company\Work Flow detail with memo.rpt")
    End Sub

    Private Sub gridWorkFlow_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridWorkFlow.SortCommand
        Try

            ' The sort expression is kept in a field so that the grid reload applies it.
            fs_sortfield = e.SortExpression
            fp_getDetailsInGrid(False, "", False, Nothing)

        Catch Ex As Exception
            gp_ExceptionHandler(Ex, False, "")
        End Try
    End Sub


    ''' <summary>
    ''' Loads the saved filter from the user's settings when ViewState has none. It then splits the
    ''' filter on Chr(254) into action-by text, module value, action value, time-frame index, from
    ''' date and to date.
    ''' </summary>
    Private Sub fp_RestoreLastFilterSettings()
        If ViewState("LAST_WORKFLOW_FILTER") Is Nothing AndAlso String.IsNullOrEmpty(ViewState("LAST_WORKFLOW_FILTER")) Then
            ViewState("LAST_WORKFLOW_FILTER") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_WORKFLOW_FILTER", "", True, Session("gs_UserID").ToUpper())
        End If
        If ViewState("LAST_WORKFLOW_FILTER") IsNot Nothing AndAlso ViewState("LAST_WORKFLOW_FILTER") & "" <> "" Then
            Dim ws_params As String = ViewState("LAST_WORKFLOW_FILTER").ToString()
            Dim rv_controls = ws_params.Split(Chr(254))
            txtActionBy.Text = rv_controls(0)
            ' Module and action are found by value, not by position.
            cmbModuleId.SelectedIndex = cmbModuleId.Items.IndexOf(cmbModuleId.Items.FindByValue(rv_controls(1)))
            cmbActionType.SelectedIndex = cmbActionType.Items.IndexOf(cmbActionType.Items.FindByValue(rv_controls(2)))
            cmbTimeFrame.SelectedIndex = rv_controls(3)
            ' Runs the time-frame handler before restoring dates, so the saved custom dates are
            ' applied after anything the handler sets. Only the "Custom" frame reads fields 4 and
            ' 5.
            cmbTimeFrame_SelectedIndexChanged(Nothing, Nothing)
            If cmbTimeFrame.SelectedValue = "Custom" Then
                dateFrom.Text = rv_controls(4)
                dateTo.Text = rv_controls(5)
            End If
        End If
    End Sub

End Class
