Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.Web
Imports System.Web.UI
Imports Jayrock.Json.Conversion
Imports Jayrock.Json


Partial Public Module mdlReports

    ''' <summary>
    ''' Maps a filter label chosen in the report UI to a Crystal Reports field reference in
    ''' {Table.Field} form. Most labels are built on each call from per-company names held in
    ''' session, so the same pName can map to different fields for different companies. pFieldType
    ''' is written only by cases that need a type. Otherwise it keeps whatever the caller passed in,
    ''' so callers should reset it before each call.
    ''' </summary>
    Public Function gf_GetReportFieldName(ByVal pName As String, ByRef pFieldType As String) As String
        ' Returned as is when no case matches, so an empty result means the label is not known
        ' here, and pFieldType is then left untouched.
        Dim tStrReportField As String = ""
        ' Cases are tried top to bottom and the first match wins. If two custom names produce the
        ' same text, the earlier case decides both the field and the type. For example, an expense
        ' flag named "Billable" yields the same label as the Billable case further up, so that
        ' earlier case is taken. Every Session read needs HttpContext.Current with session state;
        ' outside a request HttpContext.Current is Nothing and the first Case throws. A missing
        ' session key adds nothing to the concatenated text, so a label such as " Date Hired" with
        ' a leading space would then match.
        Select Case pName
            ' With Session("gs_Employee_CusLabels_0") = "Staff", the label "Staff Date Hired" maps
            ' to {Employee.EmpDateHired}.
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Date Hired"
                ' The result keeps the braces because Crystal Reports selection formulas refer to
                ' database fields in {Table.Field} form, so the text can be placed into a formula
                ' as it stands.
                tStrReportField = "{Employee.EmpDateHired}"
            ' Time entry and expense log date labels share the " Date" suffix, so only their
            ' session prefixes keep them apart. If ELCustomLabel and TECustomLabel hold the same
            ' text, "<label> Date" stops here and gives {ExpenseLog.ELDate}, because this case
            ' comes before the TimeEntry one.
            Case HttpContext.Current.Session("ELCustomLabel") & " Date"
                tStrReportField = "{ExpenseLog.ELDate}"
            ' Literal labels such as this one read no session key, so they map the same way for
            ' every company. Only labels built from session values can shift with a company's
            ' naming.
            Case "Payment Date"
                tStrReportField = "{Payment.PayDate}"
            ' With gs_Project_CusLabels_0 = "Job", the label "Job Start Date" is built here and
            ' maps to the project start date column.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Start Date"
                tStrReportField = "{Project.ProjectStartDate}"
            Case HttpContext.Current.Session("TECustomLabel") & " Date"
                tStrReportField = "{TimeEntry.TEDate}"
            ' "Transaction Date" and "Invoice Date" both filter TransactionTable, but on two
            ' different date columns.
            Case "Transaction Date"
                tStrReportField = "{TransactionTable.TransactionDate}"
            Case "Invoice Date"
                tStrReportField = "{TransactionTable.InvoiceDate}"
            ' Labels that begin with the literal "Time Expense" address the TimeExpense table,
            ' which is separate from the TimeEntry table reached through TECustomLabel. "Time
            ' Expense Date" and "<TECustomLabel> Date" therefore filter different sources.
            Case "Time Expense Date"
                tStrReportField = "{TimeExpense.TEDate}"

            ' Case expressions are evaluated in order until one matches, so every Session read
            ' above the matching case runs on each call. A label near the end, such as the client
            ' "Since" label, makes every earlier expression run first.
            Case HttpContext.Current.Session("Activity_CustomLabel") & " ID"
                tStrReportField = "{Activity.ActivityID}"
            ' Billable sets pFieldType, while the ID and Group cases around it leave the type as
            ' the caller passed it.
            Case HttpContext.Current.Session("Activity_CustomLabel") & " Billable"
                pFieldType = "Boolean"
                tStrReportField = "{Activity.ActivityBillable}"
            ' The Group label maps to the key of ActivityGroup, a different table from Activity,
            ' so a group filter references the group table's AGID column.
            Case HttpContext.Current.Session("Activity_CustomLabel") & " Group"
                tStrReportField = "{ActivityGroup.AGID}"

            ' With Budget_CustomLabel = "Budget", the label "Budget ID" lands here and maps to the
            ' Budget table's key.
            Case HttpContext.Current.Session("Budget_CustomLabel") & " ID"
                tStrReportField = "{Budget.BudgetID}"
            ' ID, Zip Code and Group share the client session prefix. Only the fixed suffix
            ' chooses between Client.ClientID, Client.ClientZip and ClientGroup.CGID.
            Case HttpContext.Current.Session("Client_CustomLabel") & " ID"
                tStrReportField = "{Client.ClientID}"
            Case HttpContext.Current.Session("Client_CustomLabel") & " Zip Code"
                tStrReportField = "{Client.ClientZip}"
            Case HttpContext.Current.Session("Client_CustomLabel") & " Group"
                tStrReportField = "{ClientGroup.CGID}"

            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{Employee.EmployeeID}"
            ' Department and Title are columns on Employee, while the Group label below reads
            ' EmployeeGroup.EGID from a separate group table.
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Department"
                tStrReportField = "{Employee.EmpDepartment}"
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Title"
                tStrReportField = "{Employee.EmpTitle}"
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Group"
                tStrReportField = "{EmployeeGroup.EGID}"

            ' EC_CustomLabel and ELCustomLabel are separate session keys. Labels built on
            ' EC_CustomLabel here reach the Expense table, while those built on ELCustomLabel
            ' reach ExpenseLog.
            Case HttpContext.Current.Session("EC_CustomLabel") & " ID"
                tStrReportField = "{Expense.ExpID}"
            Case HttpContext.Current.Session("EC_CustomLabel") & " Group"
                tStrReportField = "{ExpenseGroup.XGID}"


            Case HttpContext.Current.Session("ELCustomLabel") & " Billable"
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ELBillable}"
            ' Billed shares the ELCustomLabel prefix with Billable but sets no type, so pFieldType
            ' keeps whatever the caller supplied.
            Case HttpContext.Current.Session("ELCustomLabel") & " Billed"
                tStrReportField = "{ExpenseLog.ELBilled}"

            ' Compound label built from two session names. With ELCustomLabel = "Expense" and
            ' employee label "Staff", "Expense Staff ID" picks the employee column of ExpenseLog,
            ' while "Staff ID" alone picks Employee.EmployeeID.
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{ExpenseLog.EmployeeID}"
            ' With ELCustomLabel = "Expense" and EC_CustomLabel = "Item", "Expense Item ID" reads
            ' {ExpenseLog.ExpID}. The shorter "Item ID" is taken earlier and reads
            ' {Expense.ExpID}.
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("EC_CustomLabel") & " ID"
                tStrReportField = "{ExpenseLog.ExpID}"
            ' The whole suffix of the three flag labels comes from session. If a flag name is
            ' unset, its label collapses to the expense label plus a trailing space. If all three
            ' are unset they are identical, and Flag1 is always chosen.
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("ELCustomLabelFlag1")
                ' With ELCustomLabel = "Expense" and ELCustomLabelFlag1 = "Taxable", the label
                ' "Expense Taxable" maps to the first flag column.
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ELFlag1}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("ELCustomLabelFlag2")
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ELFlag2}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("ELCustomLabelFlag3")
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ELFlag3}"
            ' The Approved label reads the ELPosted column, so the label text and the column name
            ' differ.
            Case HttpContext.Current.Session("ELCustomLabel") & " Approved"
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ELPosted}"
            ' Compound expense labels place the project name between the expense label and " ID".
            ' With project label "Job", the label is "Expense Job ID".
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{ExpenseLog.ProjectID}"

            ' Fee schedule labels are fixed text with no session prefix.
            Case "Fee Schedule ID"
                tStrReportField = "{FeeSchedule.FSID}"
            Case "Payment ID"
                ' "Integer" is set only here and for "Transaction Pay ID"; every other typed field
                ' in this function gets "Boolean".
                pFieldType = "Integer"
                tStrReportField = "{Payment.PayID}"
            ' The client label sits inside fixed text here. With Client_CustomLabel = "Customer",
            ' "Payment Customer ID" maps to the ClientID column of Payment.
            Case "Payment " & HttpContext.Current.Session("Client_CustomLabel") & " ID"
                tStrReportField = "{Payment.ClientID}"
            Case "Payment Retainer"
                pFieldType = "Boolean"
                tStrReportField = "{Payment.PayRetainer}"
            ' With project label "Job", "Job ID" lands here. If the Activity, Budget, Client,
            ' employee or EC label also held "Job", its earlier ID case would take "Job ID" first.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{Project.ProjectID}"
            ' With project label "Job" and Budget_CustomLabel = "Budget", "Job Budget ID" picks
            ' the budget key stored on the project row.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("Budget_CustomLabel") & " ID"
                tStrReportField = "{Project.BudgetID}"
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("Client_CustomLabel") & " ID"
                tStrReportField = "{Project.ClientID}"
            ' Contract Type, Fee Schedule and Status are fixed suffixes, and none of them sets
            ' pFieldType.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Contract Type"
                tStrReportField = "{Project.ProjectConType}"
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Fee Schedule"
                tStrReportField = "{Project.FSID}"
            ' The Manager label maps to Project.EmployeeID, so a project manager filter compares
            ' against employee IDs.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Manager"
                tStrReportField = "{Project.EmployeeID}"
            ' This case comes before the client and employee " Status" cases further down. Equal
            ' labels therefore send "<label> Status" to Project.ProjectStatus.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Status"
                tStrReportField = "{Project.ProjectStatus}"
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Group"
                tStrReportField = "{ProjectGroup.PGID}"
            ' With TECustomLabel = "Time" and activity label "Task", "Time Task ID" picks the
            ' activity column on TimeEntry.
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("Activity_CustomLabel") & " ID"
                tStrReportField = "{TimeEntry.ActivityID}"
            ' Matching is on the whole text, so "<label> Bill" and "<label> Bill Status" are
            ' separate cases, and only the first one sets a type.
            Case HttpContext.Current.Session("TECustomLabel") & " Bill"
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEBill}"
            Case HttpContext.Current.Session("TECustomLabel") & " Bill Status"
                tStrReportField = "{TimeEntry.TEBillStatus}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{TimeEntry.EmployeeID}"
            ' Extra Work, and the Approved and OT suffixes below, are fixed texts typed "Boolean".
            Case HttpContext.Current.Session("TECustomLabel") & " Extra Work"
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEXtraWork}"
            Case HttpContext.Current.Session("TECustomLabel") & " Approved"
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEPosted}"
            ' TimeEntry flags behave like the ExpenseLog flags. An unset flag name collapses the
            ' label to TECustomLabel plus a trailing space, and when labels coincide the lowest
            ' flag number wins.
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("TECustomLabelFlag1")
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEFlag1}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("TECustomLabelFlag2")
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEFlag2}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("TECustomLabelFlag3")
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEFlag3}"
            Case HttpContext.Current.Session("TECustomLabel") & " OT"
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.TEOT}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{TimeEntry.ProjectID}"
            Case HttpContext.Current.Session("TECustomLabel") & " Approved"
                tStrReportField = "{TimeEntry.TEPosted}"
            Case "Invoice Number"
                tStrReportField = "{TransactionTable.TransactionInvNum}"
            ' The transaction's payment link gets the same "Integer" tag as Payment.PayID, so both
            ' payment ID filters carry the same type.
            Case "Transaction Pay ID"
                pFieldType = "Integer"
                tStrReportField = "{TransactionTable.PayID}"
            ' "Transaction " and "Parent " are literal prefixes before the project label. With
            ' "Job", "Transaction Job ID" reads TransactionTable.ProjectID and "Parent Job ID"
            ' reads Project.ParentProjectID.
            Case "Transaction " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{TransactionTable.ProjectID}"
            Case "Parent " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{Project.ParentProjectID}"
            ' "Time Expense <project> ID" and "Time Expense <employee> ID" both reach TimeExpense.
            ' If the project and employee labels are equal, the label resolves to the project
            ' column because that case comes first.
            Case "Time Expense " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{TimeExpense.ProjectID}"
            Case "Time Expense " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{TimeExpense.EmployeeID}"

            ' The outer case accepts any of the five employee custom-field labels, and the inner
            ' Select picks the Other column. Both lists must be kept in step. A label added only
            ' to the outer list would match here but leave the result empty.
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_1"), _
                HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_2"), _
                HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_3"), _
                HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_4"), _
                HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_5")
                ' Re-tests pName against the same expressions. If two custom names are equal, the
                ' lower-numbered column is chosen.
                Select Case pName
                    ' With employee label "Staff" and gs_Employee_CusLabels_3 = "Badge", the outer
                    ' case accepts "Staff Badge", and this inner Select passes slots 1 and 2 to
                    ' return {Employee.EmpOther3}. A custom name such as "Title" or "Department"
                    ' is resolved by the earlier fixed case with that suffix instead.
                    Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_1")
                        tStrReportField = "{Employee.EmpOther1}"
                    Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_2")
                        tStrReportField = "{Employee.EmpOther2}"
                    Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_3")
                        tStrReportField = "{Employee.EmpOther3}"
                    Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_4")
                        tStrReportField = "{Employee.EmpOther4}"
                    Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " " & HttpContext.Current.Session("gs_Employee_CusLabels_5")
                        tStrReportField = "{Employee.EmpOther5}"
                End Select


            ' Same two-step pattern for the five client custom fields, mapping slots 1 to 5 onto
            ' ClientOther1 to ClientOther5.
            Case HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_1"), HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_2"), HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_3"), _
                HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_4"), HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_5")
                Select Case pName
                    ' With Client_CustomLabel = "Customer" and Client_CustomLabel_1 = "Region",
                    ' "Customer Region" yields {Client.ClientOther1}. The base name comes from
                    ' Client_CustomLabel itself, not from a numbered slot 0 key as for employees
                    ' and projects.
                    Case HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_1")
                        tStrReportField = "{Client.ClientOther1}"
                    Case HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_2")
                        tStrReportField = "{Client.ClientOther2}"
                    Case HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_3")
                        tStrReportField = "{Client.ClientOther3}"
                    Case HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_4")
                        tStrReportField = "{Client.ClientOther4}"
                    Case HttpContext.Current.Session("Client_CustomLabel") & " " & HttpContext.Current.Session("Client_CustomLabel_5")
                        tStrReportField = "{Client.ClientOther5}"
                End Select



            ' Projects have seven custom fields. Session slot 0 is the base project label, and
            ' slots 1 to 7 name the fields that follow it.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_1"), HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_2"), HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_3"), _
                HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_4"), HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_5"), HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_6"), HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_7")
                Select Case pName
                    ' With project label "Job" and gs_Project_CusLabels_7 = "Phase", "Job Phase"
                    ' passes the outer list and reaches the last inner case, giving
                    ' {Project.ProjectOther7}. A custom name equal to "Status", "Manager" or
                    ' "Group" resolves to the fixed project case above instead.
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_1")
                        tStrReportField = "{Project.ProjectOther1}"
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_2")
                        tStrReportField = "{Project.ProjectOther2}"
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_3")
                        tStrReportField = "{Project.ProjectOther3}"
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_4")
                        tStrReportField = "{Project.ProjectOther4}"
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_5")
                        tStrReportField = "{Project.ProjectOther5}"
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_6")
                        tStrReportField = "{Project.ProjectOther6}"
                    Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " " & HttpContext.Current.Session("gs_Project_CusLabels_7")
                        tStrReportField = "{Project.ProjectOther7}"
                End Select


            ' From here the fixed "Time Expense" labels mirror many TimeEntry suffixes but keep a
            ' literal prefix, so they stay the same whatever TECustomLabel holds.
            Case "Payment Method"
                tStrReportField = "{Payment.PayMethod}"
            Case "Time Expense Billable"
                ' In these cases the field is assigned before pFieldType. The order makes no
                ' difference, since both are only written and the function returns after the
                ' Select ends.
                tStrReportField = "{TimeExpense.TEBill}"
                pFieldType = "Boolean"
            Case "Time Expense Bill Status"
                tStrReportField = "{TimeExpense.TEBillStatus}"
            Case "Time Expense Approved"
                tStrReportField = "{TimeExpense.TEPosted}"
                pFieldType = "Boolean"
            ' "Time Expense Overtime" reads TEOT, the same column name the TimeEntry " OT" label
            ' reads on TimeEntry.
            Case "Time Expense Overtime"
                tStrReportField = "{TimeExpense.TEOT}"
                pFieldType = "Boolean"
            ' "is Vendor" maps to TimeExpense.IsSub, the same column name the vendor Records label
            ' reads on Employee further down.
            Case "Time Expense is Vendor"
                tStrReportField = "{TimeExpense.IsSub}"
                pFieldType = "Boolean"
            Case "Time Expense Extra"
                tStrReportField = "{TimeExpense.TEXtraWork}"
                pFieldType = "Boolean"
            ' These flags put fixed numbers in the label, "Time Expense Flag 1" to "Flag 3",
            ' instead of the session flag names used for TimeEntry and ExpenseLog.
            Case "Time Expense Flag 1"
                tStrReportField = "{TimeExpense.TEFlag1}"
                pFieldType = "Boolean"
            Case "Time Expense Flag 2"
                tStrReportField = "{TimeExpense.TEFlag2}"
                pFieldType = "Boolean"
            Case "Time Expense Flag 3"
                tStrReportField = "{TimeExpense.TEFlag3}"
                pFieldType = "Boolean"
            Case "Time Expense Approval Status"
                tStrReportField = "{TimeExpense.ApprovalStatus}"
                pFieldType = "Boolean"
            Case "Time Expense Memo Exists"
                tStrReportField = "{TimeExpense.TEMemoExists}"
                pFieldType = "Boolean"
            ' Bill Rate and Cost Rate set no type.
            Case "Time Expense Bill Rate"
                tStrReportField = "{TimeExpense.TEBillRate}"
            Case "Time Expense Cost Rate"
                tStrReportField = "{TimeExpense.TECostRate}"
            ' Although the label begins "Time Expense", the field reference names ExpenseLog, so
            ' this filter reads ExpenseLog rather than TimeExpense.
            Case "Time Expense Reimbursable"
                tStrReportField = "{ExpenseLog.Reimbursable}"
                pFieldType = "Boolean"
            ' These two labels use the EC_CustomLabel prefix but point at ExpenseLog columns. The
            ' EC Billable, Is Inactive and Type cases below point at Expense.
            Case HttpContext.Current.Session("EC_CustomLabel") & " Paid to Employee"
                tStrReportField = "{ExpenseLog.ELPaid}"
                pFieldType = "Boolean"
            Case HttpContext.Current.Session("EC_CustomLabel") & " is Product"
                tStrReportField = "{ExpenseLog.IsProduct}"
                pFieldType = "Boolean"
            ' The Activity and EC Is Inactive labels both target IsInActive columns on their own
            ' tables and are typed "Boolean".
            Case HttpContext.Current.Session("Activity_CustomLabel") & " Is Inactive"
                tStrReportField = "{Activity.IsInActive}"
                pFieldType = "Boolean"
            ' If EC_CustomLabel and ELCustomLabel hold the same text, "<label> Billable" is taken
            ' by the earlier ExpenseLog Billable case and does not reach Expense.ExpBillable.
            Case HttpContext.Current.Session("EC_CustomLabel") & " Billable"
                tStrReportField = "{Expense.ExpBillable}"
                pFieldType = "Boolean"
            Case HttpContext.Current.Session("EC_CustomLabel") & " Is Inactive"
                tStrReportField = "{Expense.IsInActive}"
                pFieldType = "Boolean"
            ' "Time Expense Item" reads the ActivityID column on TimeExpense.
            Case "Time Expense Item"
                tStrReportField = "{TimeExpense.ActivityID}"

            ' The " ID (PC)" suffix keeps this label apart from the plain project ID case, which
            ' maps to the Project table instead of ProjectControl.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID (PC)"
                ' With project label "Job", "Job ID (PC)" reaches here, while "Job ID" stops at
                ' the earlier Project.ProjectID case.
                tStrReportField = "{ProjectControl.ProjectID}"

                'Expense Bill Rate
            Case "Time Expense Bill Rate"
                tStrReportField = "{TimeExpense.TEBillRate}"

                'Expense Cost Rate
            Case "Time Expense Cost Rate"
                tStrReportField = "{TimeExpense.TECostRate}"
            ' "Fee Schedule Status" reads FeeSchedule. The "Expense " prefixed pair reads
            ' FeeScheduleExp, whose key column is FSExpID rather than FSID.
            Case "Fee Schedule Status"
                tStrReportField = "{FeeSchedule.Status}"
            Case "Expense Fee Schedule Status"
                tStrReportField = "{FeeScheduleExp.Status}"
            Case "Expense Fee Schedule ID"
                tStrReportField = "{FeeScheduleExp.FSExpID}"

            ' Client Manager, like Project Manager, maps to an EmployeeID column, here on Client.
            Case HttpContext.Current.Session("Client_CustomLabel") & " Manager"
                tStrReportField = "{Client.EmployeeID}"
            Case HttpContext.Current.Session("Client_CustomLabel") & " Status"
                tStrReportField = "{Client.Status}"
            ' "Journal Entry Date" is fixed text, while the journal ID labels below are built from
            ' session labels.
            Case "Journal Entry Date"
                tStrReportField = "{ProjectJournal.JDate}"
            ' The project label appears twice in this label. With project label "Job" and employee
            ' label "Staff", the two journal labels read "Job Journal Job ID" and "Job Journal
            ' Staff ID".
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Journal " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{ProjectJournal.ProjectID}"
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Journal " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{ProjectJournal.EmployeeID}"
            Case "Journal Type"
                ' In this function "Boolean" is also given to type, status, priority and rate
                ' fields, so the tag alone does not mean the column holds true or false. What the
                ' tag implies is left to the caller.
                pFieldType = "Boolean"
                tStrReportField = "{ProjectJournal.JType}"

            ' This case is reached only when neither the project label nor the client label equals
            ' the employee label, since their " Status" cases come first.
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Status"
                tStrReportField = "{Employee.Status}"
            ' The vendor label selects Employee.IsSub, so vendor records are filtered through a
            ' flag on the employee table.
            Case HttpContext.Current.Session("VNDRCustonLabel") & " Records"
                pFieldType = "Boolean"
                tStrReportField = "{Employee.IsSub}"
            ' The employee Manager label reads Employee.EmpManager, a different column from the
            ' EmployeeID read by the project and client Manager labels.
            Case HttpContext.Current.Session("gs_Employee_CusLabels_0") & " Manager"
                tStrReportField = "{Employee.EmpManager}"
            ' Due Date sets no type, like every date field in this function.
            Case HttpContext.Current.Session("gs_Project_CusLabels_0") & " Due Date"
                tStrReportField = "{Project.DueDate}"


                'QB
            Case "Account ID"
                ' Account labels are fixed text and read AccountList. Account Type and Is Inactive
                ' are typed "Boolean"; the ID is not.
                tStrReportField = "{AccountList.AccountID}"
            Case "Account Type"
                pFieldType = "Boolean"
                tStrReportField = "{AccountList.AccountTypeID}"
            Case "Account Is Inactive"
                pFieldType = "Boolean"
                tStrReportField = "{AccountList.IsInActive}"

            ' Purchase order labels use PurchaseOrder_CustomLabel as their prefix. The vendor ID
            ' label adds VNDRCustonLabel, so with "PO" and "Vendor" it reads "PO Vendor ID".
            Case HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " Number"
                tStrReportField = "{PurchaseOrder.PONumber}"
            Case HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " " & HttpContext.Current.Session("VNDRCustonLabel") & " ID"
                tStrReportField = "{PurchaseOrder.VendorID}"
            Case HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{PurchaseOrder.ProjectID}"
            Case HttpContext.Current.Session("VNDRCustonLabel") & " Bill Number"
                tStrReportField = "{VendorBill.BillNumber}"
            ' With VNDRCustonLabel = "Vendor", "Vendor ID" reads VendorBill.VendorID. The purchase
            ' order vendor column needs the longer label above.
            Case HttpContext.Current.Session("VNDRCustonLabel") & " ID"
                tStrReportField = "{VendorBill.VendorID}"
            Case HttpContext.Current.Session("VNDRCustonLabel") & " Bill Date"
                tStrReportField = "{VendorBill.BillDate}"
            ' Allocation date labels read EmployeeProjectData. The project and employee IDs for
            ' the same table are further down and are built from session labels.
            Case "Allocation Start Date"
                tStrReportField = "{EmployeeProjectData.StartDate}"
            Case "Allocation End Date"
                tStrReportField = "{EmployeeProjectData.EndDate}"

            ' Late Fee Invoices reads a TransactionTable column and is typed "Boolean".
            Case "Late Fee Invoices"
                pFieldType = "Boolean"
                tStrReportField = "{TransactionTable.isLateFeeInvoice}"
            ' This follows the same pattern as "Payment <client> ID". With "Customer",
            ' "Transaction Customer ID" reads TransactionTable.ClientID.
            Case "Transaction " & HttpContext.Current.Session("Client_CustomLabel") & " ID"
                tStrReportField = "{TransactionTable.ClientID}"
            ' Retainer labels read RetainerHistory. Its invoice number column shares its name with
            ' TransactionTable.TransactionInvNum, which "Invoice Number" reads.
            Case "Retainer Invoice Number"
                tStrReportField = "{RetainerHistory.TransactionInvNum}"
            ' To Do and Work Flow labels are fixed text. Entry type, priority and action are typed
            ' "Boolean"; action by and work flow type are not.
            Case "To Do Entry Type"
                pFieldType = "Boolean"
                tStrReportField = "{ToDoTable.EntryType}"
            Case "Priority"
                pFieldType = "Boolean"
                tStrReportField = "{ToDoTable.Priority}"
            Case "Work Flow Entry Type"
                pFieldType = "Boolean"
                tStrReportField = "{WorkFlow.EntryType}"
            Case "Work Flow Action"
                pFieldType = "Boolean"
                tStrReportField = "{WorkFlow.WorkFlowAction}"
            Case "Work Flow Action By"
                tStrReportField = "{WorkFlow.ActionBy}"
            Case "Work Flow Type"
                tStrReportField = "{WorkFlow.WorkFlowType}"
            ' The retainer, to-do and work flow date labels set no type.
            Case "Retainer Invoice Date"
                tStrReportField = "{RetainerHistory.InvoiceDate}"
            Case "To Do Start Date"
                tStrReportField = "{ToDoTable.StartDate}"
            Case "To Do End Date"
                tStrReportField = "{ToDoTable.EndDate}"
            Case "Work Flow Event Date"
                tStrReportField = "{WorkFlow.EventDate}"

            ' "Transaction Type" reads APTransactionTable, while most other "Transaction" labels
            ' reach TransactionTable.
            Case "Transaction Type"
                pFieldType = "Boolean"
                tStrReportField = "{APTransactionTable.TransactionType}"
            Case "Reference"
                tStrReportField = "{APTransactionTable.Ref}"
            Case "Payee"
                tStrReportField = "{APTransactionTable.PayeeID}"
            ' Payee and Depositor types are typed "Boolean", while the payee and depositor IDs are
            ' not.
            Case "Payee Type"
                pFieldType = "Boolean"
                tStrReportField = "{APTransactionTable.PayeeType}"
            ' Debit and credit accounts come from APTransactionDetails, a separate table from
            ' APTransactionTable.
            Case "Debit Account"
                tStrReportField = "{APTransactionDetails.DebitAccountID}"
            Case "Credit Account"
                tStrReportField = "{APTransactionDetails.CreditAccountID}"
            Case "Check Number"
                tStrReportField = "{CheckDetails.CheckNumber}"
            Case "Deposit To Account"
                tStrReportField = "{Deposit.DepositToAccountID}"
            ' "To Print" reads the check print status column and is typed "Boolean".
            Case "To Print"
                pFieldType = "Boolean"
                tStrReportField = "{CheckDetails.PrintStatus}"
            Case "Deposit From Account"
                tStrReportField = "{DepositDetails.DepositFromAccountID}"
            Case "Depositor"
                tStrReportField = "{DepositDetails.DepositorID}"
            Case "Depositor Type"
                pFieldType = "Boolean"
                tStrReportField = "{DepositDetails.DepositorType}"
            ' AP, check and deposit dates each come from their own table. "Deposit Date" reads
            ' Deposit.TransactionDate.
            Case "AP Transaction Date"
                tStrReportField = "{APTransactionTable.TransactionDate}"
            Case "Check Date"
                tStrReportField = "{CheckDetails.CheckDate}"
            Case "Deposit Date"
                tStrReportField = "{Deposit.TransactionDate}"
            ' "Reference Number" and "Referral Number" read different TransactionTable columns.
            ' Both differ from "Reference", which reads APTransactionTable.Ref.
            Case "Reference Number"
                tStrReportField = "{TransactionTable.ReferenceNum}"
            Case "Referral Number"
                tStrReportField = "{TransactionTable.RFNumber}"
            ' Labels for ProfitAndLossCash and ProfitAndLossAccrual share one pattern: a literal
            ' "PL Cash " or "PL Accrual " prefix, then either "Account ID" or a session label plus
            ' " ID". With project label "Job", "PL Cash Job ID" reads ProfitAndLossCash.ProjectID.
            Case "PL Cash Account ID"
                tStrReportField = "{ProfitAndLossCash.AccountID}"
            Case "PL Cash " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{ProfitAndLossCash.ProjectID}"
            Case "PL Cash " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{ProfitAndLossCash.EmployeeID}"
            Case "PL Accrual Account ID"
                tStrReportField = "{ProfitAndLossAccrual.AccountID}"
            Case "PL Accrual " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{ProfitAndLossAccrual.ProjectID}"
            Case "PL Accrual " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{ProfitAndLossAccrual.EmployeeID}"
            ' The literal prefixes tell these two apart, not a session label. "Budget " maps to
            ' the by-activity comparison and "Budget_1 " to the by-employee comparison. This label
            ' order also differs from "<project> <budget> ID", which maps to Project.BudgetID.
            Case "Budget " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{BudgetComparisonByActivity.ProjectID}"
            Case "Budget_1 " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{BudgetComparisonByEmployee.ProjectID}"

            ' The "Basis" labels reach the same two tables. The cash receipt date reads
            ' ProfitAndLossCash.TEDate, and the cash invoice date column is spelled Invdate.
            Case "Accrual Basis TE Date"
                tStrReportField = "{ProfitAndLossAccrual.TEDate}"
            Case "Accrual Basis Invoice Date"
                tStrReportField = "{ProfitAndLossAccrual.InvoiceDate}"
            Case "Cash Basis Receipt Date"
                tStrReportField = "{ProfitAndLossCash.TEDate}"
            Case "Cash Basis Invoice Date"
                tStrReportField = "{ProfitAndLossCash.Invdate}"
            Case "Invoice/Payment Date"
                ' The result here is a marker, not a {Table.Field} reference, so any code that
                ' builds a selection formula from the result has to recognise it before use.
                tStrReportField = "INVOICE_PAYMENT_JOINT_FILTER"
            ' "<TECustomLabel> Approval Status" and "<TECustomLabel> Approved" are distinct texts.
            ' They map to ApprovalStatus and TEPosted on TimeEntry.
            Case HttpContext.Current.Session("TECustomLabel") & " Approval Status"
                pFieldType = "Boolean"
                tStrReportField = "{TimeEntry.ApprovalStatus}"
            Case HttpContext.Current.Session("ELCustomLabel") & " Approval Status"
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ApprovalStatus}"
            Case "Invoice Approval Status"
                pFieldType = "Boolean"
                tStrReportField = "{TransactionTable.ApprovalStatus}"
            Case HttpContext.Current.Session("VNDRCustonLabel") & " Bill Approval Status"
                pFieldType = "Boolean"
                tStrReportField = "{VendorBill.ApprovalStatus}"

            ' These three results have nothing before the dot, unlike every other result here, so
            ' they cannot be used as an ordinary table field and need separate handling by the
            ' caller.
            Case "QuickBooks Synced"
                tStrReportField = "{.QUICKBOOKS_SYNCED}"
            Case "Peachtree Synced"
                tStrReportField = "{.PEACHTREE_SYNCED}"
            Case "MYOB Synced"
                tStrReportField = "{.MYOB_SYNCED}"
            ' To Do status and completed date set no type, unlike To Do Entry Type and Priority.
            Case "To Do Status"
                tStrReportField = "{ToDoTable.Status}"
            Case "To Do Completed Date"
                tStrReportField = "{ToDoTable.DateCompleted}"

            ' With PurchaseOrder_CustomLabel = "PO" and project label "Job", "PO Detail Job ID"
            ' reads PurchaseOrderDetail.ProjectID, while "PO Job ID" reads
            ' PurchaseOrder.ProjectID.
            Case HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " Detail " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{PurchaseOrderDetail.ProjectID}"

            ' "Cash Basis Payment Date" reads ProfitAndLossCash.PayDate, a different column from
            ' the cash receipt date.
            Case "Cash Basis Payment Date"
                tStrReportField = "{ProfitAndLossCash.PayDate}"
            ' "Transaction Detail Date" and, further down, "Cash Transaction Date" read the Date
            ' column of TransactionDetail and of TransactionDetailCash.
            Case "Transaction Detail Date"
                tStrReportField = "{TransactionDetail.Date}"
            Case "Payment Reference"
                tStrReportField = "{Payment.PayRef}"


                'Specific case of 5 records Invoice Number
            Case "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_1"), _
                "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_2"), _
                "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_3"), _
                "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_4"), _
                "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_5")
                ' Invoice custom fields start with the literal "Invoice " rather than a session
                ' label. With gs_IR_CustLabel_2 = "Region", "Invoice Region" maps to
                ' {TransactionTable.Other2}.
                Select Case pName
                    ' The literal invoice cases come earlier. A custom invoice name of "Date",
                    ' "Number" or "Approval Status" yields a label taken by those cases instead of
                    ' an Other column.
                    Case "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_1")
                        tStrReportField = "{TransactionTable.Other1}"
                    Case "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_2")
                        tStrReportField = "{TransactionTable.Other2}"
                    Case "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_3")
                        tStrReportField = "{TransactionTable.Other3}"
                    Case "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_4")
                        tStrReportField = "{TransactionTable.Other4}"
                    Case "Invoice " & HttpContext.Current.Session("gs_IR_CustLabel_5")
                        tStrReportField = "{TransactionTable.Other5}"
                End Select

            ' PTO approval status is typed "Boolean", while the PTO request and start dates
            ' further down set no type.
            Case "PTO Approval Status"
                pFieldType = "Boolean"
                tStrReportField = "{PTORequests.ApprovalStatus}"
            ' Time entry and expense log custom fields are listed flat instead of being grouped
            ' like the employee, client and project ones. The first-match rule still applies, so
            ' equal names in slots 1 to 6 resolve to the lowest slot.
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_TimeEntry_CusLabels_1")
                ' With TECustomLabel = "Time" and gs_TimeEntry_CusLabels_1 = "Phase", "Time Phase"
                ' reads TimeEntry.Other1. A custom name equal to an earlier suffix, such as "OT"
                ' or "Bill", resolves to that earlier case.
                tStrReportField = "{TimeEntry.Other1}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_TimeEntry_CusLabels_2")
                tStrReportField = "{TimeEntry.Other2}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_TimeEntry_CusLabels_3")
                tStrReportField = "{TimeEntry.Other3}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_TimeEntry_CusLabels_4")
                tStrReportField = "{TimeEntry.Other4}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_TimeEntry_CusLabels_5")
                tStrReportField = "{TimeEntry.Other5}"
            Case HttpContext.Current.Session("TECustomLabel") & " " & HttpContext.Current.Session("gs_TimeEntry_CusLabels_6")
                tStrReportField = "{TimeEntry.Other6}"
            ' Expense log custom fields follow the same pattern with ELCustomLabel. A name equal
            ' to an expense flag name resolves to the earlier flag case.
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_ExpenseLog_CusLabels_1")
                tStrReportField = "{ExpenseLog.Other1}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_ExpenseLog_CusLabels_2")
                tStrReportField = "{ExpenseLog.Other2}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_ExpenseLog_CusLabels_3")
                tStrReportField = "{ExpenseLog.Other3}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_ExpenseLog_CusLabels_4")
                tStrReportField = "{ExpenseLog.Other4}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_ExpenseLog_CusLabels_5")
                tStrReportField = "{ExpenseLog.Other5}"
            Case HttpContext.Current.Session("ELCustomLabel") & " " & HttpContext.Current.Session("gs_ExpenseLog_CusLabels_6")
                tStrReportField = "{ExpenseLog.Other6}"
            ' Combined time and expense custom fields use fixed labels "Time Expense Custom 1" to
            ' "6", whatever names the company has set in session.
            Case "Time Expense Custom 1"
                ' These labels read TimeExpense.Other1 to Other6 and involve no session value.
                tStrReportField = "{TimeExpense.Other1}"
            Case "Time Expense Custom 2"
                tStrReportField = "{TimeExpense.Other2}"
            Case "Time Expense Custom 3"
                tStrReportField = "{TimeExpense.Other3}"
            Case "Time Expense Custom 4"
                tStrReportField = "{TimeExpense.Other4}"
            Case "Time Expense Custom 5"
                tStrReportField = "{TimeExpense.Other5}"
            Case "Time Expense Custom 6"
                tStrReportField = "{TimeExpense.Other6}"

            ' These labels use the "Allocation " prefix plus a session label. With "Job" and
            ' "Staff", "Allocation Job ID" and "Allocation Staff ID" read the project and employee
            ' ID columns of EmployeeProjectData.
            Case "Allocation " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " ID"
                tStrReportField = "{EmployeeProjectData.ProjectID}"
            Case "Allocation " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " ID"
                tStrReportField = "{EmployeeProjectData.EmployeeID}"
            ' "Allocation Priority" is fixed text typed "Boolean".
            Case "Allocation Priority"
                pFieldType = "Boolean"
                tStrReportField = "{EmployeeProjectData.Priority}"
            Case "Cash Transaction Date"
                tStrReportField = "{TransactionDetailCash.Date}"
            Case "PTO Request Date"
                tStrReportField = "{PTORequests.DateRequested}"
            Case "PTO Start Date"
                tStrReportField = "{PTORequests.StartDate}"
            ' "Balance Sheet Date" reads BalanceSheetCash, while "Balance Sheet Transaction Date"
            ' reads BalanceSheetAccrual.
            Case "Transaction Summary Date"
                tStrReportField = "{TransactionSummary.TransactionDate}"
            Case "Balance Sheet Date"
                tStrReportField = "{BalanceSheetCash.Date}"
            Case "Balance Sheet Transaction Date"
                tStrReportField = "{BalanceSheetAccrual.TransactionDate}"
            ' The purchase order date label uses PurchaseOrder_CustomLabel, so with "PO" it reads
            ' "PO Date".
            Case HttpContext.Current.Session("PurchaseOrder_CustomLabel") & " Date"
                tStrReportField = "{PurchaseOrder.PODate}"
            ' "Class" reads the ClassName column of ClassList.
            Case "Class"
                tStrReportField = "{ClassList.ClassName}"
            ' "Time Expense Type" reads the DataTbl column and sets no type, while the two expense
            ' Type labels below are typed "Boolean".
            Case "Time Expense Type"
                tStrReportField = "{TimeExpense.DataTbl}"
            ' With ELCustomLabel = "Expense" and EC_CustomLabel = "Item", "Expense Type" and "Item
            ' Type" read ExpType on ExpenseLog and on Expense.
            Case HttpContext.Current.Session("ELCustomLabel") & " Type"
                pFieldType = "Boolean"
                tStrReportField = "{ExpenseLog.ExpType}"
            Case HttpContext.Current.Session("EC_CustomLabel") & " Type"
                pFieldType = "Boolean"
                tStrReportField = "{Expense.ExpType}"
            ' The create date labels read a CreatedOn column on TimeExpense, TimeEntry or
            ' ExpenseLog, chosen by the fixed prefix or the session label.
            Case "Time Expense Create Date"
                tStrReportField = "{TimeExpense.CreatedOn}"
            Case HttpContext.Current.Session("TECustomLabel") & " Create Date"
                tStrReportField = "{TimeEntry.CreatedOn}"
            Case HttpContext.Current.Session("ELCustomLabel") & " Create Date"
                tStrReportField = "{ExpenseLog.CreatedOn}"
            ' With Client_CustomLabel = "Customer", "Customer Since" reads Client.ClientSince. As
            ' the last case, it is tried only after every earlier case expression has been
            ' evaluated.
            Case HttpContext.Current.Session("Client_CustomLabel") & " Since"
                tStrReportField = "{Client.ClientSince}"
        End Select
        ' The inner Selects repeat their outer lists exactly, so a label accepted by a group case
        ' always sets a field. An empty string therefore only comes back for labels that no case
        ' lists.
        Return tStrReportField
    End Function

End Module
