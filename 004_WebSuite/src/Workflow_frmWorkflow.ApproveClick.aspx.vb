' Handles the approve link on the workflow page, and holds a routine that marks the linked budget
' approved by the current session user.
Imports System.Web
Imports System.Web.UI


Partial Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page


    Private Sub fpApproveBudget()
        ' Single quotes are doubled so both values stay inside the quoted SQL literals, so a'b
        ' becomes a''b.
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "Update Budget set ApprovalStatus=2,  ApprovedBy='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' WHERE BudgetID = '" & Replace(CStr(ViewState("LinkedRecordID")), "'", "''") & "';")
    End Sub


    Protected Sub lnkApprove_Click(sender As Object, e As EventArgs) Handles lnkApprove.Click
        ' The handler ignores sender and e and leaves all approval work to fp_Approve.
        fp_Approve()
    End Sub
End Class
