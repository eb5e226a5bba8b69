' Turns the value picked in a filter drop-down into an extra SQL condition for time-entry or
' expense-log queries. Each function upper-cases the selected value, matches it against fixed
' option names, and returns a fragment that begins with AND. Callers must append the fragment
' after an existing WHERE condition. An unrecognised or blank selection returns an empty string,
' which leaves the query unfiltered.
Imports System
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64

Partial Public Module mdlTimeExpense

    ''' <summary>
    ''' Matching is case-insensitive because of ToUpper. Flag columns use -1 for true, so billable
    ''' and approved tests compare against -1.
    ''' </summary>
    Public Function gf_ApplyApprovalFilters(ByRef ddApplyFilter As DropDownList) As String
        Dim lsResult As String = ""
        Dim lsSel As String = ddApplyFilter.SelectedValue.ToUpper
        If lsSel = "SUBMITTED" Then
            lsResult = "AND (TimeEntry.ApprovalStatus=1 OR TimeEntry.ApprovalStatus = 3) "
        ElseIf lsSel = "UN-SUBMITTED" Then
            lsResult = " AND (TimeEntry.ApprovalStatus IS NULL OR TimeEntry.ApprovalStatus = 0) "
        ElseIf lsSel = "APPROVED" Then
            ' The approved state is read from TEPosted, not from ApprovalStatus. A NULL TEPosted
            ' matches neither APPROVED nor UN-APPROVED, because SQL comparisons with NULL are
            ' never true.
            lsResult = " AND (TimeEntry.TEPosted = -1) "
        ElseIf lsSel = "UN-APPROVED" Then
            lsResult = " AND (TimeEntry.TEPosted <> -1) "
        ElseIf lsSel = "REJECTED" Then
            lsResult = " AND (TimeEntry.ApprovalStatus = 4) AND (TimeEntry.TEPosted = 0) "
        ElseIf lsSel = "BILLABLE" Then
            lsResult = " AND (TimeEntry.TEBill = -1) "
        ElseIf lsSel = "NON-BILLABLE" Then
            lsResult = " AND (TimeEntry.TEBill <> -1 ) "
        ElseIf lsSel = "BILLED" Then
            lsResult = " AND (TimeEntry.TEBillStatus = 'B' OR TimeEntry.TEBillStatus = 'P') "
        ElseIf lsSel = "UN-BILLED" Then
            ' The second group is needed because a NULL TEBillStatus fails both <> tests. Without
            ' it, rows with no bill status would drop out of UN-BILLED.
            lsResult = " AND ( (TimeEntry.TEBillStatus <> 'B' AND TimeEntry.TEBillStatus <> 'P') OR (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus = '')) "
        ElseIf lsSel = "VENDOR BILLS" Then
            lsResult = " AND (TimeEntry.VendorBillID IS NOT NULL ) "
        Else
            lsResult = ""
        End If
        gf_ApplyApprovalFilters = lsResult
    End Function
    ''' <summary>
    ''' Applies the same options to ExpenseLog, using ELPosted, ELBillable and ELBilled. It adds one
    ''' extra option, REIMBURSABLE.
    ''' </summary>
    Public Function gf_ApplyApprovalFiltersEL(ByRef ddApplyFilter As DropDownList) As String
        Dim lsResult As String = ""
        Dim lsSel As String = ddApplyFilter.SelectedValue.ToUpper
        If lsSel = "SUBMITTED" Then
            lsResult = " AND (ExpenseLog.ApprovalStatus=1 OR ExpenseLog.ApprovalStatus = 3) "
        ElseIf lsSel = "UN-SUBMITTED" Then
            lsResult = " AND (ExpenseLog.ApprovalStatus IS NULL OR ExpenseLog.ApprovalStatus = 0) "
        ElseIf lsSel = "APPROVED" Then
            lsResult = " AND (ExpenseLog.ELPosted = -1) "
        ElseIf lsSel = "UN-APPROVED" Then
            lsResult = " AND (ExpenseLog.ELPosted <> -1) "
        ElseIf lsSel = "REJECTED" Then
            ' A rejected expense must have status 4 and still be unposted (ELPosted = 0).
            lsResult = " AND (ExpenseLog.ApprovalStatus = 4) AND (ExpenseLog.ELPosted = 0) "
        ElseIf lsSel = "BILLABLE" Then
            lsResult = " AND (ExpenseLog.ELBillable = -1) "
        ElseIf lsSel = "NON-BILLABLE" Then
            lsResult = " AND (ExpenseLog.ELBillable <> -1 ) "
        ElseIf lsSel = "BILLED" Then
            lsResult = " AND (ExpenseLog.ELBilled = 'B' OR ExpenseLog.ELBilled = 'P') "
        ElseIf lsSel = "UN-BILLED" Then
            lsResult = " AND ( (ExpenseLog.ELBilled <> 'B' AND ExpenseLog.ELBilled <> 'P') OR (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled = '')) "
        ElseIf lsSel = "VENDOR BILLS" Then
            lsResult = " AND (ExpenseLog.VendorBillID IS NOT NULL ) "
        ElseIf lsSel = "REIMBURSABLE" Then
            lsResult = " AND (Reimbursable = -1) "
        Else
            lsResult = ""
        End If
        gf_ApplyApprovalFiltersEL = lsResult
    End Function


End Module
