' Turns a report field reference such as "{Project.ProjectID}" into the caption shown to users,
' and for some fields also reports through pFieldType that the value is to be treated as "Boolean"
' or "Integer". Most captions are built at call time by joining entity names stored in the ASP.NET
' session, such as the project or employee label, with fixed English suffixes, so the same field
' can read differently from one session to the next. The other captions are fixed text. The
' session values must be loaded before a call for the captions to carry them, and a name that
' matches no case yields an empty string with pFieldType left as the caller passed it.
Imports System.Data.SqlClient
Imports System.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Module mdlReports

    '============================================================
    'Easy name for custom label table field
    '============================================================
    Public Function gf_GetReportFieldEasyName(ByVal pName As String, Optional ByRef pFieldType As String = "") As String

        ' The empty string is the result for any pName that matches no Case. A Nothing pName
        ' compares equal to an empty string in Visual Basic, and no Case is empty, so Nothing also
        ' ends here. Callers can therefore test for "" to learn that a field has no friendly
        ' caption.
        gf_GetReportFieldEasyName = ""
        ' The match is on the whole string, braces included, so "Project.ProjectID" without braces
        ' or with extra spaces matches nothing. Select Case runs only the first Case that matches.
        ' pFieldType is ByRef and is written only by the branches that set it, so on every other
        ' branch the caller's variable keeps the value it came in with. When the argument is
        ' omitted, the assignment lands in the optional default and is lost.
        Select Case pName

            Case "{Employee.EmpDateHired}"
                ' Session returns Object, and & turns a missing key (Nothing) into an empty
                ' string, so an unset label yields " Date Hired" with a leading space rather than
                ' an error. With the employee label set to "Staff" the result is "Staff Date
                ' Hired". Reading Session needs a current HTTP request with session state, or
                ' HttpContext.Current is Nothing and the access fails.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Date Hired"

            Case "{ExpenseLog.ELDate}"
                ' The expense log caption comes from its own session key, separate from the
                ' expense item key EC_CustomLabel used further down. Renaming one entity does not
                ' change the other's captions.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Date"

            Case "{Payment.PayDate}"
                ' Fixed-text branches like this one never touch Session, so they return the same
                ' caption even when no request context is present.
                gf_GetReportFieldEasyName = "Payment Date"

            Case "{Project.ProjectStartDate}"
                ' gs_Project_CusLabels_0 holds the project entity name, and every project caption
                ' in this Select is built on it. Slots 1 to 7 of the same family name the
                ' project's custom "Other" fields further down.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Start Date"

            Case "{TimeEntry.TEDate}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Date"

            Case "{TransactionTable.TransactionDate}"
                gf_GetReportFieldEasyName = "Transaction Date"

            Case "{TransactionTable.InvoiceDate}"
                gf_GetReportFieldEasyName = "Invoice Date"

            Case "{TimeExpense.TEDate}"
                gf_GetReportFieldEasyName = "Time Expense Date"

            Case "{Activity.ActivityID}"
                ' Activity fields share the Activity_CustomLabel prefix. With "Task" stored there,
                ' this branch returns "Task ID".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Activity_CustomLabel") & " ID"

            Case "{Activity.ActivityBillable}"
                ' pFieldType is set before the caption is built. If the Session read below throws,
                ' the caller's variable has already been changed to "Boolean".
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Activity_CustomLabel") & " Billable"

            Case "{ActivityGroup.AGID}"
                ' The group table's key is captioned with the parent entity's label plus " Group",
                ' not with a separate group label.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Activity_CustomLabel") & " Group"

            Case "{Budget.BudgetID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Budget_CustomLabel") & " ID"

            Case "{Client.ClientID}"
                ' Client captions all start from Client_CustomLabel. Slots Client_CustomLabel_1 to
                ' _5 supply the names of the client "Other" fields.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " ID"

            Case "{Client.ClientZip}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " Zip Code"

            Case "{ClientGroup.CGID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " Group"

            Case "{Employee.EmployeeID}"
                ' Employee captions reuse slot 0 of the gs_Employee_CusLabels family, while slots
                ' 1 to 5 name the custom EmpOther fields.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{Employee.EmpDepartment}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Department"

            Case "{Employee.EmpTitle}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Title"

            Case "{EmployeeGroup.EGID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Group"

            Case "{Expense.ExpID}"
                ' EC_CustomLabel is the label for expense items, as opposed to the expense log
                ' entries captioned from ELCustomLabel.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " ID"

            Case "{ExpenseGroup.XGID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " Group"

            Case "{ExpenseLog.ELBillable}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Billable"

            Case "{ExpenseLog.ELBilled}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Billed"

            Case "{ExpenseLog.EmployeeID}"
                ' A foreign key is captioned with two session labels joined by a space, owning
                ' entity first. With "Expense" and "Staff" stored, this gives "Expense Staff ID".
                ' Either missing label leaves a double or leading space in place of its word.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{ExpenseLog.ExpID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("EC_CustomLabel") & " ID"

            Case "{ExpenseLog.ELFlag1}"
                pFieldType = "Boolean"
                ' The flag's caption text is entirely user-defined. When ELCustomLabelFlag1 is
                ' unset, the result is the expense log label followed by a lone trailing space.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("ELCustomLabelFlag1")

            Case "{ExpenseLog.ELFlag2}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("ELCustomLabelFlag2")

            Case "{ExpenseLog.ELFlag3}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("ELCustomLabelFlag3")

            Case "{ExpenseLog.ELPosted}"
                pFieldType = "Boolean"
                ' The posted column is shown to users as " Approved", so the caption text differs
                ' from the column name.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Approved"

            Case "{ExpenseLog.ProjectID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{FeeSchedule.FSID}"
                gf_GetReportFieldEasyName = "Fee Schedule ID"

            Case "{Payment.PayID}"
                ' Integer is assigned only to the two PayID fields, Payment.PayID and
                ' TransactionTable.PayID. Every other typed branch sets "Boolean".
                pFieldType = "Integer"
                gf_GetReportFieldEasyName = "Payment ID"

            Case "{Payment.ClientID}"
                ' Here the fixed word comes first and the session label second. With "Customer"
                ' stored, the result is "Payment Customer ID".
                gf_GetReportFieldEasyName = "Payment " & System.Web.HttpContext.Current.Session("Client_CustomLabel") & " ID"

            Case "{Payment.PayRetainer}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = "Payment Retainer"
            Case "{Project.ProjectID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{Project.BudgetID}"
                ' The project and budget labels are joined as project first. With "Job" and
                ' "Estimate" stored, the result is "Job Estimate ID".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("Budget_CustomLabel") & " ID"

            Case "{Project.ClientID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("Client_CustomLabel") & " ID"

            Case "{Project.ProjectConType}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Contract Type"

            Case "{Project.FSID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Fee Schedule"

            Case "{Project.EmployeeID}"
                ' The project's EmployeeID column is presented as " Manager" rather than an ID
                ' caption. The same pattern applies to Client.EmployeeID later.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Manager"

            Case "{Project.ProjectStatus}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Status"

            Case "{ProjectGroup.PGID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Group"

            Case "{TimeEntry.ActivityID}"
                ' Time entry foreign keys follow the owner-then-target order. With "Timesheet" and
                ' "Task" stored, the result is "Timesheet Task ID".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("Activity_CustomLabel") & " ID"

            Case "{TimeEntry.TEBill}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Bill"

            Case "{TimeEntry.TEBillStatus}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Bill Status"

            Case "{TimeEntry.EmployeeID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{TimeEntry.TEXtraWork}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Extra Work"

            Case "{TimeEntry.TEPosted}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Approved"

            Case "{TimeEntry.TEFlag1}"
                pFieldType = "Boolean"
                ' Like the expense log flags, the three time entry flags take their whole caption
                ' wording from TECustomLabelFlag1 to TECustomLabelFlag3.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("TECustomLabelFlag1")

            Case "{TimeEntry.TEFlag2}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("TECustomLabelFlag2")

            Case "{TimeEntry.TEFlag3}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("TECustomLabelFlag3")

            Case "{TimeEntry.TEOT}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " OT"

            Case "{TimeEntry.ProjectID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{TimeEntry.TEPosted}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Approved"

            Case "{TransactionTable.TransactionInvNum}"
                gf_GetReportFieldEasyName = "Invoice Number"

            Case "{TransactionTable.PayID}"
                pFieldType = "Integer"
                gf_GetReportFieldEasyName = "Transaction Pay ID"

            Case "{TransactionTable.ProjectID}"
                gf_GetReportFieldEasyName = "Transaction " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{Project.ParentProjectID}"
                ' The caption reads "Parent " plus the project label plus " ID". With "Job"
                ' stored, it is "Parent Job ID".
                gf_GetReportFieldEasyName = "Parent " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{TimeExpense.ProjectID}"
                gf_GetReportFieldEasyName = "Time Expense " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{TimeExpense.EmployeeID}"
                gf_GetReportFieldEasyName = "Time Expense " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{Employee.EmpOther1}"
                ' Custom employee field n is captioned with gs_Employee_CusLabels_n after the
                ' employee label. With "Staff" and "Badge" stored, this gives "Staff Badge".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_1")

            Case "{Employee.EmpOther2}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_2")

            Case "{Employee.EmpOther3}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_3")

            Case "{Employee.EmpOther4}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_4")

            Case "{Employee.EmpOther5}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_5")

            Case "{Client.ClientOther1}"
                ' Client custom field n pairs with session key Client_CustomLabel_n, one to five.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " " & System.Web.HttpContext.Current.Session("Client_CustomLabel_1")

            Case "{Client.ClientOther2}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " " & System.Web.HttpContext.Current.Session("Client_CustomLabel_2")

            Case "{Client.ClientOther3}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " " & System.Web.HttpContext.Current.Session("Client_CustomLabel_3")

            Case "{Client.ClientOther4}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " " & System.Web.HttpContext.Current.Session("Client_CustomLabel_4")

            Case "{Client.ClientOther5}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " " & System.Web.HttpContext.Current.Session("Client_CustomLabel_5")

            Case "{Project.ProjectOther1}"
                ' Project custom fields run to seven, each reading gs_Project_CusLabels_n for n
                ' from 1 to 7.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_1")

            Case "{Project.ProjectOther2}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_2")

            Case "{Project.ProjectOther3}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_3")

            Case "{Project.ProjectOther4}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_4")

            Case "{Project.ProjectOther5}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_5")

            Case "{Project.ProjectOther6}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_6")

            Case "{Project.ProjectOther7}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_7")

            Case "{Payment.PayMethod}"
                gf_GetReportFieldEasyName = "Payment Method"

            Case "{TimeExpense.TEBill}"
                ' In the TimeExpense branches the caption is assigned before pFieldType. Since
                ' fixed text cannot fail, the order has no effect on the result here.
                gf_GetReportFieldEasyName = "Time Expense Billable"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEBillStatus}"
                gf_GetReportFieldEasyName = "Time Expense Bill Status"

            Case "{TimeExpense.TEPosted}"
                gf_GetReportFieldEasyName = "Time Expense Approved"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEOT}"
                gf_GetReportFieldEasyName = "Time Expense Overtime"
                pFieldType = "Boolean"

            Case "{TimeExpense.IsSub}"
                ' The IsSub flag is captioned with fixed text in this table. On the Employee table
                ' the same column name is captioned from the vendor label instead.
                gf_GetReportFieldEasyName = "Time Expense is Vendor"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEXtraWork}"
                gf_GetReportFieldEasyName = "Time Expense Extra"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEFlag1}"
                gf_GetReportFieldEasyName = "Time Expense Flag 1"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEFlag2}"
                gf_GetReportFieldEasyName = "Time Expense Flag 2"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEFlag3}"
                gf_GetReportFieldEasyName = "Time Expense Flag 3"
                pFieldType = "Boolean"

            Case "{TimeExpense.ApprovalStatus}"
                gf_GetReportFieldEasyName = "Time Expense Approval Status"

            Case "{TimeExpense.TEMemoExists}"
                gf_GetReportFieldEasyName = "Time Expense Memo Exists"
                pFieldType = "Boolean"

            Case "{TimeExpense.TEBillRate}"
                gf_GetReportFieldEasyName = "Time Expense Bill Rate"

            Case "{TimeExpense.TECostRate}"
                gf_GetReportFieldEasyName = "Time Expense Cost Rate"

            Case "{ExpenseLog.Reimbursable}"
                gf_GetReportFieldEasyName = "Time Expense Reimbursable"
                pFieldType = "Boolean"

            Case "{ExpenseLog.ELPaid}"
                ' The expense item label supplies the prefix for these expense log flags, not the
                ' expense log label.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " Paid to Employee"
                pFieldType = "Boolean"

            Case "{ExpenseLog.IsProduct}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " is Product"
                pFieldType = "Boolean"

            Case "{Activity.IsInActive}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Activity_CustomLabel") & " Is Inactive"
                pFieldType = "Boolean"

            Case "{Expense.ExpBillable}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " Billable"
                pFieldType = "Boolean"

            Case "{Expense.IsInActive}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " Is Inactive"
                pFieldType = "Boolean"

            Case "{TimeExpense.ActivityID}"
                gf_GetReportFieldEasyName = "Time Expense Item"

            Case "{ProjectControl.ProjectID}"
                ' The "(PC)" suffix sets this project ID apart from Project.ProjectID, which would
                ' otherwise share the caption "Job ID".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID (PC)"

            Case "{TimeExpense.TEBillRate}"
                gf_GetReportFieldEasyName = "Time Expense Bill Rate"

            Case "{TimeExpense.TECostRate}"
                gf_GetReportFieldEasyName = "Time Expense Cost Rate"

            Case "{FeeSchedule.Status}"
                gf_GetReportFieldEasyName = "Fee Schedule Status"

            Case "{FeeScheduleExp.Status}"
                gf_GetReportFieldEasyName = "Expense Fee Schedule Status"

            Case "{FeeScheduleExp.FSExpID}"
                gf_GetReportFieldEasyName = "Expense Fee Schedule ID"

            Case "{Client.EmployeeID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " Manager"

            Case "{Client.Status}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " Status"
            Case "{ProjectJournal.JDate}"
                gf_GetReportFieldEasyName = "Journal Entry Date"

            Case "{ProjectJournal.ProjectID}"
                ' The project label appears twice: once for the journal's owner and once for the
                ' key. With "Job" stored, the result is "Job Journal Job ID".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Journal " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{ProjectJournal.EmployeeID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Journal " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{ProjectJournal.JType}"
                gf_GetReportFieldEasyName = "Journal Type"

            Case "{Employee.Status}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Status"
            Case "{Employee.IsSub}"
                ' VNDRCustonLabel is the session key for the vendor entity name and is read under
                ' that exact spelling here and in the vendor bill and purchase order branches. A
                ' key spelled differently elsewhere would find nothing and give an empty prefix.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("VNDRCustonLabel") & " Records"

            Case "{Employee.EmpManager}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Manager"

            Case "{Project.DueDate}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " Due Date"

            Case "{AccountList.AccountID}"
                gf_GetReportFieldEasyName = "Account ID"

            Case "{AccountList.AccountTypeID}"
                gf_GetReportFieldEasyName = "Account Type"

            Case "{AccountList.IsInActive}"
                gf_GetReportFieldEasyName = "Account Is Inactive"

            Case "{PurchaseOrder.PONumber}"
                ' Purchase order captions start from PurchaseOrder_CustomLabel. With "PO" stored,
                ' this gives "PO Number".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " Number"

            Case "{PurchaseOrder.VendorID}"
                ' Three-part keys are not used. This joins only two labels and " ID", so with "PO"
                ' and "Supplier" stored the result is "PO Supplier ID".
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " " & System.Web.HttpContext.Current.Session("VNDRCustonLabel") & " ID"

            Case "{PurchaseOrder.ProjectID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{VendorBill.BillNumber}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("VNDRCustonLabel") & " Bill Number"

            Case "{VendorBill.VendorID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("VNDRCustonLabel") & " ID"

            Case "{VendorBill.BillDate}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("VNDRCustonLabel") & " Bill Date"

            Case "{EmployeeProjectData.StartDate}"
                gf_GetReportFieldEasyName = "Allocation Start Date"

            Case "{EmployeeProjectData.EndDate}"
                gf_GetReportFieldEasyName = "Allocation End Date"

            Case "{TransactionTable.isLateFeeInvoice}"
                pFieldType = "Boolean"
                ' The late fee flag is the only TransactionTable field typed as Boolean in this
                ' Select.
                gf_GetReportFieldEasyName = "Late Fee Invoices"

            Case "{TransactionTable.ClientID}"
                gf_GetReportFieldEasyName = "Transaction " & System.Web.HttpContext.Current.Session("Client_CustomLabel") & " ID"

            Case "{RetainerHistory.TransactionInvNum}"
                gf_GetReportFieldEasyName = "Retainer Invoice Number"

            Case "{ToDoTable.EntryType}"
                gf_GetReportFieldEasyName = "To Do Entry Type"

            Case "{ToDoTable.Priority}"
                gf_GetReportFieldEasyName = "Priority"

            Case "{WorkFlow.EntryType}"
                gf_GetReportFieldEasyName = "Work Flow Entry Type"

            Case "{WorkFlow.WorkFlowAction}"
                gf_GetReportFieldEasyName = "Work Flow Action"

            Case "{WorkFlow.ActionBy}"
                gf_GetReportFieldEasyName = "Work Flow Action By"

            Case "{WorkFlow.WorkFlowType}"
                gf_GetReportFieldEasyName = "Work Flow Type"

            Case "{RetainerHistory.InvoiceDate}"
                gf_GetReportFieldEasyName = "Retainer Invoice Date"

            Case "{ToDoTable.StartDate}"
                gf_GetReportFieldEasyName = "To Do Start Date"

            Case "{ToDoTable.EndDate}"
                gf_GetReportFieldEasyName = "To Do End Date"

            Case "{WorkFlow.EventDate}"
                gf_GetReportFieldEasyName = "Work Flow Event Date"

            Case "{APTransactionTable.TransactionType}"
                gf_GetReportFieldEasyName = "Transaction Type"

            Case "{APTransactionTable.Ref}"
                gf_GetReportFieldEasyName = "Reference"

            Case "{APTransactionTable.PayeeID}"
                gf_GetReportFieldEasyName = "Payee"

            Case "{APTransactionTable.PayeeType}"
                gf_GetReportFieldEasyName = "Payee Type"

            Case "{APTransactionDetails.DebitAccountID}"
                gf_GetReportFieldEasyName = "Debit Account"

            Case "{APTransactionDetails.CreditAccountID}"
                gf_GetReportFieldEasyName = "Credit Account"

            Case "{CheckDetails.CheckNumber}"
                gf_GetReportFieldEasyName = "Check Number"

            Case "{Deposit.DepositToAccountID}"
                gf_GetReportFieldEasyName = "Deposit To Account"

            Case "{CheckDetails.PrintStatus}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = "To Print"

            Case "{DepositDetails.DepositFromAccountID}"
                gf_GetReportFieldEasyName = "Deposit From Account"

            Case "{DepositDetails.DepositorID}"
                gf_GetReportFieldEasyName = "Depositor"

            Case "{DepositDetails.DepositorType}"
                gf_GetReportFieldEasyName = "Depositor Type"

            Case "{APTransactionTable.TransactionDate}"
                gf_GetReportFieldEasyName = "AP Transaction Date"

            Case "{CheckDetails.CheckDate}"
                gf_GetReportFieldEasyName = "Check Date"

            Case "{Deposit.TransactionDate}"
                gf_GetReportFieldEasyName = "Deposit Date"

            Case "{TransactionTable.ReferenceNum}"
                gf_GetReportFieldEasyName = "Reference Number"

            Case "{TransactionTable.RFNumber}"
                gf_GetReportFieldEasyName = "Referral Number"

            Case "{ProfitAndLossCash.AccountID}"
                gf_GetReportFieldEasyName = "PL Cash Account ID"

            Case "{ProfitAndLossCash.ProjectID}"
                ' Profit and loss fields get a "PL Cash " or "PL Accrual " prefix so that the two
                ' report sources' fields can be told apart in one list.
                gf_GetReportFieldEasyName = "PL Cash " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{ProfitAndLossCash.EmployeeID}"
                gf_GetReportFieldEasyName = "PL Cash " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{ProfitAndLossAccrual.AccountID}"
                gf_GetReportFieldEasyName = "PL Accrual Account ID"

            Case "{ProfitAndLossAccrual.ProjectID}"
                gf_GetReportFieldEasyName = "PL Accrual " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{ProfitAndLossAccrual.EmployeeID}"
                gf_GetReportFieldEasyName = "PL Accrual " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{BudgetComparisonByActivity.ProjectID}"
                gf_GetReportFieldEasyName = "Budget " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{BudgetComparisonByEmployee.ProjectID}"
                ' The prefix "Budget_1 " is literal text, so this caption differs from the
                ' activity comparison's "Budget " caption.
                gf_GetReportFieldEasyName = "Budget_1 " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{ProfitAndLossAccrual.TEDate}"
                gf_GetReportFieldEasyName = "Accrual Basis TE Date"

            Case "{ProfitAndLossAccrual.InvoiceDate}"
                gf_GetReportFieldEasyName = "Accrual Basis Invoice Date"

            Case "{ProfitAndLossCash.TEDate}"
                gf_GetReportFieldEasyName = "Cash Basis Receipt Date"

            Case "{ProfitAndLossCash.Invdate}"
                gf_GetReportFieldEasyName = "Cash Basis Invoice Date"

            ' This key has no braces and no table part. It is matched as an exact string like the
            ' others.
            Case "INVOICE_PAYMENT_JOINT_FILTER"
                gf_GetReportFieldEasyName = "Invoice/Payment Date"

            Case "{TimeEntry.ApprovalStatus}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Approval Status"

            Case "{ExpenseLog.ApprovalStatus}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Approval Status"

            Case "{TransactionTable.ApprovalStatus}"
                gf_GetReportFieldEasyName = "Invoice Approval Status"

            Case "{VendorBill.ApprovalStatus}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("VNDRCustonLabel") & " Bill Approval Status"

            ' These three keys have an empty table part before the dot and are still matched
            ' literally. Their captions are fixed and carry no type.
            Case "{.QUICKBOOKS_SYNCED}"
                gf_GetReportFieldEasyName = "QuickBooks Synced"

            Case "{.PEACHTREE_SYNCED}"
                gf_GetReportFieldEasyName = "Peachtree Synced"

            Case "{.MYOB_SYNCED}"
                gf_GetReportFieldEasyName = "MYOB Synced"

            Case "{ToDoTable.Status}"
                gf_GetReportFieldEasyName = "To Do Status"

            Case "{ToDoTable.DateCompleted}"
                gf_GetReportFieldEasyName = "To Do Completed Date"

            Case "{PurchaseOrderDetail.ProjectID}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " Detail " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{ProfitAndLossCash.PayDate}"
                gf_GetReportFieldEasyName = "Cash Basis Payment Date"

            Case "{TransactionDetail.Date}"
                gf_GetReportFieldEasyName = "Transaction Detail Date"

            Case "{Payment.PayRef}"
                gf_GetReportFieldEasyName = "Payment Reference"

            Case "{TransactionTable.Other1}"
                ' Invoice custom fields take their names from gs_IR_CustLabel_1 to _5 behind the
                ' fixed word "Invoice". An unset slot leaves "Invoice " with a trailing space.
                gf_GetReportFieldEasyName = "Invoice " & System.Web.HttpContext.Current.Session("gs_IR_CustLabel_1")

            Case "{TransactionTable.Other2}"
                gf_GetReportFieldEasyName = "Invoice " & System.Web.HttpContext.Current.Session("gs_IR_CustLabel_2")

            Case "{TransactionTable.Other3}"
                gf_GetReportFieldEasyName = "Invoice " & System.Web.HttpContext.Current.Session("gs_IR_CustLabel_3")

            Case "{TransactionTable.Other4}"
                gf_GetReportFieldEasyName = "Invoice " & System.Web.HttpContext.Current.Session("gs_IR_CustLabel_4")

            Case "{TransactionTable.Other5}"
                gf_GetReportFieldEasyName = "Invoice " & System.Web.HttpContext.Current.Session("gs_IR_CustLabel_5")

            Case "{PTORequests.ApprovalStatus}"
                ' pFieldType is set to "Boolean" here alongside a caption naming a status. Callers
                ' that branch on the type see a Boolean for this field.
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = "PTO Approval Status"

            Case "{TimeEntry.Other1}"
                ' Time entry custom fields run from one to six and read gs_TimeEntry_CusLabels_n.
                ' The expense log custom fields below read gs_ExpenseLog_CusLabels_n the same way.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_TimeEntry_CusLabels_1")

            Case "{TimeEntry.Other2}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_TimeEntry_CusLabels_2")

            Case "{TimeEntry.Other3}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_TimeEntry_CusLabels_3")

            Case "{TimeEntry.Other4}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_TimeEntry_CusLabels_4")

            Case "{TimeEntry.Other5}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_TimeEntry_CusLabels_5")

            Case "{TimeEntry.Other6}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_TimeEntry_CusLabels_6")

            Case "{ExpenseLog.Other1}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_ExpenseLog_CusLabels_1")

            Case "{ExpenseLog.Other2}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_ExpenseLog_CusLabels_2")

            Case "{ExpenseLog.Other3}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_ExpenseLog_CusLabels_3")

            Case "{ExpenseLog.Other4}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_ExpenseLog_CusLabels_4")

            Case "{ExpenseLog.Other5}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_ExpenseLog_CusLabels_5")

            Case "{ExpenseLog.Other6}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " " & System.Web.HttpContext.Current.Session("gs_ExpenseLog_CusLabels_6")

            Case "{TimeExpense.Other1}"
                ' Unlike the time entry and expense log custom fields, the TimeExpense ones get
                ' fixed numbered captions, so they ignore any session labels.
                gf_GetReportFieldEasyName = "Time Expense Custom 1"

            Case "{TimeExpense.Other2}"
                gf_GetReportFieldEasyName = "Time Expense Custom 2"

            Case "{TimeExpense.Other3}"
                gf_GetReportFieldEasyName = "Time Expense Custom 3"

            Case "{TimeExpense.Other4}"
                gf_GetReportFieldEasyName = "Time Expense Custom 4"

            Case "{TimeExpense.Other5}"
                gf_GetReportFieldEasyName = "Time Expense Custom 5"

            Case "{TimeExpense.Other6}"
                gf_GetReportFieldEasyName = "Time Expense Custom 6"

            Case "{EmployeeProjectData.ProjectID}"
                ' Allocation captions come from the EmployeeProjectData table. With "Job" stored,
                ' the result is "Allocation Job ID".
                gf_GetReportFieldEasyName = "Allocation " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

            Case "{EmployeeProjectData.EmployeeID}"
                gf_GetReportFieldEasyName = "Allocation " & System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"

            Case "{EmployeeProjectData.Priority}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = "Allocation Priority"

            Case "{TransactionDetailCash.Date}"
                gf_GetReportFieldEasyName = "Cash Transaction Date"

            Case "{PTORequests.DateRequested}"
                gf_GetReportFieldEasyName = "PTO Request Date"

            Case "{PTORequests.StartDate}"
                gf_GetReportFieldEasyName = "PTO Start Date"

            Case "{TransactionSummary.TransactionDate}"
                gf_GetReportFieldEasyName = "Transaction Summary Date"

            Case "{BalanceSheetCash.Date}"
                gf_GetReportFieldEasyName = "Balance Sheet Date"

            Case "{BalanceSheetAccrual.TransactionDate}"
                gf_GetReportFieldEasyName = "Balance Sheet Transaction Date"

            Case "{PurchaseOrder.PODate}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " Date"

            Case "{ClassList.ClassName}"
                gf_GetReportFieldEasyName = "Class"

            Case "{TimeExpense.DataTbl}"
                ' This branch and the two expense type branches below report "Boolean" for a field
                ' captioned as a type.
                gf_GetReportFieldEasyName = "Time Expense Type"
                pFieldType = "Boolean"

            Case "{ExpenseLog.ExpType}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Type"

            Case "{Expense.ExpType}"
                pFieldType = "Boolean"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("EC_CustomLabel") & " Type"

            Case "{TimeExpense.CreatedOn}"
                gf_GetReportFieldEasyName = "Time Expense Create Date"

            Case "{TimeEntry.CreatedOn}"
                ' Create date captions exist for three sources. Only the TimeExpense one is fixed
                ' text, and the other two use their entity's session label.
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("TECustomLabel") & " Create Date"

            Case "{ExpenseLog.CreatedOn}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("ELCustomLabel") & " Create Date"

            Case "{Client.ClientSince}"
                gf_GetReportFieldEasyName = System.Web.HttpContext.Current.Session("Client_CustomLabel") & " Since"

            Case "{TransactionDetail.AccountID}"
                ' Three different fields return the same caption "Account ID"
                ' (AccountList.AccountID, TransactionDetail.AccountID and VendorBill.APAccountID).
                ' A caption cannot be mapped back to a single field reference.
                gf_GetReportFieldEasyName = "Account ID"

            Case "{VendorBill.APAccountID}"
                gf_GetReportFieldEasyName = "Account ID"

            Case "{ToDoTable.LinkedRecordID}"
                ' This field gets the bare caption "ID" with no entity prefix, so it does not
                ' depend on any session value.
                gf_GetReportFieldEasyName = "ID"

        End Select

    End Function

End Module
