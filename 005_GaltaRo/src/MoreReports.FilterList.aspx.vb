' Fills the report screen's eight drop-down lists with only those fields that the chosen Crystal
' Reports file can use. A fixed table pairs display labels, built from per-session custom label
' text, with Crystal field references of the form {Table.Field}. The report is loaded, each of its
' tables is checked against the database schema, and each pair whose table appears in the report
' goes either to the two date filter lists or to the four mapping lists. Grouping choices are then
' derived from the mapping lists' ID entries and placed in the last two lists. Every list ends
' with a blank "None" entry that is left selected. Failures reach one handler that closes the
' report and shows an alert worded by how far loading got.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.IO
Imports System.Web.UI.WebControls.FileUpload
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Reads the report name from lblReportName and rebuilds cmbField1 to cmbField8 from scratch on
    ''' every call, so it can run again whenever the chosen report changes.
    ''' </summary>
    Private Sub fp_GetFilterListNET()

        ' Each flag turns True once its group entry has been added to cmbField7/8, so each group
        ' appears at most once; as locals they start False on every call.
        Dim ab_is_Activity_Group As Boolean, ab_is_Client_Group As Boolean, ab_is_Employee_Group As Boolean, _
        ab_is_FS_XP_Group As Boolean, ab_is_FS_XP_Group_00 As Boolean, ab_is_Vendor_Group As Boolean

        ' The report folder is re-read from the session on each call and later joined to the file
        ' name with no separator, so the stored path must end with one (for example a folder
        ' ending in a backslash plus "Billing\Account Transaction.rpt").
        gs_ReportDir = Session("ReportsPath") 'Added 3-22-2012 %%%%%%%%%%%%%%%%

        Dim as_SQLConnectionString, as_Tables, as_Columns, as_Field1, as_Field2 As String
        Dim ls_File_Choice, ls_File_Name, ls_Message_01 As String
        Dim ls_MessageNumber As String = ""
        Dim ls_StatusMessage As String = ""

        Dim li_TableExists As Short
        Dim li_ReportOpen As Short
        Dim ldt_Table As DataTable
        Dim li_CounterA, li_CounterB, li_CountColumns, li_NumTables As Short
        Dim li_FlagX, li_FlagC As Short
        Dim lb_TableMatch As Boolean

        Dim ai_NumRows, ai_CounterA As Short
        Dim arrColumns() As String
        Dim arrMapping() As String
        Dim arrDate() As String
        Dim j As Short
        Dim MyListItem1 As ListItem
        Dim MyListItem2 As ListItem
        Dim li_NumItems As Short


        Dim as_FilterName() As String
        Dim as_FieldName() As String
        Dim ar_RptReportDocument As ReportDocument
        Dim ls_Label As String
        Dim l_Substring As String

        ls_Label = ""
        l_Substring = ""
        as_Field1 = ""
        as_Field2 = ""
        li_FlagX = 0
        ls_File_Choice = ""

        ''*** Create a table to store data for the list box.  ***
        Dim as_filterList As New DataTable
        as_filterList.Columns.Add("FilterName")
        as_filterList.Columns.Add("FieldName")

        '**** Clear List Boxes ****
        cmbField1.Items.Clear()
        ' All eight lists are emptied before the name check below, so a blank report name leaves
        ' every list empty rather than holding the previous report's fields.
        cmbField2.Items.Clear()
        cmbField3.Items.Clear()
        cmbField4.Items.Clear()
        cmbField5.Items.Clear()
        cmbField6.Items.Clear()
        cmbField7.Items.Clear()
        cmbField8.Items.Clear()


        '---------------------------------------------------------------
        'v17.1 Custom Labels Coversion From INI File to DB - 09/19/2018
        '---------------------------------------------------------------


        '*** Get the name of the file being processed. ***
        ls_File_Name = lblReportName.Text
        cmbField1.DataSource = Nothing      '** Clear the Filter1 ListBox **
        cmbField2.DataSource = Nothing      '** Clear the Filter2 ListBox **
        cmbField3.DataSource = Nothing      '** Clear the Mapping1 ListBox **
        cmbField4.DataSource = Nothing      '** Clear the Mapping2 ListBox **
        cmbField5.DataSource = Nothing      '** Clear the Parameter1 ListBox **
        cmbField6.DataSource = Nothing      '** Clear the Parameter2 ListBox **

        ' Appending "" to the trimmed text makes the blank test below work even if the label text
        ' is empty or only spaces.
        ls_File_Choice = Trim(ls_File_Name) & ""

        If ls_File_Choice = "" Then

            Exit Sub

        End If

        ' The full path used by ReportDocument.Load further down; it is also quoted in the
        ' file-not-found alert.
        ls_File_Name = gs_ReportDir & ls_File_Choice

        Dim rs_GetCustomLabel As OleDbDataReader

        ' *** Load Filter Label variables ***



        If Session("ELCustomLabelFlag1") = "" Then

            ' Each lookup runs only when its session key is missing or empty (a missing session
            ' value compares equal to "" here), so labels loaded once are reused on later calls in
            ' the same session.
            Call fp_GetCustomLabel("ELCustomLabelFlag")
        End If

        ' Only these label groups are checked and loaded here; other session labels used below,
        ' such as the Activity, Budget, EC and TE labels, are read as they stand, and a missing
        ' one leaves its list text starting with a space.
        If Session("gs_Employee_CusLabels_1") = "" Then
            Call fp_GetCustomLabel("gs_Employee_CusLabels")

        End If

        If Session("gs_Project_CusLabels_1") = "" Then

            Call fp_GetCustomLabel("gs_Project_CusLabels")

        End If


        If Session("Client_CustomLabel_1") = "" Then


            Call fp_GetCustomLabel("Client_CustomLabel")

        End If




        '****************************************************************
        '   Set up array with Filter Field Names and Corresponding mapping
        '****************************************************************

        j = 102

        ReDim arrMapping(j)
        ReDim arrColumns(j)

        ' arrMapping (list text) and arrColumns (Crystal field reference) are parallel and
        ' 1-based: index 0 is never filled and the loop below reads from 1, so a new field needs
        ' the same index in both arrays.
        arrMapping(1) = Session("Activity_CustomLabel") & " ID"
        arrColumns(1) = "{Activity.ActivityID}"
        arrMapping(2) = Session("Activity_CustomLabel") & " Billable"
        arrColumns(2) = "{Activity.ActivityBillable} "
        arrMapping(3) = Session("Activity_CustomLabel") & " Group"
        arrColumns(3) = "{ActivityGroup.AGID}"
        arrMapping(4) = Session("Budget_CustomLabel") & " ID"
        arrColumns(4) = "{Budget.BudgetID}"
        arrMapping(5) = Session("Client_CustomLabel") & " ID"
        arrColumns(5) = "{Client.ClientID}"
        arrMapping(6) = Session("Client_CustomLabel") & " Zip Code"
        arrColumns(6) = "{Client.ClientZip}"
        arrMapping(7) = Session("Client_CustomLabel") & " Group"
        arrColumns(7) = "{ClientGroup.CGID}"
        arrMapping(8) = Session("gs_Employee_CusLabels_0") & " ID"
        arrColumns(8) = "{Employee.EmployeeID}"
        arrMapping(9) = Session("gs_Employee_CusLabels_0") & " Department"
        arrColumns(9) = "{Employee.EmpDepartment}"
        arrMapping(10) = Session("gs_Employee_CusLabels_0") & " Title"
        arrColumns(10) = "{Employee.EmpTitle}"
        arrMapping(11) = Session("gs_Employee_CusLabels_0") & " Group"
        arrColumns(11) = "{EmployeeGroup.EGID}"
        arrMapping(12) = Session("EC_CustomLabel") & " ID"
        arrColumns(12) = "{Expense.ExpID}"
        arrMapping(13) = Session("EC_CustomLabel") & " Group"
        arrColumns(13) = "{ExpenseGroup.XGID}"
        arrMapping(14) = Session("ELCustomLabel") & " Billable"
        arrColumns(14) = "{ExpenseLog.ELBillable}"
        arrMapping(15) = Session("ELCustomLabel") & " Log Billed"
        arrColumns(15) = "{ExpenseLog.ELBilled}"
        ' Composite labels join two session labels with a space; if the second label is empty the
        ' text still ends in " ID", which the grouping search further down relies on.
        arrMapping(16) = Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID"
        arrColumns(16) = "{ExpenseLog.EmployeeID}"
        arrMapping(17) = Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"
        arrColumns(17) = "{ExpenseLog.ExpID}"
        ' The flag labels come straight from session text, so an unset flag label gives an item
        ' whose text is just the Expense Log label and a trailing space.
        arrMapping(18) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
        arrColumns(18) = "{ExpenseLog.ELFlag1}"
        arrMapping(19) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
        arrColumns(19) = "{ExpenseLog.ELFlag2}"
        arrMapping(20) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
        arrColumns(20) = "{ExpenseLog.ELFlag3}"
        arrMapping(21) = Session("ELCustomLabel") & " Approved"
        arrColumns(21) = "{ExpenseLog.ELPosted}"
        arrMapping(22) = Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(22) = "{ExpenseLog.ProjectID}"
        arrMapping(23) = "Fee Schedule ID"
        arrColumns(23) = "{FeeSchedule.FSID}"
        arrMapping(24) = "Payment ID"
        ' The text outside the braces changes the table name taken later: Substring(1,
        ' IndexOf(".") - 1) on this value yields "x{Payment", which matches no report table, so
        ' this entry and index 49 are never added to any list.
        arrColumns(24) = "xx{Payment.PayID}xx"
        arrMapping(25) = "Payment " & Session("Client_CustomLabel") & " ID"
        arrColumns(25) = "{Payment.ClientID}"
        arrMapping(26) = "Payment Retainer"
        arrColumns(26) = "{Payment.PayRetainer}"
        arrMapping(27) = Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(27) = "{Project.ProjectID}"
        arrMapping(28) = "Parent " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(28) = "{Project.ParentProjectID}"
        arrMapping(29) = Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"
        arrColumns(29) = "{Project.BudgetID}"
        arrMapping(30) = Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
        arrColumns(30) = "{Project.ClientID}"
        arrMapping(31) = Session("gs_Project_CusLabels_0") & " Contract Type"
        arrColumns(31) = "{Project.ProjectConType}"
        arrMapping(32) = Session("gs_Project_CusLabels_0") & " Fee Schedule"
        arrColumns(32) = "{Project.FSID}"
        arrMapping(33) = Session("gs_Project_CusLabels_0") & " Manager"
        arrColumns(33) = "{Project.EmployeeID}"
        arrMapping(34) = Session("gs_Project_CusLabels_0") & " Status"
        arrColumns(34) = "{Project.ProjectStatus}"
        arrMapping(35) = Session("gs_Project_CusLabels_0") & " Group"
        arrColumns(35) = "{ProjectGroup.PGID}"

        arrMapping(36) = Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " ID"
        arrColumns(36) = "{TimeEntry.ActivityID}"
        arrMapping(37) = Session("TECustomLabel") & " Bill"
        arrColumns(37) = "{TimeEntry.TEBill}"
        arrMapping(38) = Session("TECustomLabel") & " Bill Status"
        arrColumns(38) = "{TimeEntry.TEBillStatus}"
        arrMapping(39) = Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID"
        arrColumns(39) = "{TimeEntry.EmployeeID}"
        arrMapping(40) = Session("TECustomLabel") & " Extra Work"
        arrColumns(40) = "{TimeEntry.TEXtraWork}"
        arrMapping(41) = Session("TECustomLabel") & " Approved"
        arrColumns(41) = "{TimeEntry.TEPosted}"
        ' As with the Expense Log flags above, the Time Entry flag texts are taken from the
        ' session as they stand.
        arrMapping(42) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag1")
        arrColumns(42) = "{TimeEntry.TEFlag1}"
        arrMapping(43) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag2")
        arrColumns(43) = "{TimeEntry.TEFlag2}"
        arrMapping(44) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag3")
        arrColumns(44) = "{TimeEntry.TEFlag3}"
        arrMapping(45) = Session("TECustomLabel") & " OT"
        arrColumns(45) = "{TimeEntry.TEOT}"
        arrMapping(46) = Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(46) = "{TimeEntry.ProjectID}"
        arrMapping(47) = Session("TECustomLabel") & " Approved"
        arrColumns(47) = "{TimeEntry.TEPosted}"
        arrMapping(48) = "Invoice Number"
        arrColumns(48) = "{TransactionTable.TransactionInvNum}"
        arrMapping(49) = "Transaction Pay ID"
        arrColumns(49) = "xx{TransactionTable.PayID}xx"
        arrMapping(50) = "Transaction " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(50) = "{TransactionTable.ProjectID}"
        arrMapping(51) = Session("gs_Project_CusLabels_0") & " ID (PC)"
        arrColumns(51) = "{ProjectControl.ProjectID} "

        arrMapping(52) = "Time Expense " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(52) = "{TimeExpense.ProjectID} "
        arrMapping(53) = "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID"
        arrColumns(53) = "{TimeExpense.EmployeeID}"

        arrMapping(54) = Session("gs_Employee_CusLabels_0") & " Date Hired"
        arrColumns(54) = "{Employee.EmpDateHired}"
        ' Indexes 54 to 61 hold date fields; the routing test below sends exactly this index range
        ' to the date filter lists, so inserting or moving entries inside this block changes which
        ' fields count as dates.
        arrMapping(55) = Session("ELCustomLabel") & " Date"
        arrColumns(55) = "{ExpenseLog.ELDate}"
        arrMapping(56) = "Payment Date"
        arrColumns(56) = "{Payment.PayDate}"
        arrMapping(57) = Session("gs_Project_CusLabels_0") & " Start Date"
        arrColumns(57) = "{Project.ProjectStartDate}"
        arrMapping(58) = Session("TECustomLabel") & " Date"
        arrColumns(58) = "{TimeEntry.TEDate}"
        arrMapping(59) = "Transaction Date"
        arrColumns(59) = "{TransactionTable.TransactionDate}"
        arrMapping(60) = "Invoice Date"
        arrColumns(60) = "{TransactionTable.InvoiceDate}"
        arrMapping(61) = "Time Expense Date"
        arrColumns(61) = "{TimeExpense.TEDate}"

        arrMapping(62) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")
        arrColumns(62) = "{Employee.EmpOther1}"
        arrMapping(63) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")
        arrColumns(63) = "{Employee.EmpOther2}"
        arrMapping(64) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")
        arrColumns(64) = "{Employee.EmpOther3}"
        arrMapping(65) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")
        arrColumns(65) = "{Employee.EmpOther4}"
        arrMapping(66) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
        arrColumns(66) = "{Employee.EmpOther5}"
        arrMapping(67) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")
        arrColumns(67) = "{Client.ClientOther1}"
        arrMapping(68) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")
        arrColumns(68) = "{Client.ClientOther2}"
        arrMapping(69) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")
        arrColumns(69) = "{Client.ClientOther3}"
        arrMapping(70) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")
        arrColumns(70) = "{Client.ClientOther4}"
        arrMapping(71) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
        arrColumns(71) = "{Client.ClientOther5}"
        arrMapping(72) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")
        arrColumns(72) = "{Project.ProjectOther1}"
        arrMapping(73) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")
        arrColumns(73) = "{Project.ProjectOther2}"
        arrMapping(74) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")
        arrColumns(74) = "{Project.ProjectOther3}"
        arrMapping(75) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")
        arrColumns(75) = "{Project.ProjectOther4}"
        arrMapping(76) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")
        arrColumns(76) = "{Project.ProjectOther5}"
        arrMapping(77) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")
        arrColumns(77) = "{Project.ProjectOther6}"
        arrMapping(78) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")
        arrColumns(78) = "{Project.ProjectOther7}"

        arrMapping(79) = "Payment Method"
        arrColumns(79) = "{Payment.PayMethod}"

        arrMapping(80) = "Time Expense Billable"
        arrColumns(80) = "{TimeExpense.TEBill}"
        arrMapping(81) = "Time Expense Bill Status"
        arrColumns(81) = "{TimeExpense.TEBillStatus}"
        arrMapping(82) = "Time Expense Approved"
        arrColumns(82) = "{TimeExpense.TEPosted}"
        arrMapping(83) = "Time Expense Overtime"
        arrColumns(83) = "{TimeExpense.TEOT}"

        arrMapping(84) = "Time Expense is Vendor"
        arrColumns(84) = "{TimeExpense.IsSub}"
        arrMapping(85) = "Time Expense Extra"
        arrColumns(85) = "{TimeExpense.TEXtraWork}"
        arrMapping(86) = "Time Expense Flag 1"
        arrColumns(86) = "{TimeExpense.TEFlag1}"
        arrMapping(87) = "Time Expense Flag 2"
        arrColumns(87) = "{TimeExpense.TEFlag2}"
        arrMapping(88) = "Time Expense Flag 3"
        arrColumns(88) = "{TimeExpense.TEFlag3}"
        arrMapping(89) = "Time Expense Approval Status"
        arrColumns(89) = "{TimeExpense.ApprovalStatus}"
        arrMapping(90) = "Time Expense Memo Exists"
        arrColumns(90) = "{TimeExpense.TEMemoExists}"

        arrMapping(91) = "Time Expense Bill Rate"
        arrColumns(91) = "{TimeExpense.TEBillRate}"
        arrMapping(92) = "Time Expense Cost Rate"
        arrColumns(92) = "{TimeExpense.TECostRate}"

        arrMapping(93) = "Time Expense Reimbursable"
        arrColumns(93) = "{ExpenseLog.Reimbursable}"

        arrMapping(94) = Session("EC_CustomLabel") & " Paid to Employee"
        arrColumns(94) = "{ExpenseLog.ELPaid}"
        arrMapping(95) = Session("EC_CustomLabel") & " is Product"
        arrColumns(95) = "{ExpenseLog.IsProduct}"

        arrMapping(96) = Session("Activity_CustomLabel") & " Is Inactive"
        arrColumns(96) = "{Activity.IsInActive}"

        arrMapping(97) = Session("EC_CustomLabel") & " Billable"
        arrColumns(97) = "{Expense.ExpBillable}"

        arrMapping(98) = Session("EC_CustomLabel") & " Is Inactive"
        arrColumns(98) = "{Expense.IsInActive}"

        arrMapping(99) = "Time Expense Item"
        arrColumns(99) = "{TimeExpense.ActivityID}"
        arrMapping(100) = "Fee Schedule Status"
        arrColumns(100) = "{FeeSchedule.Status}"

        arrMapping(101) = "Expense Fee Schedule Status"
        arrColumns(101) = "{FeeScheduleExp.Status}"
        arrMapping(102) = "Expense Fee Schedule ID"
        arrColumns(102) = "{FeeScheduleExp.FSExpID}"

        ' ReDim Preserve keeps entries 1 to 102 and extends both arrays to 140 so entries 103
        ' onward can be added.
        ReDim Preserve arrMapping(j + 38)
        ReDim Preserve arrColumns(j + 38)
        ' arrDate is allocated fresh with every slot Nothing, so only slots set explicitly below
        ' are treated as dates; the earlier date block is recognized by index range instead.
        ReDim arrDate(j + 38)

        ' The loop below runs from 1 to this value and reads arrDate(li_i). arrDate is sized to
        ' the same bound, so raising this bound without resizing arrDate throws IndexOutOfRange.
        li_NumTables = j + 38
        arrMapping(103) = Session("Client_CustomLabel") & " Manager"
        arrColumns(103) = "{Client.EmployeeID}"

        arrMapping(104) = Session("Client_CustomLabel") & " Status"
        arrColumns(104) = "{Client.Status}"

        arrMapping(105) = "Journal Entry Date"
        arrColumns(105) = "{ProjectJournal.JDate}"
        ' arrDate holds strings, so True is stored as the text "True"; only the fact that the slot
        ' is not Nothing is tested when routing.
        arrDate(105) = True

        arrMapping(106) = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(106) = "{ProjectJournal.ProjectID}"

        arrMapping(107) = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID"
        arrColumns(107) = "{ProjectJournal.EmployeeID}"

        arrMapping(108) = "Journal Type"
        arrColumns(108) = "{ProjectJournal.JType}"

        arrMapping(109) = Session("gs_Employee_CusLabels_0") & " Status"
        arrColumns(109) = "{Employee.Status}"


        arrMapping(110) = Session("VNDRCustonLabel") & " Records"
        arrColumns(110) = "{Employee.IsSub}"


        arrMapping(111) = Session("gs_Employee_CusLabels_0") & " Manager"
        arrColumns(111) = "{Employee.EmpManager}"

        arrMapping(112) = Session("gs_Project_CusLabels_0") & " Due Date"
        arrColumns(112) = "{Project.DueDate}"
        ' Any later date field must be flagged the same way, or it lands in the mapping lists
        ' instead of the date filter lists.
        arrDate(112) = True

        arrMapping(113) = "Account ID"
        arrColumns(113) = "{AccountList.AccountID}"

        arrMapping(114) = "Account Type"
        arrColumns(114) = "{AccountList.AccountTypeID}"

        arrMapping(115) = "Account Is Inactive"
        arrColumns(115) = "{AccountList.IsInActive}"

        arrMapping(116) = Session("PurchaseOrder_CustomLabel") & " Number"
        arrColumns(116) = "{PurchaseOrder.PONumber}"

        arrMapping(117) = Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID"
        arrColumns(117) = "{PurchaseOrder.VendorID}"

        arrMapping(118) = Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
        arrColumns(118) = "{PurchaseOrder.ProjectID}"


        arrMapping(119) = Session("VNDRCustonLabel") & " Bill Number"
        arrColumns(119) = "{VendorBill.BillNumber}"

        arrMapping(120) = Session("VNDRCustonLabel") & " ID"
        arrColumns(120) = "{VendorBill.VendorID}"

        arrMapping(121) = Session("VNDRCustonLabel") & " Bill Date"
        arrColumns(121) = "{VendorBill.BillDate}"
        arrDate(121) = True


        ' The invoice, Time Entry and Expense Log custom labels are not loaded in this method, so
        ' their text is whatever the session already holds.
        arrMapping(122) = "Invoice " & Session("gs_IR_CustLabel_1")
        arrColumns(122) = "{TransactionTable.Other1}"

        arrMapping(123) = "Invoice " & Session("gs_IR_CustLabel_2")
        arrColumns(123) = "{TransactionTable.Other2}"

        arrMapping(124) = "Invoice " & Session("gs_IR_CustLabel_3")
        arrColumns(124) = "{TransactionTable.Other3}"

        arrMapping(125) = "Invoice " & Session("gs_IR_CustLabel_4")
        arrColumns(125) = "{TransactionTable.Other4}"

        arrMapping(126) = "Invoice " & Session("gs_IR_CustLabel_5")
        arrColumns(126) = "{TransactionTable.Other5}"

        arrMapping(127) = Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_1")
        arrColumns(127) = "{TimeEntry.Other1}"
        arrMapping(128) = Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_2")
        arrColumns(128) = "{TimeEntry.Other2}"
        arrMapping(129) = Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_3")
        arrColumns(129) = "{TimeEntry.Other3}"
        arrMapping(130) = Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_4")
        arrColumns(130) = "{TimeEntry.Other4}"
        arrMapping(131) = Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_5")
        arrColumns(131) = "{TimeEntry.Other5}"
        arrMapping(132) = Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_6")
        arrColumns(132) = "{TimeEntry.Other6}"
        arrMapping(133) = Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_1")
        arrColumns(133) = "{ExpenseLog.Other1}"
        arrMapping(134) = Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_2")
        arrColumns(134) = "{ExpenseLog.Other2}"
        arrMapping(135) = Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_3")
        arrColumns(135) = "{ExpenseLog.Other3}"
        arrMapping(136) = Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_4")
        arrColumns(136) = "{ExpenseLog.Other4}"
        arrMapping(137) = Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_5")
        arrColumns(137) = "{ExpenseLog.Other5}"
        arrMapping(138) = Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_6")
        arrColumns(138) = "{ExpenseLog.Other6}"

        arrMapping(139) = Session("ELCustomLabel") & " Type"
        arrColumns(139) = "{ExpenseLog.ExpType}"
        arrMapping(140) = Session("EC_CustomLabel") & " Type"
        arrColumns(140) = "{Expense.ExpType}"

        Dim li_i As Short
        ' 504 marks "report not yet loaded"; it is reset to 0 right after Load, so the error
        ' handler can tell a failure in creating or loading the report from later failures.
        li_NumItems = 504

        ' From here any runtime error jumps to myErrorHandler, which also covers the explicit GoTo
        ' used when a report table is missing.
        On Error GoTo myErrorHandler

        '****************************************************************
        '  Open report under a report document to test if table exists
        '****************************************************************
        ar_RptReportDocument = New ReportDocument

        ' Throws if the file cannot be opened as a report; li_NumItems is still 504 then, so the
        ' alert says the file could not be located.
        ar_RptReportDocument.Load(ls_File_Name)

        li_NumItems = 0
        Dim ldt_TablesList As DataTable 'Added 11-21-2011
        ' GetSchema needs the session connection to be open; a failure here leaves li_NumItems at
        ' 0 and gives the generic incompatible-report alert.
        ldt_TablesList = CType(Session("cnGlobal"), OleDbConnection).GetSchema("Tables") 'Added 11-21-2011

        ' Every table referenced by the report must exist in the database schema, otherwise the
        ' whole file is rejected before any list is filled.
        For li_CounterA = 0 To ar_RptReportDocument.Database.Tables.Count - 1

            li_TableExists = 0
            For li_CounterB = 0 To ldt_TablesList.Rows.Count - 1 'Added 11-21-2011

                ' Item(2) is the TABLE_NAME column of the OLE DB Tables schema rows; the match is
                ' a plain string equality with the report's table name.
                If ar_RptReportDocument.Database.Tables(li_CounterA).Name = ldt_TablesList.Rows(li_CounterB).Item(2) Then
                    li_TableExists = 99
                    Exit For
                End If
            Next

            ' 99 is only a found marker; any other value means the inner loop ran out without a
            ' match.
            If li_TableExists <> 99 Then
                li_NumItems = 99
                ' li_NumItems = 99 makes the handler show "Error #:99" with the
                ' incompatible-report text; the lists stay empty because they were cleared at the
                ' start.
                GoTo myErrorHandler 'TABLE DOES NOT EXIST - LEAVE SUB (SKIP THIS FILE)
            End If

        Next


        ' Walks every mapping index 1 to 140 and keeps only fields whose table is part of the
        ' loaded report.
        For li_i = 1 To li_NumTables
            ' *** Resolve the mapping field to table and field to be mapped for Filter1 and 2 ***
            ls_StatusMessage = arrColumns(li_i)
            li_FlagC = 0
            li_FlagX = 0
            lb_TableMatch = False

            For li_CounterA = 0 To ar_RptReportDocument.Database.Tables.Count - 1
                ' The table name is the text between the opening brace and the first dot: for
                ' "{Client.ClientZip}", IndexOf(".") is 7 and Substring(1, 6) gives "Client".
                If ar_RptReportDocument.Database.Tables(li_CounterA).Name = ls_StatusMessage.Substring(1, ls_StatusMessage.IndexOf(".") - 1) Then
                    lb_TableMatch = True
                    Exit For
                End If
            Next li_CounterA

            ' Fields from tables the report does not use are skipped, so each report offers only
            ' its own fields.
            If lb_TableMatch = False Then

                Continue For

            End If

            '******************* Reign in mapping temperary bug  'NOTIFIER 3.0.5
            If ls_File_Choice = "Billing\Account Transaction.rpt" And (arrMapping(li_i) = "Payment Client ID" Or arrMapping(li_i) = "Payment Date") Then

            Else
                ' Reached unless the file is "Billing\Account Transaction.rpt" and the text is
                ' exactly "Payment Client ID" or "Payment Date"; the first only matches when the
                ' Client label is "Client". Date fields (indexes 54 to 61, or flagged in arrDate)
                ' go to the two filter lists, everything else to the four mapping lists.
                If (li_i > 53 And li_i < 62) OrElse arrDate(li_i) IsNot Nothing Then


                    ' *** Put Filter1 and 2 labels into ListItem MyListItem1 ***
                    MyListItem1 = New ListItem

                    ' Text is what the user sees; Value is the Crystal field reference the rest of
                    ' the page works with.
                    MyListItem1.Text = arrMapping(li_i)
                    MyListItem1.Value = arrColumns(li_i)

                    '0-18-2006 ======  INTERSECTION  +++++++++++++

                    '**** Add Filter ListItems to their respective ListBoxes ****
                    cmbField1.Items.Add(MyListItem1)
                    ' One ListItem object is placed in both lists, so its Selected flag is shared
                    ' between them.
                    cmbField2.Items.Add(MyListItem1)

                Else

                    ' *** Put Mapping1 and 2 labels into ListItem MyListItem2 ***
                    MyListItem2 = New ListItem

                    MyListItem2.Text = arrMapping(li_i)
                    MyListItem2.Value = arrColumns(li_i)

                    '**** Add Mapping1 and 2 ListItems to their respective Listboxes ****
                    cmbField3.Items.Add(MyListItem2)
                    ' The same ListItem object sits in all four mapping lists; cmbField3 is also
                    ' the list scanned later to build the grouping choices.
                    cmbField4.Items.Add(MyListItem2)
                    cmbField5.Items.Add(MyListItem2)
                    cmbField6.Items.Add(MyListItem2)

                End If
            End If

        Next li_i

        ' The blank "None" entry is appended last, so it sits at the bottom of each list; this
        ' same object is reused for cmbField7/8 below, so it must be created before the grouping
        ' block.
        MyListItem1 = New ListItem
        MyListItem1.Text = " "
        MyListItem1.Value = "None"

        '**** Add Filter/Mapping ListItems to their respective ListBoxes ****
        cmbField1.Items.Add(MyListItem1)
        ' Every list holds the same "None" object, so its selection state is shared, which is
        ' harmless here because every list selects it.
        cmbField2.Items.Add(MyListItem1)
        cmbField3.Items.Add(MyListItem1)
        cmbField4.Items.Add(MyListItem1)
        cmbField5.Items.Add(MyListItem1)
        cmbField6.Items.Add(MyListItem1)


        '*****************************************************
        cmbField1.SelectedValue = "None"
        ' Selecting by value "None" picks the blank entry, so no filter, mapping or group is
        ' chosen until the user changes one.
        cmbField2.SelectedValue = "None"
        cmbField3.SelectedValue = "None"
        cmbField4.SelectedValue = "None"
        cmbField5.SelectedValue = "None"
        cmbField6.SelectedValue = "None"
        '*****************************************************

        ar_RptReportDocument.Close()
        ' The report is released as soon as the lists are built; setting it to Nothing keeps the
        ' error handler from closing it a second time if the grouping step fails.
        ar_RptReportDocument.Dispose()
        ar_RptReportDocument = Nothing

        ' ===== GROUPING MENU SELECTIONS (not 'None' entries) ------------

        If cmbField3.Items IsNot Nothing Then

            ' The scan follows the mapping list order, which is array index order, and the "None"
            ' entry is included; for each kind, the first item whose text contains "<label> ID"
            ' creates that group's entry.
            For li_CounterA = 0 To cmbField3.Items.Count - 1

                ' Contains is a loose match: "Time Expense <Project label> ID" also qualifies, so
                ' when the report lacks the Project table the group can attach to such an item; an
                ' empty label reduces the search to " ID" and matches any ID field.
                If cmbField3.Items(li_CounterA).ToString.Contains(Session("gs_Project_CusLabels_0") & " ID") Then


                    If ab_is_FS_XP_Group = False Then

                        MyListItem2 = New ListItem
                        MyListItem2.Text = Session("gs_Project_CusLabels_0") & " Group"
                        ' The value joins the group field and the matched mapping item's display
                        ' text with "^", e.g. "{ProjectGroup.PGID}^Project ID" when the Project
                        ' label is "Project"; the text, not the field reference, follows the
                        ' caret.
                        MyListItem2.Value = "{ProjectGroup.PGID}" & "^" & cmbField3.Items(li_CounterA).ToString
                        cmbField7.Items.Add(MyListItem2)
                        cmbField8.Items.Add(MyListItem2)
                        ab_is_FS_XP_Group = True

                    End If
                End If

                If cmbField3.Items(li_CounterA).ToString.Contains(Session("Client_CustomLabel") & " ID") Then

                    If ab_is_Client_Group = False Then

                        MyListItem2 = New ListItem
                        MyListItem2.Text = Session("Client_CustomLabel") & " Group"
                        MyListItem2.Value = "{ClientGroup.CGID}" & "^" & cmbField3.Items(li_CounterA).ToString
                        cmbField7.Items.Add(MyListItem2)
                        cmbField8.Items.Add(MyListItem2)
                        ab_is_Client_Group = True

                    End If
                End If

                If cmbField3.Items(li_CounterA).ToString.Contains(Session("Activity_CustomLabel") & " ID") Then


                    If ab_is_Activity_Group = False Then

                        'Add Activty Name/ID Item to the Selection box
                        MyListItem2 = New ListItem
                        MyListItem2.Text = Session("Activity_CustomLabel") & " Group"
                        MyListItem2.Value = "{ActivityGroup.AGID}" & "^" & cmbField3.Items(li_CounterA).ToString
                        cmbField7.Items.Add(MyListItem2)
                        cmbField8.Items.Add(MyListItem2)
                        ab_is_Activity_Group = True

                    End If

                End If

                ' Expense groups use ab_is_FS_XP_Group_00 as their once-only flag, separate from
                ' the flag used for Project groups.
                If cmbField3.Items(li_CounterA).ToString.Contains(Session("EC_CustomLabel") & " ID") Then


                    If ab_is_FS_XP_Group_00 = False Then

                        MyListItem2 = New ListItem
                        MyListItem2.Text = Session("EC_CustomLabel") & " Group"
                        MyListItem2.Value = "{ExpenseGroup.XGID}" & "^" & cmbField3.Items(li_CounterA).ToString
                        cmbField7.Items.Add(MyListItem2)
                        cmbField8.Items.Add(MyListItem2)
                        ab_is_FS_XP_Group_00 = True

                    End If
                End If

                If cmbField3.Items(li_CounterA).ToString.Contains(Session("gs_Employee_CusLabels_0") & " ID") Then

                    If ab_is_Employee_Group = False Then

                        MyListItem2 = New ListItem
                        MyListItem2.Text = Session("gs_Employee_CusLabels_0") & " Group"
                        MyListItem2.Value = "{EmployeeGroup.EGID}" & "^" & cmbField3.Items(li_CounterA).ToString
                        cmbField7.Items.Add(MyListItem2)
                        cmbField8.Items.Add(MyListItem2)
                        ab_is_Employee_Group = True

                    End If

                End If

                If cmbField3.Items(li_CounterA).ToString.Contains(Session("VNDRCustonLabel") & " ID") Then

                    If ab_is_Vendor_Group = False Then

                        MyListItem2 = New ListItem
                        MyListItem2.Text = Session("VNDRCustonLabel") & " Group"
                        ' The Vendor group entry uses the same "field^item text" value format as
                        ' the other groups.
                        MyListItem2.Value = "{VendorGroup.XGID}" & "^" & cmbField3.Items(li_CounterA).ToString
                        cmbField7.Items.Add(MyListItem2)
                        cmbField8.Items.Add(MyListItem2)
                        ab_is_Vendor_Group = True

                    End If
                End If
            Next li_CounterA

            ' MyListItem1 is still the blank "None" item created after the mapping loop, so both
            ' group lists end with it, like the other six lists.
            cmbField7.Items.Add(MyListItem1)
            cmbField8.Items.Add(MyListItem1)

            cmbField7.SelectedValue = "None"
            cmbField8.SelectedValue = "None"

            ' Normal completion leaves here, skipping the error handler that follows.
            Exit Sub
        End If

        cmbField7.DataSource = Nothing      '** Clear the Group1 ListBox **
        cmbField8.DataSource = Nothing      '** Clear the Group2 ListBox **

        Exit Sub


' Entered on any runtime error after On Error was set, or by the explicit jump when a report table
' is missing from the database.
myErrorHandler:

        ' The report is non-Nothing only if the failure happened before it was released after list
        ' building, so a document that is already closed is not closed again.
        If ar_RptReportDocument IsNot Nothing Then
            ar_RptReportDocument.Close()
            ar_RptReportDocument.Dispose()
            ar_RptReportDocument = Nothing
        End If

        ' Still 504 means the failure came from creating or loading the report, so any such
        ' failure, not only a missing file, is reported with this file-not-found wording and the
        ' full path.
        If li_NumItems = 504 Then
            ls_StatusMessage = "Application could not locate the following file" & vbLf & vbLf
            ls_StatusMessage = ls_StatusMessage & ls_File_Name & vbLf & vbLf
            ls_StatusMessage = ls_StatusMessage + " Please make sure the Project or Global settings are pointing" & vbLf
            ls_StatusMessage = ls_StatusMessage & " to the correct file." & vbLf & vbLf
            Alert.Show(ls_StatusMessage, "alert", False, "MID", "Alert Panel")
            Exit Sub
        End If

        ' Here li_NumItems is 99 for a missing table or 0 for any other failure after loading;
        ' with 0 the lists may be partly filled when the alert appears.
        ls_StatusMessage = "Error #:" & CStr(li_NumItems) & " - "
        ' Building a new String from the literal's characters yields the same text as the literal
        ' itself.
        ls_Message_01 = New [String]("Not a system compatible Report file".ToCharArray())
        ls_StatusMessage = ls_StatusMessage & ls_Message_01 & ".Please ask your system administrator to contact technical support immediately."
        Alert.Show(ls_StatusMessage, "alert", False, "MID", "Alert Panel")

    End Sub

End Class
