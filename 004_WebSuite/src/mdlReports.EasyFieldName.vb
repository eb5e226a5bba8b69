' Turns a report filter or field key, together with the table it belongs to, into a readable
' caption for report screens. The single function trims and upper-cases the key and sends it
' through one Select Case. Many arms return fixed text. Others build the caption from custom
' labels held in the ASP.NET session, so the result depends on labels stored there earlier in the
' user's session. Some keys resolve differently by table name, and unlisted keys or any exception
' fall back to returning the key itself.
Imports System.Web

Partial Public Module mdlReports

    ''' <summary>
    ''' Both parameters are ByRef but neither is assigned, so the caller's variables come back
    ''' unchanged. The session-based arms need a current HttpContext; without one, reading Session
    ''' throws and the Catch hands back FilterName instead of a caption.
    ''' </summary>
    Public Function gp_MakeEasyFieldName(ByRef FilterName As String, ByRef TableName As String) As String
        ' Every arm below assigns this, and the nested Selects cover each key their outer Case
        ' lists, so the empty default is not returned for a matched key.
        Dim strFNRetValue As String = ""

        Try
            ' Both sides of each comparison are upper-cased and the key is trimmed, so matching
            ' ignores case and outer spaces: " clientSince " matches "CLIENTSINCE". Inner spaces
            ' are left as they are. VB runs only the first Case that matches, so the order of the
            ' arms decides which arm answers a key.
            Select Case FilterName.Trim.ToUpper
                Case "ClientSince".ToUpper
                    ' Session returns Object and the & operator turns it into text; a missing
                    ' session entry (Nothing) joins as an empty string, giving " Since" rather
                    ' than an error.
                    strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " Since"
                Case "EmpDateHired".ToUpper
                    strFNRetValue = "Date Hired"
                Case "Status".ToUpper
                    ' TableName is upper-cased but not trimmed, so "Client " with a trailing space
                    ' misses this test and falls through to plain "Status". Example: TableName
                    ' "client" with Client_CustomLabel "Customer" gives "Customer Status". A
                    ' Nothing TableName throws here, and the Catch returns FilterName.
                    If TableName.ToUpper = "CLIENT" Then
                        strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " Status"
                    ElseIf TableName.ToUpper = "FEESCHEDULE" Then
                        strFNRetValue = "Fee Schedule  Status"
                    ElseIf TableName.ToUpper = "EMPLOYEE" Then
                        strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Status"
                    Else
                        strFNRetValue = "Status"
                    End If
                Case "EmpManager".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Manager"
                Case "ELDate".ToUpper
                    strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " Date"
                Case "PayDate".ToUpper
                    strFNRetValue = "Payment Date"
                Case "ProjectStartDate".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " Start Date"
                Case "TEDate".ToUpper
                    ' TEDate has three readings. TIMEEXPENSE gets fixed wording, PROFITANDLOSSCASH
                    ' gets "Payment Date" (the same caption PayDate gets), and any other table
                    ' gets the session TECustomLabel plus " Date".
                    If TableName.ToUpper = "TIMEEXPENSE" Then
                        strFNRetValue = "Time & ExpenseLog Date"
                    ElseIf TableName.ToUpper = "PROFITANDLOSSCASH" Then
                        strFNRetValue = "Payment Date"
                    Else
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Date"
                    End If
                Case "TransactionDate".ToUpper
                    strFNRetValue = "Transaction Date"
                Case "InvoiceDate".ToUpper
                    strFNRetValue = "Invoice Date"
                Case "ActivityID".ToUpper
                    ' Only the TIMEEXPENSE table gets the fixed "Time/Expense Item"; every other
                    ' table gets the activity label followed by " ID".
                    If TableName.ToUpper = "TIMEEXPENSE" Then
                        strFNRetValue = "Time/Expense Item"
                    Else
                        strFNRetValue = HttpContext.Current.Session("Activity_CustomLabel") & " ID"
                    End If
                Case "ActivityBillable".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Activity_CustomLabel") & " Billable"
                Case "AGID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Activity_CustomLabel") & " Group"
                Case "BudgetID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Budget_CustomLabel") & " ID"
                Case "ClientID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " ID"
                Case "ClientZip".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " Code"
                Case "CGID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & "  Group"
                Case "EmpDepartment".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Department"
                Case "EmpTitle".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Title"
                Case "EGID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Group"
                Case "ExpID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " ID"
                Case "XGID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " Group"
                Case "ELBillable".ToUpper
                    strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " Billable"
                Case "ELBilled".ToUpper
                    strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " Billed Status"
                Case "ExpID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " ID"
                Case "ELFlag1".ToUpper
                    strFNRetValue = HttpContext.Current.Session("ELCustomLabel") & " Flag 1"
                Case "ELFlag2".ToUpper
                    strFNRetValue = HttpContext.Current.Session("ELCustomLabel") & " Flag 2"
                Case "ELFlag3".ToUpper
                    strFNRetValue = HttpContext.Current.Session("ELCustomLabel") & " Flag 3"
                Case "ELPosted".ToUpper
                    strFNRetValue = "Expense Approved"
                    strFNRetValue = HttpContext.Current.Session("ELCustomLabel") & " Approved"
                Case "ProjectID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                Case "FSID".ToUpper
                    strFNRetValue = "Fee Schedule ID"
                Case "PayID".ToUpper
                    strFNRetValue = "Payment ID"
                Case "PayRetainer".ToUpper
                    strFNRetValue = "Payment Retainer"
                Case "BudgetID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Budget_CustomLabel") & " ID"
                Case "ProjectConType".ToUpper
                    strFNRetValue = "Contract Type"
                Case "ProjectStatus".ToUpper
                    strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " Status"
                Case "PGID".ToUpper
                    strFNRetValue = "Project Group"
                Case "ActivityID".ToUpper
                    strFNRetValue = HttpContext.Current.Session("Activity_CustomLabel") & " ID"
                ' TEBill, TEBillStatus, TEPosted and the TEFlag arms share one rule: only the
                ' TIMEENTRY table gets the session TECustomLabel prefix, and any other table,
                ' TIMEEXPENSE included, gets fixed "Time/Expense" wording.
                Case "TEBill".ToUpper
                    If TableName.ToUpper = "TIMEENTRY" Then
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Billable"
                    Else
                        strFNRetValue = "Time/Expense Billable"
                    End If
                Case "TEBillStatus".ToUpper
                    If TableName.ToUpper = "TIMEENTRY" Then
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Bill Status"
                    Else
                        strFNRetValue = "Time/Expense Bill Status"
                    End If
                ' On project and client tables this key is captioned as that record's manager;
                ' elsewhere it is the employee's ID. Example: TableName "Project" with
                ' gs_Project_CusLabels_0 "Job" gives "Job Manager".
                Case "EmployeeID".ToUpper
                    If TableName.ToUpper = "PROJECT" Then
                        strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " Manager"
                    ElseIf TableName.ToUpper = "CLIENT" Then
                        strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " Manager"
                    Else
                        strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                    End If
                Case "TEXtraWork".ToUpper
                    strFNRetValue = "Extra Work"
                Case "TEPosted".ToUpper
                    If TableName.ToUpper = "TIMEENTRY" Then
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Approved"
                    Else
                        strFNRetValue = "Time/Expense Approved"
                    End If
                Case "TEFlag1".ToUpper
                    If TableName.ToUpper = "TIMEENTRY" Then
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Flag 1"
                    Else
                        strFNRetValue = "Time/Expense Flag 1"
                    End If
                Case "TEFlag2".ToUpper
                    If TableName.ToUpper = "TIMEENTRY" Then
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Flag 2"
                    Else
                        strFNRetValue = "Time/Expense Flag 2"
                    End If
                Case "TEFlag3".ToUpper
                    If TableName.ToUpper = "TIMEENTRY" Then
                        strFNRetValue = HttpContext.Current.Session("TECustomLabel") & " Flag 3"
                    Else
                        strFNRetValue = "Time/Expense Flag 3"
                    End If
                Case "TEOT".ToUpper
                    strFNRetValue = "Overtime"
                Case "TransactionInvNum".ToUpper
                    strFNRetValue = "Invoice Number"
                Case "PayID".ToUpper
                    strFNRetValue = "Transaction Pay ID"
                Case "ParentProjectID".ToUpper
                    ' The fixed word goes before the session label here, unlike the other arms,
                    ' where the label comes first.
                    strFNRetValue = "Parent " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"

                ' The outer Case collects the five keys and the inner Select tests the same key
                ' again to choose the matching numbered label. Since the inner arms mirror the
                ' outer list exactly, a new key must be added to both lists, or strFNRetValue
                ' stays "". Example: EmpOther3 with labels_0 "Staff" and labels_3 "Badge" gives
                ' "Staff Badge".
                Case "EmpOther1".ToUpper, "EmpOther2".ToUpper, "EmpOther3".ToUpper, "EmpOther4".ToUpper, "EmpOther5".ToUpper
                    Select Case FilterName.Trim.ToUpper
                        Case "EmpOther1".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_1")
                        Case "EmpOther2".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_2")
                        Case "EmpOther3".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_3")
                        Case "EmpOther4".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_4")
                        Case "EmpOther5".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_5")
                    End Select

                ' Same two-level pattern for clients: the digit in the key picks session key
                ' Client_CustomLabel_1 to _5, after the base Client_CustomLabel.
                Case "ClientOther1".ToUpper, "ClientOther2".ToUpper, "ClientOther3".ToUpper, "ClientOther4".ToUpper, "ClientOther5".ToUpper
                    Select Case FilterName.Trim.ToUpper
                        Case "ClientOther1".ToUpper
                            strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_1")
                        Case "ClientOther2".ToUpper
                            strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_2")
                        Case "ClientOther3".ToUpper
                            strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_3")
                        Case "ClientOther4".ToUpper
                            strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_4")
                        Case "ClientOther5".ToUpper
                            strFNRetValue = HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_5")
                    End Select

                ' Project keys run from 1 to 7 rather than 1 to 5; each digit picks
                ' gs_Project_CusLabels_n, after the base label gs_Project_CusLabels_0.
                Case "ProjectOther1".ToUpper, "ProjectOther2".ToUpper, "ProjectOther3".ToUpper, "ProjectOther4".ToUpper, "ProjectOther5".ToUpper, "ProjectOther6".ToUpper, "ProjectOther7".ToUpper
                    Select Case FilterName.Trim.ToUpper
                        Case "ProjectOther1".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_1")
                        Case "ProjectOther2".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_2")
                        Case "ProjectOther3".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_3")
                        Case "ProjectOther4".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_4")
                        Case "ProjectOther5".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_5")
                        Case "ProjectOther6".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_6")
                        Case "ProjectOther7".ToUpper
                            strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_7")
                    End Select

                Case "PayMethod".ToUpper
                    strFNRetValue = "Payment Method"

                Case "IsInActive".ToUpper
                    ' Only ACTIVITY and EXPENSE use session labels; ACCOUNTLIST gets fixed wording
                    ' and any other table gets plain "Is Inactive".
                    If TableName.ToUpper = "ACTIVITY" Then
                        strFNRetValue = HttpContext.Current.Session("Activity_CustomLabel") & " Is Inactive"
                    ElseIf TableName.ToUpper = "ACCOUNTLIST" Then
                        strFNRetValue = "Account Is Inactive"
                    ElseIf TableName.ToUpper = "EXPENSE" Then
                        strFNRetValue = HttpContext.Current.Session("EC_CustomLabel") & " Is Inactive"
                    Else
                        strFNRetValue = "Is Inactive"
                    End If

                ' These keys are whole summary-formula expressions matched as text after
                ' upper-casing. Their inner spaces, braces and commas must match exactly, because
                ' Trim only strips the ends. Either the client or the project grouping gives
                ' "Amount Billed".
                Case "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ClientID})".ToUpper, "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ProjectID})".ToUpper
                    strFNRetValue = "Amount Billed"

                Case "Sum ({@Amount}, {TimeEntry.EmployeeID})".ToUpper
                    strFNRetValue = "Billable Amount"

                Case "DataTbl".ToUpper
                    strFNRetValue = "Entry Type"
                Case "LineNumber".ToUpper
                    strFNRetValue = "Entry Line Number"
                Case "Maximum ({VendorBill.BillNumber}, {TimeExpense.VendorBillID})".ToUpper
                    strFNRetValue = "Vendor Bill Number"
                ' The doubled quotes in the VB literal stand for single quote characters, so the
                ' key must carry quotes around MONTHLY to match; the literal is already upper
                ' case, so ToUpper leaves it unchanged.
                Case "MAXIMUM ({TRANSACTIONTABLE.INVOICEDATE}, {TRANSACTIONTABLE.INVOICEDATE}, ""MONTHLY"")".ToUpper
                    strFNRetValue = "Invoice Date Month"
                Case "Maximum ({TransactionTable.ProjectID}, {TransactionTable.TransactionInvNum})".ToUpper
                    ' Builds the caption from the project label, so "Job" gives "Job ID On
                    ' Invoice".
                    strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID On Invoice"
                Case "Maximum ({@Emp_Name}, {@Emp_Name})".ToUpper
                    ' The employee label supplies the noun, so "Staff" gives "Staff Name".
                    strFNRetValue = HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Name"
                Case "TEMemoExists".ToUpper
                    strFNRetValue = "Time/Expense Memo Exists"
                Case "JDate".ToUpper
                    strFNRetValue = "Journal Entry Date"
                Case "JType".ToUpper
                    strFNRetValue = "Journal Type"
                Case "IsSub".ToUpper
                    ' Reads the session key spelled VNDRCustonLabel. If the code that fills the
                    ' session stores the label under any other spelling, this lookup yields
                    ' Nothing and the caption becomes " Records".
                    strFNRetValue = HttpContext.Current.Session("VNDRCustonLabel") & " Records"
                Case "AccountTypeID".ToUpper
                    strFNRetValue = "Account Type"
                Case "StartDate".ToUpper
                    ' Both sides are upper-cased, so the mixed-case literals compare as
                    ' EMPLOYEEPROJECTDATA and PROJECT. Any other table gets plain "Start Date".
                    If TableName.ToUpper = "EmployeeProjectData".ToUpper Then
                        strFNRetValue = "Allocation Start Date"
                    ElseIf TableName.ToUpper = "Project".ToUpper Then
                        strFNRetValue = HttpContext.Current.Session("gs_Project_CusLabels_0") & " Start Date"
                    Else
                        strFNRetValue = "Start Date"
                    End If
                Case "EndDate".ToUpper
                    ' Only EmployeeProjectData gets special wording; every other table, Project
                    ' included, gets "End Date".
                    If TableName.ToUpper = "EmployeeProjectData".ToUpper Then
                        strFNRetValue = "Allocation End Date"
                    Else
                        strFNRetValue = "End Date"
                    End If
                Case "isLateFeeInvoice".ToUpper
                    strFNRetValue = "Late Fee Invoices"
                Case Else
                    ' An unknown key comes back exactly as passed, not trimmed or upper-cased, so
                    ' " Foo " returns with its spaces and callers can show raw field names without
                    ' a separate check.
                    strFNRetValue = FilterName
            End Select
            ' Returned from inside the Try, so only failures in the lookup above reach the Catch.
            Return strFNRetValue
        Catch ex As Exception
            ' Covers a Nothing FilterName (Trim fails), a Nothing TableName in a table-dependent
            ' arm, and no current HttpContext in a session arm. Each returns FilterName unchanged,
            ' which is Nothing in the first case, and the exception is neither logged nor
            ' rethrown.
            Return FilterName
        End Try
    End Function

End Module
