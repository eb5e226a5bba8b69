' Translates report field keys, most written as "{Table.Field}", into the display labels used for
' fields and custom fields in a drill-down. A single module-level function does all the work: one
' Select Case compares the incoming key against a fixed list and returns the matching label. Most
' labels are literal text. A few branches near the end build the label from a value held in the
' current web session, so those branches need an active HTTP request with session state. Nothing
' is stored between calls, so calls can come in any order and each result depends only on the key
' and, for those few branches, on the session.
Imports System.Data.SqlClient
Imports System.Web.Security
Imports System.Web
Imports System.Web.UI

Partial Public Module mdlReports

    'GET DISPLAY NAMES FOR FIELDS, CUSTOM FIELDS IN DRILL DOWN
    Function gf_GetReportFieldAjaxName(ByVal pName As String) As String
        ' aName starts as an empty string and is changed only inside a matching Case. Any key that
        ' is not listed therefore comes back as "". Callers can test for "" to detect an unknown
        ' field; no exception is raised for it.
        Dim aName As String = ""
        ' Each Case compares the whole key string, braces and table part included. For example,
        ' "Payment.PayDate" without braces, or "{Payment.PayDate} " with a trailing space, matches
        ' nothing and returns "". A Nothing key compares equal to "" under VB string rules, and no
        ' Case here is "", so it also returns "". Select Case runs only the first Case whose value
        ' matches. When a key is listed more than once, the earlier label is the one returned.
        Select Case pName
            ' Worked example: "{Employee.EmpDateHired}" matches here and returns "Employee Date
            ' Hired". Whether a key typed with different letter case would also match depends on
            ' the project's Option Compare setting, so pass keys exactly as they are written in
            ' these Case lines.
            Case "{Employee.EmpDateHired}"
                aName = "Employee Date Hired"
            Case "{ExpenseLog.ELDate}"
                aName = "Exp Log Date"
            Case "{Payment.PayDate}"
                aName = "Payment Date"
            Case "{Project.ProjectStartDate}"
                aName = "Project Start Date"
            Case "{TimeEntry.TEDate}"
                aName = "Time Entry Date"
            Case "{TransactionTable.TransactionDate}"
                aName = "Transaction Date"
            Case "{TransactionTable.InvoiceDate}"
                aName = "Invoice Date"
            Case "{TimeExpense.TEDate}"
                aName = "Time Expense Date"

            Case "{Activity.ActivityID}"
                aName = "Activity ID"
            Case "{Activity.ActivityBillable}"
                aName = "Activity Billable"
            Case "{ActivityGroup.AGID}"
                ' Keys ending in a group identifier get a label without "ID", so
                ' "{ActivityGroup.AGID}" shows as "Activity Group". The label text is chosen per
                ' key rather than derived from the column name.
                aName = "Activity Group"
            Case "{Budget.BudgetID}"
                aName = "Budget ID"
            Case "{Client.ClientID}"
                aName = "Client ID"
            Case "{Client.ClientZip}"
                aName = "Client Zip Code"
            Case "{ClientGroup.CGID}"
                aName = "Client Group"
            Case "{Employee.EmployeeID}"
                aName = "Employee ID"
            Case "{Employee.EmpDepartment}"
                aName = "Employee Department"
            Case "{Employee.EmpTitle}"
                aName = "Employee Title"
            ' "{EmployeeGroup.EGID}" also appears further down with the label "Employee Vendor
            ' Group". Because this Case comes first, "Employee Group" is what callers receive for
            ' that key, and edits to the label for this key take effect only here.
            Case "{EmployeeGroup.EGID}"
                aName = "Employee Group"
            Case "{Expense.ExpID}"
                aName = "Expense ID"
            Case "{ExpenseGroup.XGID}"
                aName = "Expense Group"
            Case "{ExpenseLog.ELBillable}"
                aName = "Exp Log Billable"
            Case "{ExpenseLog.ELBilled}"
                aName = "Exp Log Billed"
            Case "{ExpenseLog.EmployeeID}"
                aName = "Exp Log Employee ID"
            Case "{ExpenseLog.ExpID}"
                aName = "Exp Log Expense ID"
            Case "{ExpenseLog.ELFlag1}"
                aName = "Exp Log Flag 1"
            Case "{ExpenseLog.ELFlag2}"
                aName = "Exp Log Flag 2"
            Case "{ExpenseLog.ELFlag3}"
                aName = "Exp Log Flag 3"
            Case "{ExpenseLog.ELPosted}"
                aName = "Exp Log Posted"
            Case "{ExpenseLog.ProjectID}"
                aName = "Exp Log Project ID"
            Case "{FeeSchedule.FSID}"
                aName = "Fee Schedule ID"
            Case "{Payment.PayID}"
                aName = "Payment ID"
            Case "{Payment.ClientID}"
                aName = "Payment Client ID"
            Case "{Payment.PayRetainer}"
                aName = "Payment Retainer"
            Case "{Project.ProjectID}"
                aName = "Project ID"
            Case "{Project.BudgetID}"
                aName = "Project Budget ID"
            Case "{Project.ClientID}"
                aName = "Project Client ID"
            Case "{Project.ProjectConType}"
                aName = "Project Contract Type"
            Case "{Project.FSID}"
                aName = "Project Fee Schedule"
            Case "{Project.EmployeeID}"
                ' The label does not have to echo the column name. Here "{Project.EmployeeID}" is
                ' shown as "Project Manager", so new keys cannot be labelled by splitting the key
                ' text; each one needs its own Case.
                aName = "Project Manager"
            Case "{Project.ProjectStatus}"
                aName = "Project Status"
            Case "{ProjectGroup.PGID}"
                aName = "Project Group"
            Case "{TimeEntry.ActivityID}"
                aName = "Time Entry Activity ID"
            Case "{TimeEntry.TEBill}"
                aName = "Time Entry Bill"
            Case "{TimeEntry.TEBillStatus}"
                aName = "Time Entry Bill Status"
            Case "{TimeEntry.EmployeeID}"
                aName = "Time Entry Employee ID"
            Case "{TimeEntry.TEXtraWork}"
                aName = "Time Entry Extra Work"
            ' "{TimeEntry.TEPosted}" is listed again a few Cases below with the same text. This
            ' first match decides the result, so "Time Entry Posted" is returned either way.
            Case "{TimeEntry.TEPosted}"
                aName = "Time Entry Posted"
            Case "{TimeEntry.TEFlag1}"
                aName = "Time Entry Flag 1"
            Case "{TimeEntry.TEFlag2}"
                aName = "Time Entry Flag 2"
            Case "{TimeEntry.TEFlag3}"
                aName = "Time Entry Flag 3"
            Case "{TimeEntry.TEOT}"
                aName = "Time Entry OT"
            Case "{TimeEntry.ProjectID}"
                aName = "Time Entry Project ID"
            Case "{TimeEntry.TEPosted}"
                aName = "Time Entry Posted"
            Case "{TransactionTable.TransactionInvNum}"
                aName = "Invoice Number"
            Case "{TransactionTable.PayID}"
                aName = "Transaction Pay ID"
            Case "{TransactionTable.ProjectID}"
                aName = "Transaction Project ID"
            Case "{Project.ParentProjectID}"
                aName = "Parent Project ID"
            Case "{TimeExpense.ProjectID}"
                aName = "Time Expense Project ID"
            Case "{TimeExpense.EmployeeID}"
                aName = "Time Expense Employee ID"
            Case "{Employee.EmpOther1}"
                aName = "Employee Other1"
            Case "{Employee.EmpOther2}"
                aName = "Employee Other2"
            Case "{Employee.EmpOther3}"
                aName = "Employee Other3"
            Case "{Employee.EmpOther4}"
                aName = "Employee Other4"
            Case "{Employee.EmpOther5}"
                aName = "Employee Other5"
            Case "{Client.ClientOther1}"
                aName = "Client Other1"
            Case "{Client.ClientOther2}"
                aName = "Client Other2"
            Case "{Client.ClientOther3}"
                aName = "Client Other3"
            Case "{Client.ClientOther4}"
                aName = "Client Other4"
            Case "{Client.ClientOther5}"
                aName = "Client Other5"
            Case "{Project.ProjectOther1}"
                aName = "Project Other1"
            Case "{Project.ProjectOther2}"
                aName = "Project Other2"
            Case "{Project.ProjectOther3}"
                aName = "Project Other3"
            Case "{Project.ProjectOther4}"
                aName = "Project Other4"
            Case "{Project.ProjectOther5}"
                aName = "Project Other5"
            Case "{Project.ProjectOther6}"
                aName = "Project Other6"
            Case "{Project.ProjectOther7}"
                aName = "Project Other7"
            Case "{Payment.PayMethod}"
                aName = "Payment Method"
            Case "{TimeExpense.TEBill}"
                aName = "Time Expense Billable"
            Case "{TimeExpense.TEBillStatus}"
                aName = "Time Expense Bill Status"
            ' "{TimeExpense.TEPosted}" is listed again further down with "Time Entry Posted".
            ' Because this Case is reached first, the returned label is "Time Expense Approved".
            Case "{TimeExpense.TEPosted}"
                aName = "Time Expense Approved"
            Case "{TimeExpense.TEOT}"
                aName = "Time Expense Overtime"
            Case "{TimeExpense.IsSub}"
                aName = "Time Expense is Vendor"
            Case "{TimeExpense.TEXtraWork}"
                aName = "Time Expense Extra"
            Case "{TimeExpense.TEFlag1}"
                aName = "Time Expense Flag 1"
            Case "{TimeExpense.TEFlag2}"
                aName = "Time Expense Flag 2"
            Case "{TimeExpense.TEFlag3}"
                aName = "Time Expense Flag 3"
            Case "{TimeExpense.ApprovalStatus}"
                aName = "Time Expense Approval Status"
            Case "{TimeExpense.TEMemoExists}"
                aName = "Time Expense Memo Exists"
            ' The bill rate and cost rate keys on these two Cases are repeated further down. These
            ' earlier entries decide the labels that callers see.
            Case "{TimeExpense.TEBillRate}"
                aName = "Time Expense Bill Rate"
            Case "{TimeExpense.TECostRate}"
                aName = "Time Expense Cost Rate"
            Case "{TimeExpense.TEPosted}"
                aName = "Time Entry Posted"
            Case "{ExpenseLog.Reimbursable}"
                ' The label prefix is not tied to the table part of the key. This ExpenseLog key
                ' is shown with a "Time Expense" prefix, so a search on labels by table name would
                ' not line up with the keys.
                aName = "Time Expense Reimbursable"
            Case "{ExpenseLog.ELPaid}"
                aName = "Expense Paid to Employee"
            Case "{ExpenseLog.IsProduct}"
                aName = "Expense is Product"
            Case "{Activity.IsInActive}"
                aName = "Activity Is Inactive"
            Case "{Expense.ExpBillable}"
                aName = "Expense Billable"
            Case "{Expense.IsInActive}"
                aName = "Expense Is Inactive"
            Case "{TimeExpense.ActivityID}"
                aName = "Time Expense Item"
            Case "{ProjectControl.ProjectID}"
                ' The "(PC)" suffix keeps this label distinct from the "Project ID" label returned
                ' for "{Project.ProjectID}".
                aName = "Project ID (PC)"

            Case "{TimeExpense.TEBillRate}"
                aName = "Time Expense Bill Rate"""

            Case "{TimeExpense.TECostRate}"
                aName = "Time Expense Cost Rate"

            Case "{FeeSchedule.Status}"
                aName = "Fee Schedule Status"
            Case "{FeeScheduleExp.Status}"
                aName = "Expense Fee Schedule Status"
            Case "{FeeScheduleExp.FSExpID}"
                aName = "Expense Fee Schedule ID"

            Case "{Client.EmployeeID}"
                ' Labels are not unique across keys. "Employee ID" is returned for Employee,
                ' Client, ProjectJournal and Employee.EmpManager keys, and "Project ID" for
                ' several tables. A label therefore cannot be mapped back to a single key.
                aName = "Employee ID"

            Case "{Client.Status}"
                aName = "Client Status"

            Case "{ProjectJournal.JDate}"
                aName = "Journal Entry Date"

            Case "{ProjectJournal.ProjectID}"
                aName = "Project ID"

            Case "{ProjectJournal.EmployeeID}"
                aName = "Employee ID"

            Case "{ProjectJournal.JType}"
                aName = "Journal Type"

            Case "{Employee.Status}"
                aName = "Employee Status"

            Case "{Employee.IsSub}"
                ' "{Employee.IsSub}" is shown as "Vendor Records" rather than with a name built
                ' from the column.
                aName = "Vendor Records"

            Case "{Employee.EmpManager}"
                aName = "Employee ID"

            Case "{Project.DueDate}"
                aName = "Project Due Date"

            Case "{AccountList.AccountID}"
                aName = "Account ID"

            Case "{AccountList.AccountTypeID}"
                aName = "Account Type"

            Case "{AccountList.IsInActive}"
                aName = "Account Is Inactive"

            Case "{PurchaseOrder.PONumber}"
                aName = "Purchase Order Number"

            Case "{PurchaseOrder.VendorID}"
                aName = "Vendor ID"

            Case "{PurchaseOrder.ProjectID}"
                aName = "Project ID"

            Case "{VendorBill.BillNumber}"
                aName = "Vendor Bill Number"

            Case "{VendorBill.VendorID}"
                aName = "Vendor ID"

            Case "{VendorBill.BillDate}"
                aName = "Vendor Bill Date"

            Case "{TransactionTable.isLateFeeInvoice}"
                aName = "Late Fee Invoices"

            ' The same key appears near the top of this Select Case with the label "Employee
            ' Group". That earlier Case is the one that matches.
            Case "{EmployeeGroup.EGID}"
                aName = "Employee Vendor Group"

            Case "{VendorGroup.XGID}"
                aName = "Vendor Group"

            Case "{RetainerHistory.TransactionInvNum}"
                aName = "Retainer Invoice Number"

            Case "{ToDoTable.EntryType}"
                aName = "To Do Entry Type"

            Case "{ToDoTable.Priority}"
                aName = "Priority"

            Case "{WorkFlow.EntryType}"
                aName = "Work Flow Entry Type"

            Case "{WorkFlow.WorkFlowAction}"
                aName = "Work Flow Action"

            Case "{WorkFlow.ActionBy}"
                aName = "Work Flow Action By"

            Case "{WorkFlow.WorkFlowType}"
                aName = "Work Flow Type"

            Case "{RetainerHistory.InvoiceDate}"
                aName = "Retainer Invoice Date"

            Case "{ToDoTable.StartDate}"
                aName = "To Do Start Date"

            Case "{ToDoTable.EndDate}"
                aName = "To Do End Date"

            Case "{WorkFlow.EventDate}"
                aName = "Work Flow Event Date"

            Case "{APTransactionTable.TransactionType}"
                aName = "Transaction Type"

            Case "{APTransactionTable.Ref}"
                aName = "Reference"

            Case "{APTransactionTable.PayeeID}"
                aName = "Payee"

            Case "{APTransactionTable.PayeeType}"
                aName = "Payee Type"

            Case "{APTransactionDetails.DebitAccountID}"
                aName = "Debit Account"

            Case "{APTransactionDetails.CreditAccountID}"
                aName = "Credit Account"

            Case "{CheckDetails.CheckNumber}"
                aName = "Check Number"

            Case "{Deposit.DepositToAccountID}"
                aName = "Deposit To Account"

            Case "{CheckDetails.PrintStatus}"
                aName = "To Print"

            Case "{DepositDetails.DepositFromAccountID}"
                aName = "Deposit From Account"

            Case "{DepositDetails.DepositorID}"
                aName = "Depositor"

            Case "{DepositDetails.DepositorType}"
                aName = "Depositor Type"

            Case "{APTransactionTable.TransactionDate}"
                aName = "AP Transaction Date"

            Case "{CheckDetails.CheckDate}"
                aName = "Check Date"

            Case "{Deposit.TransactionDate}"
                aName = "Deposit Date"

            Case "{TransactionTable.ReferenceNum}"
                aName = "Reference Number"

            Case "{TransactionTable.RFNumber}"
                aName = "Referral Number"

            Case "{ProfitAndLossCash.AccountID}"
                aName = "PL Cash Account ID"

            Case "{ProfitAndLossCash.ProjectID}"
                aName = "PL Cash Project ID"

            Case "{ProfitAndLossCash.EmployeeID}"
                aName = "PL Cash Employee ID"

            Case "{ProfitAndLossAccrual.AccountID}"
                aName = "PL Accrual Account ID"

            Case "{ProfitAndLossAccrual.ProjectID}"
                aName = "PL Accrual Project ID"

            Case "{ProfitAndLossAccrual.EmployeeID}"
                aName = "PL Accrual Employee ID"

            Case "{BudgetComparisonByActivity.ProjectID}"
                aName = "Budget Project ID"

            Case "{BudgetComparisonByEmployee.ProjectID}"
                ' The "_1" suffix separates this label from the "Budget Project ID" returned for
                ' the by-activity key just above, so the two keys show different names.
                aName = "Budget_1 Project ID"

            Case "{ProfitAndLossAccrual.TEDate}"
                aName = "Accrual Basis TE Date"

            Case "{ProfitAndLossAccrual.InvoiceDate}"
                aName = "Accrual Basis Invoice Date"

            Case "{ProfitAndLossCash.TEDate}"
                aName = "Cash Basis Receipt Date"

            Case "{ProfitAndLossCash.Invdate}"
                aName = "Cash Basis Invoice Date"

            ' This key has no braces or table part. It must be passed exactly as the bare text
            ' "INVOICE_PAYMENT_JOINT_FILTER" to match, and it returns one combined label.
            Case "INVOICE_PAYMENT_JOINT_FILTER"
                aName = "Invoice/Payment Date"

            Case "{TimeEntry.ApprovalStatus}"
                aName = "Time Entry Approval Status"

            Case "{ExpenseLog.ApprovalStatus}"
                aName = "Exp Log Approval Status"

            Case "{TransactionTable.ApprovalStatus}"
                aName = "Invoice Approval Status"

            Case "{VendorBill.ApprovalStatus}"
                aName = "Vendor Bill Approval Status"

            ' These three keys have an empty table part before the dot and are matched as fixed
            ' strings like every other key. They map to labels naming external accounting
            ' products.
            Case "{.QUICKBOOKS_SYNCED}"
                aName = "QuickBooks Synced"

            Case "{.PEACHTREE_SYNCED}"
                aName = "Peachtree Synced"

            Case "{.MYOB_SYNCED}"
                aName = "MYOB Synced"

            Case "{ToDoTable.Status}"
                aName = "To Do Status"

            Case "{ToDoTable.DateCompleted}"
                aName = "To Do Completed Date"

            Case "{PurchaseOrderDetail.ProjectID}"
                aName = "Purchase Order Detail Project ID"

            Case "{ProfitAndLossCash.PayDate}"
                aName = "Cash Basis Payment Date"

            Case "{TransactionDetail.Date}"
                aName = "Transaction Detail Date"

            Case "{Payment.PayRef}"
                aName = "Payment Reference"

            Case "{TransactionTable.Other1}"
                aName = "Invoice Other1"

            Case "{TransactionTable.Other2}"
                aName = "Invoice Other2"

            Case "{TransactionTable.Other3}"
                aName = "Invoice Other3"

            Case "{TransactionTable.Other4}"
                aName = "Invoice Other4"

            Case "{TransactionTable.Other5}"
                aName = "Invoice Other5"

            Case "{PTORequests.ApprovalStatus}"
                aName = "PTO Approval Status"

            Case "{TimeEntry.Other1}"
                aName = "Time Entry Other1"

            Case "{TimeEntry.Other2}"
                aName = "Time Entry Other2"

            Case "{TimeEntry.Other3}"
                aName = "Time Entry Other3"

            Case "{TimeEntry.Other4}"
                aName = "Time Entry Other4"

            Case "{TimeEntry.Other5}"
                aName = "Time Entry Other5"

            Case "{TimeEntry.Other6}"
                aName = "Time Entry Other6"

            Case "{ExpenseLog.Other1}"
                aName = "Expense Log Other1"

            Case "{ExpenseLog.Other2}"
                aName = "Expense Log Other2"

            Case "{ExpenseLog.Other3}"
                aName = "Expense Log Other3"

            Case "{ExpenseLog.Other4}"
                aName = "Expense Log Other4"

            Case "{ExpenseLog.Other5}"
                aName = "Expense Log Other5"

            Case "{ExpenseLog.Other6}"
                aName = "Expense Log Other6"

            Case "{TimeExpense.Other1}"
                aName = "Time Expense Other1"

            Case "{TimeExpense.Other2}"
                aName = "Time Expense Other2"

            Case "{TimeExpense.Other3}"
                aName = "Time Expense Other3"

            Case "{TimeExpense.Other4}"
                aName = "Time Expense Other4"

            Case "{TimeExpense.Other5}"
                aName = "Time Expense Other5"

            Case "{TimeExpense.Other6}"
                aName = "Time Expense Other6"

            Case "{EmployeeProjectData.ProjectID}"
                aName = "Allocation Project ID"

            Case "{EmployeeProjectData.EmployeeID}"
                aName = "Allocation Employee ID"

            Case "{EmployeeProjectData.Priority}"
                aName = "Allocation Priority"

            Case "{ClassList.ClassName}"
                aName = "Class"

            Case "{TimeExpense.DataTbl}"
                aName = "Time Expense Type"

                'Custom Labels
            Case "{ExpenseLog.ExpType}"
                ' The label comes from Session("ELCustomLabel") followed by " Type". For example,
                ' a session value of "Receipt" gives "Receipt Type". If that session entry is
                ' missing, & treats Nothing as "", so the result is " Type" with a leading space.
                ' If there is no current HttpContext or session, this line throws instead of
                ' returning.
                aName = HttpContext.Current.Session("ELCustomLabel") & " Type"

            Case "{Expense.ExpType}"
                ' Works like the ExpenseLog branch above but reads a different session entry,
                ' "EC_CustomLabel". The two type labels can therefore differ even though both end
                ' in " Type".
                aName = HttpContext.Current.Session("EC_CustomLabel") & " Type"

            ' Unlike the neighbouring CreatedOn keys, the TimeExpense key keeps a fixed label and
            ' does not read the session. It works even without an active request.
            Case "{TimeExpense.CreatedOn}"
                aName = "Time Expense Create Date"

            Case "{TimeEntry.CreatedOn}"
                ' Reads "TECustomLabel", so with a session value of "Timesheet" the result is
                ' "Timesheet Create Date". Like the other session branches, it needs
                ' HttpContext.Current and its Session to be present.
                aName = HttpContext.Current.Session("TECustomLabel") & " Create Date"

            Case "{ExpenseLog.CreatedOn}"
                aName = HttpContext.Current.Session("ELCustomLabel") & " Create Date"

            Case "{Client.ClientSince}"
                ' Reads "Client_CustomLabel". For example, a value of "Customer" gives "Customer
                ' Since".
                aName = HttpContext.Current.Session("Client_CustomLabel") & " Since"

        End Select
        ' The result is either the label from the first matching Case or the initial "" when no
        ' Case matched. The function does no trimming or other changes to the label before
        ' returning it.
        Return aName
    End Function

End Module
