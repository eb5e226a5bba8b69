' Fills the value pickers of one report filter row after a field is chosen in one of that row's
' field drop-downs. The display text of the chosen field selects one case in a long Select Case.
' Each case yields either a fixed list of text/value pairs built in memory, or a SQL statement
' whose rows hold a single ID column, together with the column names to bind. The drop-down's ID
' (cmbField3 to cmbField8) then selects the row's controls, and those controls are reset to range
' mode. Fixed lists are bound to the row's From and To drop-downs; query-backed fields show the
' From and To text boxes instead, keep the query result in session under the row number, and
' attach a script call to the list images. Any runtime error jumps to a label that ends the method
' silently.
Option Strict Off
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Drawing.Color

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' comboname is one of the field drop-downs cmbField3 to cmbField8, and its ID picks the filter
    ''' row to refill (cmbField3 is row 1, cmbField8 is row 6). Its SelectedItem.Text is matched
    ''' against labels that are built at run time from session custom labels. Its Text (the selected
    ''' value) is used again further down for the script call and for a few fixed lists.
    ''' </summary>
    Private Sub fp_FillCombos(ByRef comboname As DropDownList)
        Dim dbfield As String
        ' These four rows get their checkbox ticked before any validation, so even clearing the
        ' selection leaves the box ticked. cmbField5 and cmbField6 are ticked further down, and
        ' only when txtpnl is not 2.
        If comboname.ID = "cmbField3" Then
            chk3.Checked = True
        ElseIf comboname.ID = "cmbField4" Then
            chk4.Checked = True
        ElseIf comboname.ID = "cmbField7" Then
            chk7.Checked = True
        ElseIf comboname.ID = "cmbField8" Then
            chk8.Checked = True
        End If

        ' An empty or whitespace-only selection stops here, leaving the row's pickers exactly as
        ' they were. The SelectedValue test just below is a second early exit for the same
        ' purpose.
        If comboname.Text.Trim = "" Then
            Exit Sub
        End If
        ' when a user changes the index back to "Select One..."

        If comboname.SelectedValue Is Nothing Then
            Exit Sub
        End If

        ' From here on, any runtime error jumps to err_FillCombos, which sits directly before End
        ' Sub. A failure therefore leaves whatever controls were already changed in their changed
        ' state, with no message and no logging.
        On Error GoTo err_FillCombos

        Dim cmbFrom As DropDownList
        Dim cmbTo As DropDownList
        Dim optList As RadioButton
        Dim optDisc As RadioButton
        Dim txtDisc As TextBox
        Dim lbl As Label
        Dim chk As CheckBox
        Dim Adapter As OleDbDataAdapter
        Dim row As DataRow
        ' DBTable starts empty. Cases with a fixed list add a BoolText and a BoolDBvalue column to
        ' it, plus rows. Its row count decides later whether the list is bound to drop-downs or a
        ' query is run. Journal Type and Account Type replace it with a query result instead.
        Dim DBTable As New DataTable
        Dim tblReport As DataTable
        Dim bttnListFrom As ImageButton
        Dim bttnListTo As Button
        Dim txtfrom As TextBox
        Dim txtTo As TextBox
        Dim ImageBttn As Image
        Dim ImageBttn2 As Image
        Dim si_FieldLength As Short
        Dim b_AddBlank As Short
        Dim bComboData As Boolean
        Dim sReportField As String
        Dim dtFieldValues As DataTable                          ' data table for the field from which the user selects the possible values
        Dim strFieldValues As String                            ' the identifying id field
        Dim strFieldValuesDesc As String                        ' the description field associated with a field values id field
        Dim strFieldValuesFilterStmt As String                  ' filter to be used on the description field associated with a filter id field
        Dim rowWork As DataRow                                  ' a data row
        Dim dtWork As DataTable                                 ' work data table
        Dim iPos As Integer
        Dim rowPriority As DataRow                              ' row of the priority data table
        ' dtPriority is a second in-memory list used by cases whose columns have other names
        ' (PriorityText, PayMethodText, EntryTypeText, WFText). It is checked before DBTable when
        ' the table to bind is chosen. Columns added by name are String columns, so every stored
        ' value is text.
        Dim dtPriority As New DataTable                         ' priority data table
        Dim rowAtt As Data.DataRow
        Dim rowBool As DataRow                                  ' row of the boolean (true false) data table
        Dim rowEntryType As DataRow
        Dim rowAction As DataRow
        Dim rowPayMethod As DataRow
        Dim rowFSName As DataRow
        ' get the database field name based on the field combo selection.
        sReportField = comboname.SelectedItem.Text
        ' Case expressions are evaluated in order and the first match wins, so a label that
        ' appears in two cases is handled only by the earlier one. Many labels are built from
        ' session values: if Activity_CustomLabel holds "Task", the second case below matches the
        ' text "Task ID".
        Select Case sReportField
            ' Combines activities and expense codes into one list. Every row is "ID |.
            ' Description", so an activity A100 described as Design becomes "A100 |. Design".
            ' UNION drops duplicate strings, and ORDER BY ID sorts the merged list as text.
            Case "Time Expense Item"
                ' The list is narrowed to the items linked to the user in EmployeeControl only
                ' when the skip flag is False, security is on and the user is not SUPERVISOR.
                ' Because And evaluates all three operands, gs_UserID must be set even when the
                ' first two already decide the result.
                If (Session("fb_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                    strFieldValuesFilterStmt = "SELECT ActivityID + ' |. ' + ActivityDescription AS ID FROM Activity "
                    strFieldValuesFilterStmt += " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                    ' The user ID is inserted inside a quoted SQL literal with each single quote
                    ' doubled, so an ID such as O'Neil is written as O''Neil and keeps the literal
                    ' intact. The activity part uses ControlType 2 and the expense part uses
                    ' ControlType 3.
                    strFieldValuesFilterStmt += " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                    strFieldValuesFilterStmt += " AND (isInActive = 0 OR isInActive IS NULL) "
                    strFieldValuesFilterStmt += " UNION "
                    strFieldValuesFilterStmt += "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense "
                    strFieldValuesFilterStmt += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                    strFieldValuesFilterStmt += " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                    strFieldValuesFilterStmt += " AND (isInActive = 0 OR isInActive IS NULL) "
                    strFieldValuesFilterStmt += " ORDER BY ID;"
                Else
                    ' Unrestricted branch: every activity and expense whose isInActive is 0.
                    ' Unlike the restricted branch, rows with a NULL isInActive are not matched
                    ' here.
                    strFieldValuesFilterStmt = "SELECT ActivityID +' |. ' +  ActivityDescription as ID FROM Activity WHERE isInActive=0 "
                    strFieldValuesFilterStmt += "UNION "
                    strFieldValuesFilterStmt += "SELECT ExpID +' |. ' + ExpDescription as ID FROM Expense WHERE isInActive=0 ORDER BY ID;"
                End If
                ' Because this field is query-backed it ends up in the text-box path. There
                ' dbfield and sReportField are overwritten, so the values set here do not reach
                ' the drop-downs.
                strFieldValues = "ID"
                strFieldValuesDesc = "Description"
                dbfield = "ID"
                sReportField = "Description"
                b_AddBlank = True
            ' Two labels select the same list, for example "Task ID" and, when TECustomLabel is
            ' "Time", "Time Task ID". Both produce activity rows in the form "ID |. Description",
            ' sorted by ActivityID.
            Case Session("Activity_CustomLabel") & " ID", Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " ID"
                If (Session("fb_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                    strFieldValuesFilterStmt = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity "
                    strFieldValuesFilterStmt += " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                    strFieldValuesFilterStmt += " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                    strFieldValuesFilterStmt += " AND (isInActive = 0 OR isInActive IS NULL) "
                    strFieldValuesFilterStmt += " ORDER BY ActivityID "
                Else
                    strFieldValuesFilterStmt = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity WHERE isInActive=0 ORDER BY ActivityID;"
                End If
                strFieldValues = "ActivityID"
                strFieldValuesDesc = "ActivityDescription"
                dbfield = "Activity ID"
                sReportField = "Activity Description"
                b_AddBlank = True
            ' Built in memory, with no database call. The Yes and No rows become the text, and -1
            ' and 0 become the values. The From and To drop-downs are both bound to these two
            ' rows.
            Case Session("Activity_CustomLabel") & " Billable"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Billable"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("Activity_CustomLabel") & " Group"
                ' Jet's IsNull takes a single argument, so the Jet statement uses IIF to replace a
                ' NULL description with ''. Other providers use the two-argument ISNULL. In either
                ' case a group with no description still appears as "G1 |. " and is not lost
                ' through concatenation with NULL.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strFieldValuesFilterStmt = "SELECT AGID +' |. ' + IIF(ISNULL(AGDesc),'',AGDesc) AS ID FROM ActivityGroup ORDER BY AGID;"
                Else
                    strFieldValuesFilterStmt = "SELECT AGID +' |. ' + ISNULL(AGDesc,'') AS ID FROM ActivityGroup ORDER BY AGID;"
                End If
                strFieldValues = "AGID" : strFieldValuesDesc = "AGDesc" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True

            ' Budgets are listed as "BudgetID |. BudgetGroupDesc" with no NULL handling. A budget
            ' whose description is NULL therefore concatenates to NULL in its ID column.
            Case Session("Budget_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"
                strFieldValuesFilterStmt = "SELECT BudgetID +' |. ' + BudgetGroupDesc AS ID FROM Budget ORDER BY BudgetID;"
                strFieldValues = "BudgetID" : strFieldValuesDesc = "BudgetGroupDesc" : dbfield = "ID" : sReportField = "Desc" : b_AddBlank = True
            ' Three labels share one client list. This covers the payment client and the client
            ' seen from the project side, both built from the same Client_CustomLabel.
            Case Session("Client_CustomLabel") & " ID", "Payment " & Session("Client_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strFieldValuesFilterStmt = "SELECT ClientID + ' |. ' +  IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client ORDER BY ClientID;"
                Else
                    strFieldValuesFilterStmt = "SELECT ClientID + ' |. ' +  ISNULL(ClientCompany,'') AS ID FROM Client ORDER BY ClientID;"
                End If
                strFieldValues = "ClientID" : strFieldValuesDesc = "ClientCompany" : dbfield = "ID" : sReportField = "Company" : b_AddBlank = True
            Case Session("Client_CustomLabel") & " Zip Code"
                ' DISTINCT gives one entry per zip code, so ten clients in 90210 produce a single
                ' row. Empty strings are removed along with NULLs.
                strFieldValuesFilterStmt = "SELECT DISTINCT ClientZip AS ID FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"
                strFieldValues = "ClientZip" : dbfield = "Zip Code" : si_FieldLength = 0 : b_AddBlank = 0

            Case Session("Client_CustomLabel") & " Group"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strFieldValuesFilterStmt = "SELECT CGID + ' |. ' +  IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup ORDER BY CGID;"
                Else
                    strFieldValuesFilterStmt = "SELECT CGID + ' |. ' +  ISNULL(CGName,'') AS ID FROM ClientGroup ORDER BY CGID;"
                End If
                strFieldValues = "CGID" : strFieldValuesDesc = "CGName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            ' Eleven different labels, covering time, expense, journal, P&L, allocation and
            ' manager fields, all share one employee list of "EmployeeID |. last name". Because
            ' strFieldValues becomes "EmployeeID", a "Current User" row is added further down for
            ' anyone who is not SUPERVISOR.
            Case Session("gs_Employee_CusLabels_0") & " ID", Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Manager", Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID", Session("Client_CustomLabel") & " Manager", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Employee_CusLabels_0") & " Manager", "PL Cash " & Session("gs_Employee_CusLabels_0") & " ID", "PL Accrual " & Session("gs_Employee_CusLabels_0") & " ID", "Allocation " & Session("gs_Employee_CusLabels_0") & " ID"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strFieldValuesFilterStmt = "SELECT EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS ID FROM Employee ORDER BY EmployeeID;"
                Else
                    strFieldValuesFilterStmt = "SELECT EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS ID FROM Employee ORDER BY EmployeeID;"
                End If
                strFieldValues = "EmployeeID" : strFieldValuesDesc = "EmpLName" : dbfield = "ID" : sReportField = "Last Name" : b_AddBlank = True

            ' The department list is made up of the distinct non-NULL values found in the Employee
            ' table, so it only offers departments that are already in use.
            Case Session("gs_Employee_CusLabels_0") & " Department"
                strFieldValuesFilterStmt = "SELECT DISTINCT EmpDepartment AS ID FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"
                strFieldValues = "EmpDepartment" : dbfield = "Department" : si_FieldLength = 0 : b_AddBlank = 0
            Case Session("gs_Employee_CusLabels_0") & " Title"
                strFieldValuesFilterStmt = "SELECT DISTINCT EmpTitle AS ID FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"
                strFieldValues = "EmpTitle" : dbfield = "Title" : si_FieldLength = 0 : b_AddBlank = 0
            Case Session("gs_Employee_CusLabels_0") & " Group"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strFieldValuesFilterStmt = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup ORDER BY EGID;"
                Else
                    strFieldValuesFilterStmt = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup ORDER BY EGID;"
                End If
                strFieldValues = "EGID" : strFieldValuesDesc = "EGName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            ' Expense codes, restricted to ControlType 3 links for the user under the same
            ' three-part security test used for activities. Unlike the activity branch, neither
            ' branch filters on isInActive.
            Case Session("EC_CustomLabel") & " ID", Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"
                If (Session("fb_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                    strFieldValuesFilterStmt = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense "
                    strFieldValuesFilterStmt += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                    strFieldValuesFilterStmt += " WHERE ((EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                    strFieldValuesFilterStmt += " ORDER BY ExpID "
                Else
                    strFieldValuesFilterStmt = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense ORDER BY ExpID;"
                End If
                strFieldValues = "ExpID" : strFieldValuesDesc = "ExpDescription" : dbfield = "ID" : sReportField = "Description" : b_AddBlank = True
            Case Session("EC_CustomLabel") & " Group"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strFieldValuesFilterStmt = "SELECT XGID + ' |. ' + IIF(ISNULL(XGName),'',XGName) AS ID FROM ExpenseGroup ORDER BY XGID;"
                Else
                    strFieldValuesFilterStmt = "SELECT XGID + ' |. ' + ISNULL(XGName,'') AS ID FROM ExpenseGroup ORDER BY XGID;"
                End If
                strFieldValues = "XGID" : strFieldValuesDesc = "XGName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            ' The same Yes/No pair with values -1 and 0 is rebuilt in many cases below. Only
            ' dbfield differs between them, and it is not used by the drop-down path.
            Case Session("ELCustomLabel") & " Billable"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Billable"
                si_FieldLength = 0 : b_AddBlank = 0
            ' The billed flag is stored as a letter, so Yes binds to "P" and No binds to "N"
            ' rather than -1 and 0.
            Case Session("ELCustomLabel") & " Billed"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "P" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "N" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Billed"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("ELCustomLabel") & " ID"
                strFieldValuesFilterStmt = "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense ORDER BY ExpID;"
                strFieldValues = "ExpID" : strFieldValuesDesc = "ExpDescription" : dbfield = "ID" : sReportField = "Description" : b_AddBlank = True
            ' The label for a flag is composed from ELCustomLabel and ELCustomLabelFlag1, and both
            ' can be changed per session. If both flag labels were identical, only the Flag1 case
            ' would ever match.
            Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Flag"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Flag"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Flag"
                si_FieldLength = 0 : b_AddBlank = 0
            ' The approved flag uses the -1 and 0 pair. Its dbfield is "Posted", but the list
            ' shown to the user reads Yes and No.
            Case Session("ELCustomLabel") & " Approved"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Posted"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Fourteen labels, covering project IDs seen from time, expense, transactions,
            ' journals, purchase orders, P&L, budgets and allocation, share one project list of
            ' "ProjectID |. ProjectName".
            Case Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID", Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "Transaction " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID (PC)", "Time Expense " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "PL Cash " & Session("gs_Project_CusLabels_0") & " ID", "PL Accrual " & Session("gs_Project_CusLabels_0") & " ID", "Budget " & Session("gs_Project_CusLabels_0") & " ID", "Budget_1 " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " Detail " & Session("gs_Project_CusLabels_0") & " ID", "Allocation " & Session("gs_Project_CusLabels_0") & " ID"
                ' The restricted branch uses EmployeeControl rows with ControlType 1 for the
                ' current user. The unrestricted branch lists every project sorted by ProjectID.
                If (Session("fb_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                    strFieldValuesFilterStmt = "SELECT ProjectID  + ' |. ' + ProjectName AS ID "
                    strFieldValuesFilterStmt += "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                    strFieldValuesFilterStmt += " WHERE (EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "') AND (EmployeeControl.ControlType=1) "
                Else
                    strFieldValuesFilterStmt = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project ORDER BY ProjectID;"
                End If

                strFieldValues = "ProjectID" : strFieldValuesDesc = "ProjectName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            Case "Parent " & Session("gs_Project_CusLabels_0") & " ID"
                ' Project is joined to a second copy of itself, Q, so that each parent ID is shown
                ' with the parent's own name. DISTINCT turns three children under P1 into a single
                ' "P1 |. name" row. Only rows whose ProjectIsPhase is NULL or 0 are considered.
                strFieldValuesFilterStmt = "Select DISTINCT ParentProjectID + ' |. ' + Q.ProjectName AS ID "
                strFieldValuesFilterStmt += " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NULL OR ProjectIsPhase = 0 ;"
                strFieldValues = "ParentProjectID" : strFieldValuesDesc = "ProjectName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            ' Only fee schedules with a NULL status or the status 'Active' are offered.
            Case "Fee Schedule ID", Session("gs_Project_CusLabels_0") & " Fee Schedule"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strFieldValuesFilterStmt = "SELECT FSID + ' |. ' + IIF(ISNULL(FSName),'',FSName) AS ID FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                Else
                    strFieldValuesFilterStmt = "SELECT FSID + ' |. ' + ISNULL(FSName,'') AS ID FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID"
                End If
                strFieldValues = "FSID" : strFieldValuesDesc = "FSName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True

            ' Payments are shown as "PayID |. ClientID", with the client ID taking the place of a
            ' description.
            Case "Payment ID"
                strFieldValuesFilterStmt = "SELECT PayID + ' |. ' + ClientID AS ID FROM Payment ORDER BY PayID;"
                strFieldValues = "PayID" : strFieldValuesDesc = "ClientID" : dbfield = "ID" : sReportField = "Client ID" : b_AddBlank = True
            Case "Payment Retainer"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Payment Is Retainer"
                si_FieldLength = 0 : b_AddBlank = 0
            ' The contract type and status lists are made up of the distinct non-NULL values
            ' already stored in Project.
            Case Session("gs_Project_CusLabels_0") & " Contract Type"
                strFieldValuesFilterStmt = "SELECT DISTINCT ProjectConType AS ID FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
                strFieldValues = "ProjectConType" : dbfield = "Contract Type" : si_FieldLength = 0 : b_AddBlank = 0
            Case Session("gs_Project_CusLabels_0") & " Status"
                strFieldValuesFilterStmt = "SELECT DISTINCT ProjectStatus AS ID FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"
                strFieldValues = "ProjectStatus" : dbfield = "Status" : si_FieldLength = 0 : b_AddBlank = 0
            Case Session("gs_Project_CusLabels_0") & " Group"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strFieldValuesFilterStmt = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup ORDER BY PGID;"
                Else
                    strFieldValuesFilterStmt = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup ORDER BY PGID;"
                End If
                strFieldValues = "PGID" : strFieldValuesDesc = "PGName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            Case "Time Expense Reimbursable"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Reimbursable"
                si_FieldLength = 0 : b_AddBlank = 0
            ' One Yes/No list serves the time-entry bill flag and four expense-code flags. EC
            ' Billable is also listed in a later case, but that case is never reached because this
            ' one matches first.
            Case Session("TECustomLabel") & " Bill", "Time Expense Billable", Session("EC_CustomLabel") & " Paid to Employee", Session("EC_CustomLabel") & " is Product", Session("EC_CustomLabel") & " Billable"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Billable"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Bill status is represented by letters: Billed has the value "P" and Un-billed has
            ' the value "N".
            Case Session("TECustomLabel") & " Bill Status", "Time Expense Bill Status"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Billed" : row("BoolDBvalue") = "P" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Un-billed" : row("BoolDBvalue") = "N" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Status"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Seven boolean fields share this Yes (-1) / No (0) list, including both inactive
            ' flags.
            Case Session("TECustomLabel") & " Extra Work", "Time Expense is Vendor", "Time Expense Extra", "Time Expense Memo Exists", Session("Activity_CustomLabel") & " Is Inactive", Session("EC_CustomLabel") & " Is Inactive", Session("EC_CustomLabel") & " Billable"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Extra Work"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Each time-entry flag can be matched either by its session label or by the fixed text
            ' "Time Expense Flag n".
            Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag1"), "Time Expense Flag 1"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Flag"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag2"), "Time Expense Flag 2"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Flag"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag3"), "Time Expense Flag 3"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Flag"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Approval status has five states with the values 0 to 4. The integers go into String
            ' columns, so the bound values are "0" to "4". Approval status for time entries,
            ' expenses and vendor bills all share this case.
            Case "Time Expense Approval Status", Session("TECustomLabel") & " Approval Status", Session("ELCustomLabel") & " Approval Status", Session("VNDRCustonLabel") & " Bill Approval Status"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "No Status" : row("BoolDBvalue") = 0 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Submitted" : row("BoolDBvalue") = 1 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Approved" : row("BoolDBvalue") = 2 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Forwarded" : row("BoolDBvalue") = 3 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Rejected" : row("BoolDBvalue") = 4 : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Approval Status"
                si_FieldLength = 0 : b_AddBlank = 0
            Case "Invoice Approval Status"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "No Status" : row("BoolDBvalue") = 0 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Submitted" : row("BoolDBvalue") = 1 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Approved" : row("BoolDBvalue") = 2 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Forwarded" : row("BoolDBvalue") = 3 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Rejected" : row("BoolDBvalue") = 4 : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Approval Status"
                si_FieldLength = 0 : b_AddBlank = 0
            Case "PTO Approval Status"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "No Status" : row("BoolDBvalue") = 0 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Submitted" : row("BoolDBvalue") = 1 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Approved" : row("BoolDBvalue") = 2 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Forwarded" : row("BoolDBvalue") = 3 : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Rejected" : row("BoolDBvalue") = 4 : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Approval Status"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Allocation priority steps by 20, from Urgent at "100" down to No Priority at "0".
            ' The rows are added highest first, and that is the order the drop-down shows them in.
            Case "Allocation Priority"
                dtPriority.Columns.Add("PriorityText")
                dtPriority.Columns.Add("PriorityValue")
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Urgent" : rowPriority("PriorityValue") = "100" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "High" : rowPriority("PriorityValue") = "80" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Medium" : rowPriority("PriorityValue") = "60" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Low" : rowPriority("PriorityValue") = "40" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "No Priority" : rowPriority("PriorityValue") = "0" : dtPriority.Rows.Add(rowPriority)
                strFieldValues = "PriorityValue" : strFieldValuesDesc = "PriorityText" : dbfield = "Priority"
                si_FieldLength = 0 : b_AddBlank = 0


                'Transaction Report Fields
            Case "Invoice Number"
                ' Invoice numbers are taken from TransactionTable as a distinct list that excludes
                ' NULLs.
                strFieldValuesFilterStmt = "SELECT DISTINCT TransactionInvNum AS ID FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                strFieldValues = "TransactionInvNum" : dbfield = "Invoice Number" : si_FieldLength = 0 : b_AddBlank = 0
            Case "Transaction Pay ID"
                strFieldValuesFilterStmt = "SELECT DISTINCT PayID AS ID FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"
                strFieldValues = "PayID" : dbfield = "ID" : si_FieldLength = 0 : b_AddBlank = 0

            ' The overtime flag uses the -1 and 0 pair and can be matched by its session label or
            ' by "Time Expense Overtime".
            Case Session("TECustomLabel") & " OT", "Time Expense Overtime"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Over Time"
                si_FieldLength = 0 : b_AddBlank = 0
            Case Session("TECustomLabel") & " Approved", "Time Expense Approved"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Approved"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Five employee custom fields share this case. The inner Select maps the label that
            ' was picked to its column, so with labels "Employee" and "Region" the text "Employee
            ' Region" selects EmpOther1 when Region is gs_Employee_CusLabels_1.
            Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
                Select Case comboname.SelectedItem.Text
                    Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1") : dbfield = "EmpOther1"
                    Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2") : dbfield = "EmpOther2"
                    Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3") : dbfield = "EmpOther3"
                    Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4") : dbfield = "EmpOther4"
                    Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5") : dbfield = "EmpOther5"
                End Select
                ' The column name found above is placed directly into the statement. The query
                ' returns the distinct values of that column, without NULLs or empty strings,
                ' under the name ID.
                strFieldValuesFilterStmt = "SELECT DISTINCT " & dbfield & " AS ID FROM Employee "
                strFieldValuesFilterStmt &= "WHERE (" & dbfield & " IS NOT NULL) "
                strFieldValuesFilterStmt &= "AND (" & dbfield & " <> '');"
                ' After the statement is built, dbfield is set to the report field text, and the
                ' column name is moved into strFieldValues.
                strFieldValues = dbfield : strFieldValuesDesc = "Value" : dbfield = sReportField : si_FieldLength = 0 : b_AddBlank = 0
            Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
                ' dbfield is cleared first so that it never holds a leftover value from the outer
                ' Select when the inner match below runs.
                dbfield = ""
                Select Case comboname.SelectedItem.Text
                    Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1") : dbfield = "ClientOther1"
                    Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2") : dbfield = "ClientOther2"
                    Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3") : dbfield = "ClientOther3"
                    Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4") : dbfield = "ClientOther4"
                    Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5") : dbfield = "ClientOther5"
                End Select
                strFieldValuesFilterStmt = "SELECT DISTINCT " & dbfield & " AS ID FROM Client "
                strFieldValuesFilterStmt &= "WHERE (" & dbfield & " IS NOT NULL) "
                strFieldValuesFilterStmt &= "AND (" & dbfield & " <> '');"
                strFieldValues = dbfield : strFieldValuesDesc = "Value" : dbfield = sReportField : si_FieldLength = 0 : b_AddBlank = 0

            ' Project custom fields 1 to 7 map to the columns Projectother1 to Projectother7 by
            ' the same label composition: gs_Project_CusLabels_0, a space, and then the label for
            ' that field.
            Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")

                dbfield = ""
                Select Case comboname.SelectedItem.Text
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1") : dbfield = "Projectother1"
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2") : dbfield = "Projectother2"
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3") : dbfield = "Projectother3"
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4") : dbfield = "Projectother4"
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5") : dbfield = "Projectother5"
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6") : dbfield = "Projectother6"
                    Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7") : dbfield = "Projectother7"
                End Select
                strFieldValuesFilterStmt = "SELECT DISTINCT " & dbfield & " AS ID FROM Project "
                strFieldValuesFilterStmt &= "WHERE (" & dbfield & " IS NOT NULL) "
                strFieldValuesFilterStmt &= "AND (" & dbfield & " <> '');"
                strFieldValues = dbfield : strFieldValuesDesc = "Value" : dbfield = sReportField : si_FieldLength = 0 : b_AddBlank = 0
            ' The payment method list is fourteen rows built in memory. The first row's text and
            ' the "E-" row's text both come from the CMainCheck session label, so the words shown
            ' follow that setting.
            Case "Payment Method"
                dtPriority.Columns.Add("PayMethodText")
                dtPriority.Columns.Add("PayMethodValue")
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = Session("CMainCheck") : rowPayMethod("PayMethodValue") = "1" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Cash" : rowPayMethod("PayMethodValue") = "2" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Credit" : rowPayMethod("PayMethodValue") = "3" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Write Off" : rowPayMethod("PayMethodValue") = "4" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Other" : rowPayMethod("PayMethodValue") = "5" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Debit" : rowPayMethod("PayMethodValue") = "6" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Credit Card" : rowPayMethod("PayMethodValue") = "7" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "EFT" : rowPayMethod("PayMethodValue") = "8" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Money Order" : rowPayMethod("PayMethodValue") = "9" : dtPriority.Rows.Add(rowPayMethod)
                ' Values are strings, and this one is "A" rather than a number. Nothing with the
                ' value "10" appears in this list, so code that reads the selection must not
                ' assume the values are numeric or consecutive.
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "User Retainer" : rowPayMethod("PayMethodValue") = "A" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "NSF" : rowPayMethod("PayMethodValue") = "11" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "PayPal" : rowPayMethod("PayMethodValue") = "12" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "E-" & Session("CMainCheck") : rowPayMethod("PayMethodValue") = "13" : dtPriority.Rows.Add(rowPayMethod)
                rowPayMethod = dtPriority.NewRow : rowPayMethod("PayMethodText") = "Wire Transfer" : rowPayMethod("PayMethodValue") = "14" : dtPriority.Rows.Add(rowPayMethod)
                strFieldValues = "PayMethodValue" : strFieldValuesDesc = "PayMethodText" : dbfield = "Payment Method"
                si_FieldLength = 0 : b_AddBlank = 0
            ' Rates are cast to text (CStr under Jet, CAST AS Varchar otherwise), so DISTINCT and
            ' ORDER BY work on strings. For example, "100" sorts before "25".
            Case "Time Expense Bill Rate"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strFieldValuesFilterStmt = "SELECT DISTINCT Cstr(TEBillRate) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY Cstr(TEBillRate);"
                Else 'SQL SERVER
                    strFieldValuesFilterStmt = "SELECT DISTINCT CAST(TEBillRate AS Varchar) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY CAST(TEBillRate AS Varchar);"
                End If
                strFieldValues = "TEBillRate" : dbfield = "TimeExpenseBillRate" : si_FieldLength = 0 : b_AddBlank = 0
            Case "Time Expense Cost Rate"
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strFieldValuesFilterStmt = "SELECT DISTINCT Cstr(TECostRate) AS ID  FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY Cstr(TECostRate);"
                Else 'SQL SERVER
                    strFieldValuesFilterStmt = "SELECT DISTINCT CAST(TECostRate AS Varchar) AS ID FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY CAST(TECostRate AS Varchar);"
                End If
                strFieldValues = "TECostRate" : dbfield = "TimeExpenseCostRate" : si_FieldLength = 0 : b_AddBlank = 0
            ' Vendor groups come from EmployeeGroup rows whose IsVendorGroup is not 0, shown as
            ' "EGID |. EGName".
            Case Session("VNDRCustonLabel") & " Group"
                strFieldValuesFilterStmt = "SELECT EGID + ' |. ' + EGName AS ID FROM EmployeeGroup WHERE IsVendorGroup <> 0 ORDER BY EGID;"
                strFieldValues = "CGID" : strFieldValuesDesc = "CGName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True
            ' The two status lists for fee schedules are the distinct Status values of FeeSchedule
            ' and of FeeScheduleExp, including a NULL entry if one exists.
            Case "Fee Schedule Status"
                strFieldValuesFilterStmt = "SELECT DISTINCT Status AS ID FROM FeeSchedule ORDER BY Status"
                strFieldValues = "Status" : dbfield = "Status" : b_AddBlank = 0
            Case "Expense Fee Schedule Status"
                strFieldValuesFilterStmt = "SELECT DISTINCT Status AS ID FROM FeeScheduleExp ORDER BY Status"
                strFieldValues = "Status" : dbfield = "Status" : b_AddBlank = 0

            ' Expense fee schedules follow the same Jet/other NULL handling and Active-or-NULL
            ' status filter as the time fee schedules above.
            Case "Expense Fee Schedule ID"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strFieldValuesFilterStmt = "SELECT FSExpID + ' |. ' + IIF(ISNULL(FSName),'',FSName) AS ID FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
                Else
                    strFieldValuesFilterStmt = "SELECT FSExpID + ' |. ' + ISNULL(FSName,'') AS ID FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID"
                End If
                strFieldValues = "FSExpID" : strFieldValuesDesc = "FSName" : dbfield = "ID" : sReportField = "Name" : b_AddBlank = True

            Case Session("Client_CustomLabel") & " Status"
                strFieldValuesFilterStmt = "SELECT DISTINCT Status AS ID FROM Client WHERE Status IS NOT NULL ORDER BY Status;"
                strFieldValues = "Status" : dbfield = "Status" : si_FieldLength = 0 : b_AddBlank = 0
            ' Unlike most query-backed fields, this one runs its query straight away into DBTable.
            ' That gives DBTable rows, so the result is bound to the drop-downs with Description
            ' as the text and JType as the value.
            Case "Journal Type"
                strFieldValuesFilterStmt = "SELECT DISTINCT Description,JType "
                strFieldValuesFilterStmt = strFieldValuesFilterStmt & "FROM  ProjectJournaltype ORDER BY Description"
                ' If this query returns no rows, DBTable stays empty. The same statement is then
                ' run again through the adapter below, and the field ends up in the text-box path.
                DBTable = gf_GetDataTable(Session("cnGlobal"),
                                          strFieldValuesFilterStmt,
                                          1,
                                          50,
                                          Session("MaximumRecords"),
                                          True)
                strFieldValues = "JType" : strFieldValuesDesc = "Description" : dbfield = "Journal Type" : si_FieldLength = 0 : b_AddBlank = 0
            Case Session("gs_Employee_CusLabels_0") & " Status"
                strFieldValuesFilterStmt = "SELECT DISTINCT Status AS ID FROM Employee WHERE Status IS NOT NULL ORDER BY Status;"
                strFieldValues = "Status" : dbfield = "Status" : si_FieldLength = 0 : b_AddBlank = 0

            Case Session("VNDRCustonLabel") & " Records"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = Session("VNDRCustonLabel") & " Records"
                si_FieldLength = 0 : b_AddBlank = 0

            ' Seven account labels share a three-part row: "ID |. Name |. Type". The order of the
            ' rows comes from gf_SetAccountOrderBy.
            Case "Account ID", "Debit Account", "Credit Account", "Deposit To Account", "Deposit From Account", "PL Cash Account ID", "PL Accrual Account ID"
                strFieldValuesFilterStmt = "SELECT AccountID + ' |. ' + AccountName + ' |. ' + AccountTypeName AS ID FROM AccountList" &
                    " INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID ORDER BY " & gf_SetAccountOrderBy(False) & ";"
                strFieldValues = "Account ID" : strFieldValuesDesc = "AccountName" : dbfield = "Account ID" : sReportField = "Account Name" : si_FieldLength = 0 : b_AddBlank = True
            ' As with Journal Type, the result fills DBTable directly. AccountTypeName is shown
            ' and AccountTypeID is the bound value.
            Case "Account Type"
                strFieldValuesFilterStmt = "SELECT DISTINCT AccountTypeName,AccountTypeID  "
                strFieldValuesFilterStmt = strFieldValuesFilterStmt & "FROM  AccountTypeList ORDER BY AccountTypeName"
                DBTable = gf_GetDataTable(Session("cnGlobal"),
                                          strFieldValuesFilterStmt,
                                          1,
                                          50,
                                          Session("MaximumRecords"),
                                          True)
                strFieldValues = "AccountTypeID" : strFieldValuesDesc = "AccountTypeName" : dbfield = "Account Type" : si_FieldLength = 0 : b_AddBlank = 0

            Case "Account Is Inactive"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Account Is Inactive"
                si_FieldLength = 0 : b_AddBlank = 0

            ' The label is built from the purchase order custom label. Its list is made up of the
            ' distinct non-NULL PO numbers.
            Case Session("PurchaseOrder_CustomLabel") & " Number"
                strFieldValuesFilterStmt = "SELECT DISTINCT PONumber AS ID FROM PurchaseOrder WHERE PONumber IS NOT NULL ORDER BY PONumber;"
                strFieldValues = "PONumber" : dbfield = Session("PurchaseOrder_CustomLabel") & " Number" : si_FieldLength = 0 : b_AddBlank = 0

            ' Vendors are the Employee rows with IsSub not 0. Because strFieldValues is
            ' "EmployeeID", they get the same "Current User" row that employees get.
            Case Session("VNDRCustonLabel") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strFieldValuesFilterStmt = "SELECT EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS ID FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
                Else
                    strFieldValuesFilterStmt = "SELECT EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS ID FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
                End If
                strFieldValues = "EmployeeID" : strFieldValuesDesc = "EmpLName" : dbfield = Session("VNDRCustonLabel") & " ID" : sReportField = "Last Name" : b_AddBlank = True

            ' Vendor bill numbers are listed as distinct, non-NULL values.
            Case Session("VNDRCustonLabel") & " Bill Number"
                strFieldValuesFilterStmt = "SELECT DISTINCT BillNumber AS ID FROM VendorBill WHERE BillNumber IS NOT NULL ORDER BY BillNumber;"
                strFieldValues = "BillNumber" : dbfield = Session("VNDRCustonLabel") & " Bill Number" : si_FieldLength = 0 : b_AddBlank = 0

            ' The late fee switch uses the -1 and 0 pair with dbfield "Show Late Fee Invoices".
            Case "Late Fee Invoices"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Show Late Fee Invoices"
                si_FieldLength = 0 : b_AddBlank = 0
            Case "Retainer Invoice Number"
                strFieldValuesFilterStmt = "SELECT DISTINCT TransactionInvNum AS ID FROM RetainerHistory WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                strFieldValues = "TransactionInvNum" : dbfield = "Retainer Invoice Number" : si_FieldLength = 0 : b_AddBlank = 0


            ' The entry type values are "0", "1", "2", "3" and "17". They are listed in this
            ' order, and the value for General does not follow on from the others.
            Case "To Do Entry Type"
                dtPriority.Columns.Add("EntryTypeText")
                dtPriority.Columns.Add("EntryTypeValue")
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Employees" : rowEntryType("EntryTypeValue") = "0" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Vendors" : rowEntryType("EntryTypeValue") = "1" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Clients" : rowEntryType("EntryTypeValue") = "2" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Projects" : rowEntryType("EntryTypeValue") = "3" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "General" : rowEntryType("EntryTypeValue") = "17" : dtPriority.Rows.Add(rowEntryType)
                strFieldValues = "EntryTypeValue" : strFieldValuesDesc = "EntryTypeText" : dbfield = "To Do Entry Type"
                si_FieldLength = 0 : b_AddBlank = 0

            ' This Priority list runs the other way from Allocation Priority: High is "0" and Low
            ' is "2".
            Case "Priority"
                dtPriority.Columns.Add("PriorityText")
                dtPriority.Columns.Add("PriorityValue")
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "High" : rowPriority("PriorityValue") = "0" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Medium" : rowPriority("PriorityValue") = "1" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Low" : rowPriority("PriorityValue") = "2" : dtPriority.Rows.Add(rowPriority)
                strFieldValues = "PriorityValue" : strFieldValuesDesc = "PriorityText" : dbfield = "Priority"
                si_FieldLength = 0 : b_AddBlank = 0

            ' Workflow entry types use the values 7, 8, 9, 11, 15 and 16, stored as strings and
            ' shown in the order they were added.
            Case "Work Flow Entry Type"
                dtPriority.Columns.Add("EntryTypeText")
                dtPriority.Columns.Add("EntryTypeValue")
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Expense Log" : rowEntryType("EntryTypeValue") = "7" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Time Entries" : rowEntryType("EntryTypeValue") = "8" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Invoices" : rowEntryType("EntryTypeValue") = "9" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "VendorBill" : rowEntryType("EntryTypeValue") = "11" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "Purchase Order" : rowEntryType("EntryTypeValue") = "15" : dtPriority.Rows.Add(rowEntryType)
                rowEntryType = dtPriority.NewRow : rowEntryType("EntryTypeText") = "PTO" : rowEntryType("EntryTypeValue") = "16" : dtPriority.Rows.Add(rowEntryType)
                strFieldValues = "EntryTypeValue" : strFieldValuesDesc = "EntryTypeText" : dbfield = "Work Flow Entry Type"
                si_FieldLength = 0 : b_AddBlank = 0

            ' Workflow actions number UnSubmit to UnApprove from "0" to "5".
            Case "Work Flow Action"
                dtPriority.Columns.Add("WFText")
                dtPriority.Columns.Add("WFValue")
                rowAction = dtPriority.NewRow : rowAction("WFText") = "UnSubmit" : rowAction("WFValue") = "0" : dtPriority.Rows.Add(rowAction)
                rowAction = dtPriority.NewRow : rowAction("WFText") = "Submit" : rowAction("WFValue") = "1" : dtPriority.Rows.Add(rowAction)
                rowAction = dtPriority.NewRow : rowAction("WFText") = "Approve" : rowAction("WFValue") = "2" : dtPriority.Rows.Add(rowAction)
                rowAction = dtPriority.NewRow : rowAction("WFText") = "Forward" : rowAction("WFValue") = "3" : dtPriority.Rows.Add(rowAction)
                rowAction = dtPriority.NewRow : rowAction("WFText") = "Reject" : rowAction("WFValue") = "4" : dtPriority.Rows.Add(rowAction)
                rowAction = dtPriority.NewRow : rowAction("WFText") = "UnApprove" : rowAction("WFValue") = "5" : dtPriority.Rows.Add(rowAction)
                strFieldValues = "WFValue" : strFieldValuesDesc = "WFText" : dbfield = "Work Flow Action"
                si_FieldLength = 0 : b_AddBlank = 0

            ' Action-by and workflow type are distinct non-NULL values taken from the WorkFlow
            ' table.
            Case "Work Flow Action By"
                strFieldValuesFilterStmt = "SELECT DISTINCT ActionBy AS ID FROM WorkFlow WHERE ActionBy IS NOT NULL ORDER BY ActionBy;"
                strFieldValues = "ActionBy" : dbfield = "Work Flow Action By" : si_FieldLength = 0 : b_AddBlank = 0
            Case "Work Flow Type"
                strFieldValuesFilterStmt = "SELECT DISTINCT WorkFlowType AS ID FROM WorkFlow WHERE WorkFlowType IS NOT NULL ORDER BY WorkFlowType;"
                strFieldValues = "WorkFlowType" : dbfield = "Work Flow Type" : si_FieldLength = 0 : b_AddBlank = 0
            ' Twenty-one transaction types are built in memory. The text of the first row comes
            ' from the CMainCheck session label.
            Case "Transaction Type"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = Session("CMainCheck") : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "EFT" : row("BoolDBvalue") = "1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Transfer" : row("BoolDBvalue") = "2" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Deposit" : row("BoolDBvalue") = "3" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "BillPay" : row("BoolDBvalue") = "4" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "GENJRNL" : row("BoolDBvalue") = "5" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Bill" : row("BoolDBvalue") = "6" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "BillCredit" : row("BoolDBvalue") = "7" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "CREDMEMO" : row("BoolDBvalue") = "8" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "CCCHARGE" : row("BoolDBvalue") = "9" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "CCCREDIT" : row("BoolDBvalue") = "10" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Discount" : row("BoolDBvalue") = "11" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Invoice" : row("BoolDBvalue") = "12" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "ITEMRCPT" : row("BoolDBvalue") = "13" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "LIABCHK" : row("BoolDBvalue") = "14" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "PAYCHK" : row("BoolDBvalue") = "15" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Payment" : row("BoolDBvalue") = "16" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "STMTCHG" : row("BoolDBvalue") = "17" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "RCPT" : row("BoolDBvalue") = "18" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "TAXPMT" : row("BoolDBvalue") = "19" : DBTable.Rows.Add(row)
                ' The drop-down lists rows in the order they were added, so MNLINV ("22") appears
                ' before OTHER ("21").
                row = DBTable.NewRow : row("BoolText") = "MNLINV" : row("BoolDBvalue") = "22" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "OTHER" : row("BoolDBvalue") = "21" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Transaction Type"
                si_FieldLength = 0 : b_AddBlank = 0
            ' References and payees come from APTransactionTable. The payee list also drops empty
            ' strings.
            Case "Reference"
                strFieldValuesFilterStmt = "SELECT DISTINCT Ref AS ID FROM APTransactionTable WHERE Ref IS NOT NULL ORDER BY Ref;"
                strFieldValues = "Ref" : dbfield = "Reference" : si_FieldLength = 0 : b_AddBlank = 0
            Case "Payee"
                strFieldValuesFilterStmt = "SELECT DISTINCT PayeeID AS ID FROM APTransactionTable WHERE PayeeID IS NOT NULL AND PayeeID  <> '' ORDER BY PayeeID;"
                strFieldValues = "PayeeID" : dbfield = "Payee" : si_FieldLength = 0 : b_AddBlank = 0
                'Checking Transaction Report Fields
            Case "Check Number"
                ' Check numbers come from CheckDetails as a distinct non-NULL list.
                strFieldValuesFilterStmt = "SELECT DISTINCT CheckNumber AS ID FROM CheckDetails WHERE CheckNumber IS NOT NULL ORDER BY CheckNumber;"
                strFieldValues = "CheckNumber" : dbfield = "Check Number" : si_FieldLength = 0 : b_AddBlank = 0
            ' The to-print flag uses the -1 and 0 pair.
            Case "To Print"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "To Print"
                si_FieldLength = 0 : b_AddBlank = 0
            Case "Depositor"
                strFieldValuesFilterStmt = "SELECT DISTINCT DepositorID AS ID FROM DepositDetails WHERE DepositorID IS NOT NULL ORDER BY DepositorID;"
                strFieldValues = "DepositorID" : dbfield = "Depositor" : si_FieldLength = 0 : b_AddBlank = 0
            ' The depositor and payee types are three rows whose text comes from the vendor,
            ' employee and client session labels, with values "0", "1" and "2". dbfield takes the
            ' drop-down's selected value.
            Case "Depositor Type", "Payee Type"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = Session("VNDRCustonLabel") : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = Session("gs_Employee_CusLabels_0") : row("BoolDBvalue") = "1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = Session("Client_CustomLabel") : row("BoolDBvalue") = "2" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = comboname.Text
                si_FieldLength = 0 : b_AddBlank = 0
            ' Reference and referral numbers are distinct values from TransactionTable with NULLs
            ' and empty strings removed.
            Case "Reference Number"
                strFieldValuesFilterStmt = "SELECT DISTINCT ReferenceNum AS ID FROM TransactionTable WHERE ReferenceNum IS NOT NULL AND ReferenceNum <> '' ORDER BY ReferenceNum;"
                strFieldValues = "ReferenceNum" : dbfield = "Reference Number" : si_FieldLength = 0 : b_AddBlank = 0

            Case "Referral Number"
                strFieldValuesFilterStmt = "SELECT DISTINCT RFNumber AS ID FROM TransactionTable WHERE RFNumber IS NOT NULL AND RFNumber <> '' ORDER BY RFNumber;"
                strFieldValues = "RFNumber" : dbfield = "Referral Number" : si_FieldLength = 0 : b_AddBlank = 0
            ' This label is composed from the fsSyncSoftware ViewState value rather than from
            ' session, so it only matches after the page has stored that value.
            Case Me.ViewState("fsSyncSoftware") & " " & "Synced"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Yes" : row("BoolDBvalue") = "-1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "No" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = Me.ViewState("fsSyncSoftware") & " " & "Synced"
                si_FieldLength = 0 : b_AddBlank = 0

            ' The to-do status and payment reference lists are distinct values with NULLs and
            ' empty strings removed.
            Case "To Do Status"
                strFieldValuesFilterStmt = "SELECT DISTINCT Status AS ID "
                strFieldValuesFilterStmt = strFieldValuesFilterStmt & "FROM ToDoTable WHERE Status IS NOT NULL AND Status  <> '' ORDER BY Status;"
                strFieldValues = "Status" : dbfield = "Status" : si_FieldLength = 0 : b_AddBlank = 0
            Case "Payment Reference"
                strFieldValuesFilterStmt = "SELECT DISTINCT PayRef AS ID "
                strFieldValuesFilterStmt = strFieldValuesFilterStmt & "FROM Payment WHERE PayRef IS NOT NULL AND PayRef  <> '' ORDER BY PayRef;"
                strFieldValues = "PayRef" : dbfield = "Pay Ref" : si_FieldLength = 0 : b_AddBlank = 0
            ' strOther is declared inside this Case block, so the later cases can each declare
            ' their own strOther without a clash. The five invoice custom labels map to the
            ' columns Other1 to Other5 of TransactionTable.
            Case "Invoice " & Session("gs_IR_CustLabel_1"), "Invoice " & Session("gs_IR_CustLabel_2"), "Invoice " & Session("gs_IR_CustLabel_3"), "Invoice " & Session("gs_IR_CustLabel_4"), "Invoice " & Session("gs_IR_CustLabel_5")
                Dim strOther As String = ""
                Select Case comboname.SelectedItem.Text
                    Case "Invoice " & Session("gs_IR_CustLabel_1") : strOther = "Other1"
                    Case "Invoice " & Session("gs_IR_CustLabel_2") : strOther = "Other2"
                    Case "Invoice " & Session("gs_IR_CustLabel_3") : strOther = "Other3"
                    Case "Invoice " & Session("gs_IR_CustLabel_4") : strOther = "Other4"
                    Case "Invoice " & Session("gs_IR_CustLabel_5") : strOther = "Other5"
                End Select
                strFieldValuesFilterStmt = "SELECT DISTINCT " & strOther & " AS ID FROM TransactionTable "
                strFieldValuesFilterStmt &= "WHERE (" & strOther & " IS NOT NULL) "
                strFieldValuesFilterStmt &= "AND (" & strOther & " <> '');"
                strFieldValues = strOther : dbfield = strOther : si_FieldLength = 0 : b_AddBlank = 0
            ' Twelve labels share this case. The six session-labelled fields read Other1 to Other6
            ' of TimeEntry, and the six fixed "Time Expense Custom n" labels read the
            ' table-qualified TimeExpense.Other1 to TimeExpense.Other6.
            Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_1"), Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_2"), Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_3"), Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_4"), Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_5"), Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_6"), "Time Expense Custom 1", "Time Expense Custom 2", "Time Expense Custom 3", "Time Expense Custom 4", "Time Expense Custom 5", "Time Expense Custom 6"
                Dim strOther As String = ""
                Dim strTable As String = ""
                Select Case comboname.SelectedItem.Text
                    Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_1")
                        strOther = "Other1"
                        strTable = "TimeEntry"
                    Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_2")
                        strOther = "Other2"
                        strTable = "TimeEntry"
                    Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_3")
                        strOther = "Other3"
                        strTable = "TimeEntry"
                    Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_4")
                        strOther = "Other4"
                        strTable = "TimeEntry"
                    Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_5")
                        strOther = "Other5"
                        strTable = "TimeEntry"
                    Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_6")
                        strOther = "Other6"
                        strTable = "TimeEntry"
                    Case "Time Expense Custom 1"
                        strOther = "TimeExpense.Other1"
                        strTable = "TimeExpense"
                    Case "Time Expense Custom 2"
                        strOther = "TimeExpense.Other2"
                        strTable = "TimeExpense"
                    Case "Time Expense Custom 3"
                        strOther = "TimeExpense.Other3"
                        strTable = "TimeExpense"
                    Case "Time Expense Custom 4"
                        strOther = "TimeExpense.Other4"
                        strTable = "TimeExpense"
                    Case "Time Expense Custom 5"
                        strOther = "TimeExpense.Other5"
                        strTable = "TimeExpense"
                    Case "Time Expense Custom 6"
                        strOther = "TimeExpense.Other6"
                        strTable = "TimeExpense"
                End Select
                ' Both the table and the column come from the inner Select. For "Time Expense
                ' Custom 2" the statement becomes a SELECT DISTINCT of TimeExpense.Other2 from
                ' TimeExpense, without NULLs or empty strings.
                strFieldValuesFilterStmt = "SELECT DISTINCT " & strOther & " AS ID FROM " & strTable & " "
                strFieldValuesFilterStmt &= "WHERE (" & strOther & " IS NOT NULL) "
                strFieldValuesFilterStmt &= "AND (" & strOther & " <> '');"
                strFieldValues = strOther : dbfield = strOther : si_FieldLength = 0 : b_AddBlank = 0

            ' Expense log custom fields 1 to 6 map to Other1 to Other6 of the ExpenseLog table.
            Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_1"), Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_2"), Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_3"), Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_4"), Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_5"), Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_6")
                Dim strOther As String = ""
                Select Case comboname.SelectedItem.Text
                    Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_1") : strOther = "Other1"
                    Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_2") : strOther = "Other2"
                    Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_3") : strOther = "Other3"
                    Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_4") : strOther = "Other4"
                    Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_5") : strOther = "Other5"
                    Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_6") : strOther = "Other6"
                End Select
                strFieldValuesFilterStmt = "SELECT DISTINCT " & strOther & " AS ID FROM ExpenseLog "
                strFieldValuesFilterStmt &= "WHERE (" & strOther & " IS NOT NULL) "
                strFieldValuesFilterStmt &= "AND (" & strOther & " <> '');"
                strFieldValues = strOther : dbfield = strOther : si_FieldLength = 0 : b_AddBlank = 0
            Case "Allocation Priority"
                dtPriority.Columns.Add("PriorityText")
                dtPriority.Columns.Add("PriorityValue")
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Urgent" : rowPriority("PriorityValue") = "100" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "High" : rowPriority("PriorityValue") = "80" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Medium" : rowPriority("PriorityValue") = "60" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "Low" : rowPriority("PriorityValue") = "40" : dtPriority.Rows.Add(rowPriority)
                rowPriority = dtPriority.NewRow : rowPriority("PriorityText") = "No Priority" : rowPriority("PriorityValue") = "0" : dtPriority.Rows.Add(rowPriority)
                strFieldValues = "PriorityValue" : strFieldValuesDesc = "PriorityText" : dbfield = "Priority"
                si_FieldLength = 0 : b_AddBlank = 0
            ' The class list has no DISTINCT and no NULL filter. It returns every ClassName,
            ' sorted.
            Case "Class"
                strFieldValuesFilterStmt = "SELECT ClassName AS ID FROM ClassList  ORDER BY ClassName;"
                strFieldValues = "ClassName" : dbfield = "Name" : b_AddBlank = 0
            ' The item type has three fixed rows with the values "0" to "2". dbfield takes the
            ' drop-down's selected value, as the depositor type does.
            Case Session("ELCustomLabel") & " Type", Session("EC_CustomLabel") & " Type"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = "Other Charge Item" : row("BoolDBvalue") = "0" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Inventory" : row("BoolDBvalue") = "1" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = "Non-Inventory" : row("BoolDBvalue") = "2" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = comboname.Text
                si_FieldLength = 0 : b_AddBlank = 0
            ' The time-expense type has two rows, "TE" and "EL", whose text comes from the time
            ' and expense session labels.
            Case "Time Expense Type"
                DBTable.Columns.Add("BoolText")
                DBTable.Columns.Add("BoolDBvalue")
                row = DBTable.NewRow : row("BoolText") = Session("TECustomLabel") : row("BoolDBvalue") = "TE" : DBTable.Rows.Add(row)
                row = DBTable.NewRow : row("BoolText") = Session("ELCustomLabel") : row("BoolDBvalue") = "EL" : DBTable.Rows.Add(row)
                strFieldValues = "BoolDBvalue" : strFieldValuesDesc = "BoolText" : dbfield = "Billable"
                si_FieldLength = 0 : b_AddBlank = 0
        End Select

        ' assign the combo to server controls
        cmbFrom = Nothing
        ' Every row-control variable is cleared so that only the controls of the row selected
        ' below are touched.
        cmbTo = Nothing
        optList = Nothing
        optDisc = Nothing
        txtDisc = Nothing
        bttnListFrom = Nothing
        chk = Nothing
        txtfrom = Nothing
        txtTo = Nothing
        ImageBttn = Nothing
        ImageBttn2 = Nothing

        ' The drop-down's ID, in upper case, picks the row: CMBFIELD3 to CMBFIELD8 become rows 1
        ' to 6. Any other ID leaves these variables Nothing, so the first use further down throws
        ' and the error label ends the method.
        Select Case comboname.ID.ToUpper
            Case "CMBFIELD3"
                cmbFrom = cmbFrom3 : cmbTo = cmbTo3 : optList = OptRange1
                optDisc = OptDiscrete1 : txtDisc = txtDiscrete1 : bttnListFrom = btnSelectItems1 : chk = chk3
                ' The row number is passed as text, "1" to "6", matching the numbering used for
                ' the session key further down.
                fp_RemoveDataTbl("1")
                txtfrom = TxtFrom1
                txtTo = TxtTo1
                ImageBttn = ImgListFrom1
                ImageBttn2 = ImgListTo1

            Case "CMBFIELD4"
                cmbFrom = cmbFrom4 : cmbTo = cmbTo4 : optList = OptRange2
                optDisc = OptDiscrete2 : txtDisc = txtDiscrete2 : bttnListFrom = btnSelectItems2 : chk = chk4
                fp_RemoveDataTbl("2")
                txtfrom = TxtFrom2
                txtTo = TxtTo2
                ImageBttn = ImgListFrom2
                ImageBttn2 = ImgListTo2
            Case "CMBFIELD5"
                cmbFrom = cmbFrom5 : cmbTo = cmbTo5 : optList = OptRange3
                optDisc = OptDiscrete3 : txtDisc = txtDiscrete3 : bttnListFrom = btnSelectItems3 : chk = chk5
                fp_RemoveDataTbl("3")
                txtfrom = TxtFrom3
                txtTo = TxtTo3
                ImageBttn = ImgListFrom3
                ImageBttn2 = ImgListTo3
            Case "CMBFIELD6"
                cmbFrom = cmbFrom6 : cmbTo = cmbTo6 : optList = OptRange4
                optDisc = OptDiscrete4 : txtDisc = txtDiscrete4 : bttnListFrom = btnSelectItems4 : chk = chk6
                fp_RemoveDataTbl("4")
                txtfrom = TxtFrom4
                txtTo = TxtTo4
                ImageBttn = ImgListFrom4
                ImageBttn2 = ImgListTo4
            Case "CMBFIELD7"
                ' Rows 5 and 6 have no range drop-downs on the page: their group fields are typed in
                ' the text boxes. Lists of their own, never shown, keep row 4's drop-downs untouched.
                cmbFrom = New DropDownList : cmbTo = New DropDownList : optList = OptRange5
                optDisc = OptDiscrete5 : txtDisc = txtDiscrete5 : bttnListFrom = btnSelectItems5 : chk = chk7
                fp_RemoveDataTbl("5")
                txtfrom = TxtFrom5
                txtTo = TxtTo5
                ImageBttn = ImgListFrom5
                ImageBttn2 = ImgListTo5
            Case "CMBFIELD8"
                cmbFrom = New DropDownList : cmbTo = New DropDownList : optList = OptRange6
                optDisc = OptDiscrete6 : txtDisc = txtDiscrete6 : bttnListFrom = btnSelectItems6 : chk = chk8
                fp_RemoveDataTbl("6")
                txtfrom = TxtFrom6
                txtTo = TxtTo6
                ImageBttn = ImgListFrom6
                ImageBttn2 = ImgListTo6
        End Select

        ' first assign to server controls the values common to all report fields
        cmbFrom.Enabled = True
        ' These resets apply to every field: range mode is on, discrete mode is off, the discrete
        ' text is reset to "Select Items" and disabled, and the select button is disabled.
        cmbTo.Enabled = True
        optList.Checked = True
        optDisc.Checked = False
        txtDisc.Text = "Select Items" : txtDisc.Enabled = False
        bttnListFrom.Enabled = False
        ' Rows 3, 4, 7 and 8 were already ticked at the top whatever txtpnl holds, so this test
        ' only changes the outcome for cmbField5 and cmbField6.
        If txtpnl.Value <> 2 Then chk.Checked = True
        txtfrom.Text = Nothing : txtTo.Text = Nothing
        ' The grid panel is hidden through an inline display:none style. The From and To text
        ' boxes are cleared so that no value typed for the previous field is left behind.
        pnlgrid.Style.Add("display", "none")

        ' A fresh table is created, and then the list that was built is chosen. dtPriority wins
        ' over DBTable, and the database is queried only when both are empty.
        tblReport = New DataTable
        ' When no case matched the field text, the statement is Nothing. The adapter's Fill then
        ' throws, and the method ends through the error label after the row's controls have
        ' already been reset.
        If dtPriority.Rows.Count > 0 Then
            tblReport = dtPriority
        ElseIf DBTable.Rows.Count > 0 Then
            tblReport = DBTable
        Else
            ' fill the adapter
            Adapter = New OleDbDataAdapter(strFieldValuesFilterStmt, CType(Session("cnGlobal"), OleDbConnection))
            ' fill the data table
            Adapter.Fill(tblReport)
            ' empty the adapter
            Adapter.Dispose()
        End If

        ' Bind all the server control to the data table
        ' Note: A strange thing happens when values are bound to combo's and one combo 
        '       is blank. When a non-blank value such as A/PImportHistory is opened, then 
        '       A/PReportHistory combo displays a blank value, although A/TReportHistory 
        '       was previously retrieved. If we set A/PImportHistory then A/TReportHistory 
        '       is acurate. Time is probably an issue 
        '       This is only an issue with Account Account ID. 
        cmbFrom.DataSource = Nothing
        ' Both drop-downs are detached from their old source and their selection is cleared before
        ' the new list is bound, so nothing from the previous field's items is carried over.
        cmbTo.DataSource = Nothing

        cmbFrom.SelectedValue = Nothing
        cmbTo.SelectedValue = Nothing

        ' The presence of a fixed list (or a directly queried Journal Type or Account Type list)
        ' picks drop-down mode. Each drop-down shows strFieldValuesDesc and submits
        ' strFieldValues, for example BoolText and BoolDBvalue.
        If dtPriority.Rows.Count > 0 Or DBTable.Rows.Count > 0 Then
            cmbFrom.DataTextField = strFieldValuesDesc : cmbFrom.DataValueField = strFieldValues
            cmbTo.DataTextField = strFieldValuesDesc : cmbTo.DataValueField = strFieldValues
            txtfrom.Visible = False : txtTo.Visible = False
            cmbFrom.Visible = True : cmbTo.Visible = True
            ImageBttn.Visible = False
            ImageBttn2.Visible = False

            ' bComboData carries this decision down to both the binding step and the text-box
            ' step, so the two modes are never set up together.
            bComboData = True

        Else
            ' Query-backed fields use free-text From and To boxes, with their list images shown
            ' and enabled. The script calls for those images are attached at the end.
            cmbFrom.Visible = False : cmbTo.Visible = False
            txtfrom.Visible = True : txtTo.Visible = True
            ImageBttn.Visible = True
            ImageBttn2.Visible = True
            bComboData = False

            ImageBttn.Enabled = True
            ImageBttn2.Enabled = True
            txtfrom.Enabled = True : txtTo.Enabled = True
        End If

        'Add Current User to drop down list
        If strFieldValues = "EmployeeID" AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' Only employee and vendor lists, where strFieldValues is "EmployeeID", get an extra
            ' row. Its first column, which is the ID column of those queries, holds "Current
            ' User". SUPERVISOR gets no such row.
            rowAtt = tblReport.NewRow
            rowAtt.Item(0) = "Current User"
            tblReport.Rows.Add(rowAtt)
        End If

        ' The From and To drop-downs are bound to the same table object, so both offer identical
        ' items in the same order.
        If bComboData = True Then

            cmbFrom.DataSource = tblReport
            cmbFrom.DataBind()

            cmbTo.DataSource = tblReport
            cmbTo.DataBind()

        End If

        ' textbox developed using Jquery Autocomplete plugin

        If Not bComboData Then

            ' The row number is the last character of the drop-down's ID minus 2. With Option
            ' Strict Off the string is converted for the subtraction, so "cmbField5" gives "5",
            ' then 3, and the key becomes FilterComboTableAjax3.
            dbfield = comboname.ID.Substring(comboname.ID.Length - 1, 1)
            dbfield = dbfield - 2
            ' The row's entry is cleared first, so if the query below fails the row is left with
            ' no table rather than the previous field's one.
            Session("FilterComboTableAjax" & dbfield) = Nothing

            ' The same statement that filled tblReport is run again through gf_GetDataTable, and
            ' this result is the one kept in session.
            Dim table2 As DataTable

            ' Fill the data table.
            table2 = gf_GetDataTable(Session("CnGlobal"),
                                         strFieldValuesFilterStmt,
                                         1,
                                         50,
                                         Session("MaximumRecords"),
                                         True)

            'Add Current User to dropdown
            If strFieldValues = "EmployeeID" AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The "Current User" row is added again, to the session copy of the list, for
                ' employee and vendor lists of users other than SUPERVISOR.
                rowAtt = table2.NewRow
                rowAtt.Item(0) = "Current User"
                table2.Rows.Add(rowAtt)
            End If

            ' The result is stored under this row's key only, so each of the six rows keeps its
            ' own list.
            Session("FilterComboTableAjax" & dbfield) = table2

            ' For rows 5 and 6 the selected value is split on "^" and only the part before the
            ' first "^" is passed on. The other rows pass the whole value.
            If comboname.ID = "cmbField7" Or comboname.ID = "cmbField8" Then

                Dim SQL As String = comboname.Text
                Dim sList As String() = SQL.Split("^")
                Dim FieldNumber As String = sList(0)

                sReportField = gf_GetReportFieldAjaxName(FieldNumber)
            Else
                sReportField = gf_GetReportFieldAjaxName(comboname.Text)
            End If

            ' Each list image opens a call to GetFullList naming the report field, the
            ' skip-control flag and the text box that should receive the value. The From image
            ' targets TxtFromN and the To image targets TxtToN, and both use the divFullList
            ' element.
            ImageBttn.Attributes.Add("onclick", "javascript:GetFullList('txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & sReportField & "&reqtextbxName=" & txtfrom.ID & "&flts=false','divFullList','" & txtfrom.ID & "',false);")
            ImageBttn2.Attributes.Add("onclick", "javascript:GetFullList('txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & sReportField & "&reqtextbxName=" & txtTo.ID & "&flts=false','divFullList','" & txtTo.ID & "',false);")

        End If

        ' Normal completion leaves here, so the error label below is reached only through On
        ' Error.
        Exit Sub
        '------------------------------------------------------------------------------
err_FillCombos:

    End Sub
End Class
