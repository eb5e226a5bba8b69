Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Math

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System
Imports System.Web
Imports System.Web.UI.ScriptControl
Imports System.Web.UI.ScriptManager
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic

Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds the SQL that lists the pickable values for one report filter field, named by the
    ''' caption in pCombo, and returns that SQL with three pieces of metadata in a string array.
    ''' Captions are matched in a single Select Case against fixed text and against captions
    ''' assembled from Session label settings, so one field can be reached under several
    ''' user-defined names. Each query ends with the same four trailing columns: Sel fixed at 0,
    ''' ComboOrder spliced from pComboOrder, and the CustomValues and IsNumericValue flags, which
    ''' are also returned in slots 2 and 3. The Jet provider gets IIF, Switch and ISNULL, while
    ''' other providers get CASE and IS NULL, and both produce the same column layout. When employee
    ''' control applies to the current user, several ID lists are narrowed by an inner join on
    ''' EmployeeControl.
    ''' </summary>
    Private Function fp_SetSQL(ByVal pCombo As String, Optional ByVal pComboOrder As String = "") As String()
        ' Each matched case assigns this with = and then appends with +=, so a case fully replaces
        ' the text. If no case matches the caption, the string is returned as it was initialized.
        Dim ls_MStrSQL As String = ""
        ' Only the Activity ID, Client ID, Employee ID, expense-log ID and Project ID cases set a
        ' table name here. The Activity and expense-log restricted branches also splice it into
        ' their FROM clause, so it must be assigned before those lines run. The value is returned
        ' in slot 1 and keeps its initial value for every other case.
        Dim ls_EntryTable As String = ""
        ' An upper bound of 4 gives five slots, 0 through 4. Slots 0 to 3 are filled at the end,
        ' and slot 4 is left as Nothing. The integer flags are converted to text when stored, so
        ' -1 becomes "-1".
        Dim ls_Return(4) As String
        ' Starts at 0. It is set to -1 in cases where the first column is a translated label, such
        ' as 'Yes (...)' or 'Approved', rather than the raw stored value. It must be set before
        ' that case's SQL lines run, because its current value is spliced into the text as a
        ' literal.
        Dim li_CustomValues As Integer
        ' Chooses the SQL dialect for cases that translate coded values. When it is True, the case
        ' builds IIF, Switch and ISNULL expressions. When it is False, the case builds CASE ...
        ' WHEN expressions and uses IS NOT NULL.
        Dim lb_IsJet As Boolean = False
        ' Starts at 0. It is set to -1 where the case treats the raw value column as numeric, such
        ' as ActivityBillable, ExpType or ApprovalStatus. It stays 0 in cases whose raw value is
        ' compared as text, such as ELBilled against 'P', TEBillStatus against 'P', DataTbl
        ' against 'TE' and PayMethod against '1'.
        Dim li_IsNumericValue As Integer
        ' The provider name is compared after ToUpper, so "Jet", "jet" and "JET" all select the
        ' Jet dialect. This line runs before the Try block. If the session has no gs_DataProvider
        ' entry, the exception from ToString reaches the caller instead of being absorbed by the
        ' Catch below.
        If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
            lb_IsJet = True
        End If
        ' The bare Catch below absorbs any exception raised while the SQL is built, for example
        ' ToString on a missing gs_UserID. The function then reaches its end without a Return, so
        ' the caller receives Nothing rather than an array. Callers need to test for Nothing
        ' before indexing the result.
        Try
            ' Cases are tried top to bottom and the first match wins. Session-based case
            ' expressions are evaluated at call time, and a Session entry that is Nothing
            ' concatenates as an empty string. Example: with Activity_CustomLabel set to "Task",
            ' the second case matches "Task ID". If two labels produce the same caption, only the
            ' earlier case can ever be reached.
            Select Case pCombo
                ' Lists activity and expense IDs together as one set. The Activity and Expense
                ' tables are merged through a UNION inside a derived table named TimeExpenseID.
                Case "Time Expense Item"
                    ' This three-part test recurs for each restricted list: employee control is
                    ' not skipped, security is on, and the user ID upper-cased is not SUPERVISOR.
                    ' Because the test uses And rather than AndAlso, all three parts are
                    ' evaluated. gs_UserID.ToString therefore runs even when employee control is
                    ' skipped.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' DISTINCT collapses repeats produced by the union and the join. For
                        ' example, an activity with two EmployeeControl rows for the same user
                        ' appears once in the list.
                        ls_MStrSQL = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID ,TimeExpenseID.Description "
                        ' Neither flag is set on this path, so the splice reads 0 for both. With
                        ' pComboOrder "2", this line appends ",0 As Sel, 2 as ComboOrder, 0 as
                        ' CustomValues, 0 as IsNumericValue ". pComboOrder goes in verbatim, so
                        ' the caller must pass text that is valid as a SQL expression.
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ' Each half of the UNION renames its columns to ActivityID, Description,
                        ' InActive, EctrID and EctrType. The outer query can then filter and
                        ' select them by one set of names regardless of which table a row came
                        ' from.
                        ls_MStrSQL += " FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Activity "
                        ls_MStrSQL += " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        ' The Expense half places ExpID in the ActivityID position. An activity
                        ' and an expense with the same ID and description would therefore merge
                        ' into one row under the UNION.
                        ls_MStrSQL += " UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Expense "
                        ls_MStrSQL += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID) "
                        ' The filter keeps rows tied to the current user with EctrType 2 or 3.
                        ' These are the same control types that the Activity and Expense ID lists
                        ' below use individually. Single quotes in the user ID are doubled, so an
                        ' ID like AB'C is written as 'AB''C' inside the literal.
                        ls_MStrSQL += " TimeExpenseID WHERE Inactive=0 AND EctrID='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (EctrType=2 OR EctrType=3 )"

                    Else
                        ' The unrestricted form is the same union without the EmployeeControl
                        ' joins. It filters only on Inactive=0 and sets no ORDER BY, so the row
                        ' order is whatever the provider returns.
                        ls_MStrSQL = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID ,TimeExpenseID.Description"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive FROM Activity "
                        ls_MStrSQL += "UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive FROM Expense) TimeExpenseID "
                        ls_MStrSQL += "WHERE Inactive=0 "
                    End If
                ' Matches either "<Activity label> ID" or "<TE label> <Activity label> ID".
                ' Example: with labels "Task" and "Time", the captions "Task ID" and "Time Task
                ' ID" both reach this list.
                Case Session("Activity_CustomLabel") & " ID", Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " " & "ID"
                    ' Returned in slot 1 as the entry table. It is also used just below as the
                    ' FROM target of the restricted query.
                    ls_EntryTable = "Activity"
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' The restricted list joins EmployeeControl with ControlType=2 for the
                        ' current user. It keeps rows whose isInActive is 0 or NULL.
                        ls_MStrSQL = "SELECT ActivityID AS [Activity ID], ActivityDescription AS [Activity Description]"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM " & ls_EntryTable & " "
                        ls_MStrSQL += " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        ls_MStrSQL += " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                        ls_MStrSQL += " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_MStrSQL += " ORDER BY ActivityID "
                    Else
                        ' The unrestricted list keeps only isInActive=0. An activity whose
                        ' isInActive is NULL therefore appears in the restricted list but not in
                        ' this one.
                        ls_MStrSQL = "SELECT ActivityID AS [Activity ID], ActivityDescription AS [Activity Description]"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM Activity WHERE isInActive=0 ORDER BY ActivityID;"
                    End If
                ' Returns a readable label followed by the raw ActivityBillable value, and both
                ' flags are set to -1. Example: -1 becomes 'Yes (Billable Activities Only)' and 0
                ' becomes 'No (Non-Billable Activities Only)'. Because DISTINCT covers both
                ' columns, each distinct raw value gives its own row.
                Case Session("Activity_CustomLabel") & " Billable"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    ' Both dialect branches select the same aliases and columns in the same order.
                    ' Callers therefore receive one layout whichever provider is in use.
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ActivityBillable=-1,'Yes (Billable Activities Only)','No (Non-Billable Activities Only)') AS [Activity Is Billable],ActivityBillable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"
                    Else
                        ' A CASE on a value sends NULL to the ELSE arm. A NULL ActivityBillable
                        ' therefore gets the 'No' label here.
                        ls_MStrSQL = "SELECT DISTINCT CASE ActivityBillable WHEN -1 THEN 'Yes (Billable Activities Only)' ELSE 'No (Non-Billable Activities Only)' END AS [Activity Is Billable],ActivityBillable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"
                    End If
                ' A plain ID and description list from ActivityGroup. Neither flag is set, so the
                ' raw values are shown.
                Case Session("Activity_CustomLabel") & " Group"
                    ls_MStrSQL = "SELECT AGID AS [Activity Group ID], AGDesc AS Description"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM ActivityGroup ORDER BY AGID;"

                ' Reached by the Budget label caption and by the project-prefixed Budget caption.
                ' Both list every Budget row ordered by BudgetID.
                Case Session("Budget_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"
                    ls_MStrSQL = "SELECT BudgetID AS [Budget ID], BudgetGroupDesc AS Description"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Budget ORDER BY BudgetID;"
                ' Three captions share this list: the plain client ID, the payment one and the
                ' project-prefixed one. It sets the entry table to Client and applies no
                ' employee-control filter.
                Case Session("Client_CustomLabel") & " ID", "Payment " & Session("Client_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
                    ls_EntryTable = "Client"
                    ls_MStrSQL = "SELECT ClientID AS [Client ID], ClientCompany AS [Client Company]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Client ORDER BY ClientID;"
                ' DISTINCT zip codes. Both NULL and empty strings are excluded, so a blank zip
                ' never becomes a choice.
                Case Session("Client_CustomLabel") & " Zip Code"
                    ls_MStrSQL = "SELECT DISTINCT ClientZip AS [Client Zip Code]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"
                ' A plain ID and name list from ClientGroup, ordered by CGID.
                Case Session("Client_CustomLabel") & " Group"
                    ls_MStrSQL = "SELECT CGID AS [Client Group ID], CGName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM ClientGroup ORDER BY CGID;"

                ' Eleven captions reach this one employee list, among them the manager captions
                ' for projects, clients and employees and the PL and allocation employee IDs. None
                ' of them apply the EmployeeControl restriction.
                Case Session("gs_Employee_CusLabels_0") & " ID", Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Manager", Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID", Session("Client_CustomLabel") & " Manager", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Employee_CusLabels_0") & " Manager", "PL Cash " & Session("gs_Employee_CusLabels_0") & " ID", "PL Accrual " & Session("gs_Employee_CusLabels_0") & " ID", "Allocation " & Session("gs_Employee_CusLabels_0") & " ID"
                    ls_EntryTable = "Employee"
                    ls_MStrSQL = "SELECT EmployeeID AS [Employee ID], EmpLName AS [Last Name]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Employee ORDER BY EmployeeID;"
                Case Session("gs_Employee_CusLabels_0") & " Department"
                    ' Both flags are written here as the literal 0 rather than from the variables.
                    ' Nothing has changed the variables on this path, so slots 2 and 3 still
                    ' return "0" and agree with the SQL.
                    ls_MStrSQL = "SELECT DISTINCT EmpDepartment AS [Employee Department]," & "0 As Sel, " & pComboOrder & " as ComboOrder, " & 0 & " as CustomValues, " & 0 & " as IsNumericValue FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"
                Case Session("gs_Employee_CusLabels_0") & " Title"
                    ' DISTINCT titles. Only NULL is excluded here, so an empty-string title, if
                    ' stored, becomes a choice, unlike the zip code list.
                    ls_MStrSQL = "SELECT DISTINCT EmpTitle AS [Employee Title]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"
                Case Session("gs_Employee_CusLabels_0") & " Group"
                    ' A plain ID and name list from EmployeeGroup. This list has no vendor filter,
                    ' unlike the vendor group case further down.
                    ls_MStrSQL = "SELECT EGID AS [Employee Group ID], EGName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM EmployeeGroup ORDER BY EGID;"
                ' Matches the expense label ID or the expense-log-prefixed expense label ID. This
                ' case does not set the entry table, so slot 1 is returned as initialized, unlike
                ' the expense-log ID case below.
                Case Session("EC_CustomLabel") & " ID", Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' The restricted list joins EmployeeControl with ControlType=3. It keeps
                        ' expenses whose isInActive is 0 or NULL.
                        ls_MStrSQL = "SELECT ExpID AS [Expense ID], ExpDescription As Description"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense "
                        ls_MStrSQL += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        ls_MStrSQL += " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                        ls_MStrSQL += " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_MStrSQL += " ORDER BY ExpID "
                    Else
                        ' The unrestricted list has no inactive filter, so inactive expenses are
                        ' included here.
                        ls_MStrSQL = "SELECT ExpID AS [Expense ID], ExpDescription AS Description"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense ORDER BY ExpID;"
                    End If
                ' A plain ID and name list from ExpenseGroup, ordered by XGID.
                Case Session("EC_CustomLabel") & " Group"
                    ls_MStrSQL = "SELECT XGID AS [Expense Group ID], XGName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM ExpenseGroup ORDER BY XGID;"
                ' Reads ELBillable from ExpenseLog with no inactive or NULL filter. A NULL row
                ' therefore shows the 'No' label next to a NULL raw value.
                Case Session("ELCustomLabel") & " Billable"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ELBillable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY ELBillable;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ELBillable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY ELBillable;"

                    End If

                ' DISTINCT class names from ClassList. Both flags are written as literal 0, which
                ' matches the still-unchanged variables.
                Case "Class"
                    ls_MStrSQL = "SELECT DISTINCT ClassName AS [Class Name]," & "0 As Sel, " & pComboOrder & " as ComboOrder, " & 0 & " as CustomValues, " & 0 & " as IsNumericValue FROM ClassList   ORDER BY ClassName;"
                ' ELBilled is a text code: 'P' maps to 'Yes (Billed...)' and any other non-NULL
                ' code maps to 'No (Un-billed...)'. Only CustomValues is set, so IsNumericValue
                ' stays 0. The descending order places 'P' ahead of any code that sorts before it.
                Case Session("ELCustomLabel") & " Billed"
                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ' Jet uses the ISNULL function with NOT to drop NULLs. The other branch
                        ' expresses the same test as IS NOT NULL.
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELBilled='P','Yes (Billed Expenses Only)','No (Un-billed Expenses Only)') AS [Expense Items Billed],ELBilled"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE NOT ISNULL(ELBilled) ORDER BY ELBilled Desc;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELBilled WHEN 'P' THEN 'Yes (Billed Expenses Only)' ELSE 'No (Un-billed Expenses Only)' END AS [Expense Items_Billed],ELBilled"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE ELBilled IS NOT NULL ORDER BY ELBilled Desc;"
                    End If
                ' DataTbl 'TE' is labelled with the TE label and every other value with the EL
                ' label. Only CustomValues is set because DataTbl is compared as text.
                Case "Time Expense Type"
                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ' Appending "" turns a Nothing label into an empty string before Replace
                        ' runs. Doubling quotes keeps a label like Expense's valid inside the
                        ' literal as 'Expense''s'. No ORDER BY is applied.
                        ls_MStrSQL = "SELECT DISTINCT IIF(DataTbl='TE','" & (Session("TECustomLabel") & "").Replace("'", "''") & "','" & (Session("ELCustomLabel") & "").Replace("'", "''") & "') AS [Time Expense Type],Datatbl"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE  WHEN DataTbl='TE' THEN '" & (Session("TECustomLabel") & "").Replace("'", "''") & "' ELSE '" & (Session("ELCustomLabel") & "").Replace("'", "''") & "' END AS [Time Expense Type],Datatbl"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense;"
                    End If
                ' Labels ExpenseLog types with nested tests: 0 is 'Other Charge', 1 is 'Inventory'
                ' and anything else is 'Non-Inventory', so ExpType 2 shows as 'Non-Inventory'. The
                ' column alias is the EL label followed by " Type", so "Expense" gives [Expense
                ' Type].
                Case Session("ELCustomLabel") & " Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ExpType=0,'Other Charge',IIF(ExpType=1, 'Inventory' ,'Non-Inventory')) AS [" & Session("ELCustomLabel") & " Type],ExpType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE ExpType IS NOT NULL   Order by ExpType;"
                    Else
                        ' The inner CASE handles 1 and the outer ELSE falls to it. Any value other
                        ' than 0 and 1 therefore ends as 'Non-Inventory'.
                        ls_MStrSQL = "SELECT DISTINCT CASE  WHEN ExpType= 0 THEN 'Other Charge' ELSE  CASE WHEN ExpType=1 THEN 'Inventory' ELSE 'Non-Inventory' END END  AS  [" & Session("ELCustomLabel") & " Type],ExpType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE ExpType IS NOT NULL  Order By ExpType ;"
                    End If
                ' Uses the same type mapping as the expense-log version but reads the Expense
                ' table without a NULL filter. A NULL ExpType fails both tests and is labelled
                ' 'Non-Inventory' next to a NULL raw value.
                Case Session("EC_CustomLabel") & " Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ExpType=0,'Other Charge',IIF(ExpType=1, 'Inventory' ,'Non-Inventory')) AS [" & Session("EC_CustomLabel") & " Type],ExpType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense Order by ExpType;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE  WHEN ExpType =0 THEN 'Other Charge' ELSE  CASE WHEN ExpType=1 THEN 'Inventory' ELSE 'Non-Inventory' END END AS [" & Session("EC_CustomLabel") & " Type],ExpType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense  Order By ExpType ;"
                    End If
                ' The expense-log ID list sets the entry table to Expense. Its restricted branch
                ' uses that table name in FROM with ControlType=3, matching the expense label ID
                ' case above.
                Case Session("ELCustomLabel") & " ID"
                    ls_EntryTable = "Expense"
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ls_MStrSQL = "SELECT ExpID AS [Expense ID], ExpDescription AS Description"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM " & ls_EntryTable & " "
                        ls_MStrSQL += " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        ls_MStrSQL += " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                        ls_MStrSQL += " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_MStrSQL += " ORDER BY ExpID "
                    Else
                        ls_MStrSQL = "SELECT ExpID AS [Expense ID], ExpDescription AS Description"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM Expense ORDER BY ExpID;"
                    End If
                ' Matches the fixed caption "Exp Log Flag 1" or the EL label joined to the Flag1
                ' label. ELFlag1 -1 shows 'Yes (Flag1 Checked)' and every other non-NULL value
                ' shows 'No (Flag1 Unchecked)'.
                Case "Exp Log Flag 1", (Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1"))
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],ELFlag1"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog  WHERE ELFlag1 IS NOT NULL ORDER BY ELFlag1;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],ELFlag1"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog  WHERE ELFlag1 IS NOT NULL ORDER BY ELFlag1;"
                    End If
                ' Same pattern for ELFlag2, reached only through the EL label joined to the Flag2
                ' label. NULL values are excluded.
                Case (Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2"))
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],ELFlag2"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog  WHERE ELFlag2 IS NOT NULL ORDER BY ELFlag2;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],ELFlag2"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog  WHERE ELFlag2 IS NOT NULL ORDER BY ELFlag2;"
                    End If
                ' Same pattern for ELFlag3, reached only through the EL label joined to the Flag3
                ' label.
                Case (Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3"))
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],ELFlag3"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog  WHERE ELFlag3 IS NOT NULL ORDER BY ELFlag3;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],ELFlag3"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE ELFlag3 IS NOT NULL ORDER BY ELFlag3;"
                    End If
                ' The Approved caption reads ELPosted: -1 is labelled as approved and other values
                ' as unapproved. There is no NULL filter, so a NULL ELPosted gets the unapproved
                ' label.
                Case Session("ELCustomLabel") & " Approved"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELPosted=-1,'Yes (Approved Expenses Only)','No (Unapproved Expenses Only)') AS [Expense Is Posted],ELPosted"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY ELPosted;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELPosted WHEN -1 THEN 'Yes (Approved Expenses Only)' ELSE 'No (Unapproved Expenses Only)' END AS [Expense Is Posted],ELPosted"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY ELPosted;"
                    End If
                ' Fourteen captions share this project list, including the journal, budget,
                ' purchase-order, PL and allocation project IDs. The entry table is set to Project
                ' in every case.
                Case Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID", Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "Transaction " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID (PC)", "Time Expense " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "PL Cash " & Session("gs_Project_CusLabels_0") & " ID", "PL Accrual " & Session("gs_Project_CusLabels_0") & " ID", "Budget " & Session("gs_Project_CusLabels_0") & " ID", "Budget_1 " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " Detail " & Session("gs_Project_CusLabels_0") & " ID", "Allocation " & Session("gs_Project_CusLabels_0") & " ID"
                    ls_EntryTable = "Project"
                    ' The restricted list joins EmployeeControl with ControlType=1 for the current
                    ' user. Unlike the unrestricted branch, it applies no ORDER BY.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ls_MStrSQL = "SELECT ProjectID AS [Project ID], ProjectName AS [Project Name]"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM " & ls_EntryTable & " "
                        ls_MStrSQL += "INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                        ls_MStrSQL += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=1) "
                    Else
                        ' The unrestricted list returns every project ordered by ProjectID, with
                        ' no inactive or status filter.
                        ls_MStrSQL = "SELECT ProjectID AS [Project ID], ProjectName AS [Project Name]"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Project ORDER BY ProjectID;"
                    End If
                ' Lists parent projects with their names. Project is joined to a copy of itself,
                ' aliased Q, on ParentProjectID = Q.ProjectID, so the name comes from the parent
                ' row.
                Case "Parent " & Session("gs_Project_CusLabels_0") & " ID"
                    ls_MStrSQL = "Select DISTINCT ParentProjectID AS [Parent Project ID],Q.ProjectName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ' Only child rows whose ProjectIsPhase is NULL or 0 contribute parents.
                    ' DISTINCT then collapses a parent that is referenced by several children into
                    ' one row.
                    ls_MStrSQL += " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NULL OR ProjectIsPhase = 0 ;"
                ' Reached by "Fee Schedule ID" or the project-prefixed fee schedule caption.
                ' Schedules with a NULL status or the status 'Active' are listed.
                Case "Fee Schedule ID", Session("gs_Project_CusLabels_0") & " Fee Schedule"
                    ls_MStrSQL = "SELECT FSID AS [Fee Schedule ID], FSName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                ' Selects PayID and ClientID without aliases, so the column headers are the raw
                ' column names.
                Case "Payment ID"
                    ls_MStrSQL = "SELECT PayID, ClientID"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Payment ORDER BY PayID;"
                ' PayRetainer -1 is labelled as retainer payments and other values as non-retainer
                ' payments. There is no NULL filter.
                Case "Payment Retainer"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(PayRetainer=-1,'Yes (Retainer Payments Only)','No (Non-Retainer Payments Only)') AS [Payment Is Retainer],PayRetainer"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Payment ORDER BY PayRetainer;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE PayRetainer WHEN -1 THEN 'Yes (Retainer Payments Only)' ELSE 'No (Non-Retainer Payments Only)' END AS [Payment Is Retainer],PayRetainer"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Payment ORDER BY PayRetainer;"
                    End If
                ' DISTINCT non-NULL contract types from Project, shown as raw text.
                Case Session("gs_Project_CusLabels_0") & " Contract Type"
                    ls_MStrSQL = "SELECT DISTINCT ProjectConType AS [Project Contract Type]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
                ' DISTINCT non-NULL project statuses, shown as raw text.
                Case Session("gs_Project_CusLabels_0") & " Status"
                    ls_MStrSQL = "SELECT DISTINCT ProjectStatus AS [Project Status]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"
                ' A plain ID and name list from ProjectGroup.
                Case Session("gs_Project_CusLabels_0") & " Group"
                    ls_MStrSQL = "SELECT PGID AS [Project Group ID], PGName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM ProjectGroup ORDER BY PGID;"
                ' Reads Reimbursable from ExpenseLog, labelling -1 as reimbursable and other
                ' values as non-reimbursable.
                Case "Time Expense Reimbursable"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(Reimbursable=-1,'Yes (Reimbursable Expenses Only)','No (Non-Reimbursable Expenses Only)') AS [Expense Is Reimbursable],Reimbursable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY Reimbursable;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE Reimbursable WHEN -1 THEN 'Yes (Reimbursable Expenses Only)' ELSE 'No (Non-Reimbursable Expenses Only)' END AS [Expense Is Reimbursable],Reimbursable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY Reimbursable;"
                    End If
                ' Reads TEBill from the TimeEntry table. Example: -1 becomes 'Yes (Billable Time
                ' Entries Only)'.
                Case Session("TECustomLabel") & " Bill"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Entries Only)','No (Non-Billable Time Entries Only)') AS [TimeEntries Billable],TEBill"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry ORDER BY TEBill;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Entries Only)' ELSE 'No (Non-Billable Time Entries Only)' END AS [TimeEntries Billable],TEBill"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry ORDER BY TEBill;"
                    End If
                ' The same test as the TE Bill case but against the TimeExpense table, with its
                ' own alias and wording.
                Case "Time Expense Billable"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Expense Only)','No (Non-Billable Time Expense Only)') AS [TimeExpense Billable],TEBill"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense ORDER BY TEBill;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Expense Only)' ELSE 'No (Non-Billable Time Expense Only)' END AS [TimeExpense Billable],TEBill"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense ORDER BY TEBill;"
                    End If
                ' Reads ELPaid from ExpenseLog even though the caption uses the expense label. -1
                ' is labelled as paid and other values as not paid.
                Case Session("EC_CustomLabel") & " Paid to Employee"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ELPaid=-1,'Yes (Expenses Paid)','No (Expenses Not Paid)') AS [Expense Paid],ELPaid"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY ELPaid;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ELPaid WHEN -1 THEN 'Yes (Expenses Paid)' ELSE 'No (Expenses Not Paid)' END AS [Expense Paid],ELPaid"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog ORDER BY ELPaid;"
                    End If
                ' IsProduct -1 becomes 'Yes' and other non-NULL values become 'No'. This statement
                ' has no trailing semicolon, unlike most of the others.
                Case Session("EC_CustomLabel") & " is Product"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsProduct=-1,'Yes','No') AS [Expense Is Product],IsProduct"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE NOT ISNULL(IsProduct) ORDER BY IsProduct"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE IsProduct WHEN -1 THEN 'Yes' ELSE 'No' END AS [Expense Is Product],IsProduct"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM ExpenseLog WHERE IsProduct IS NOT NULL ORDER BY IsProduct"
                    End If
                ' Reads ExpBillable from Expense for active expenses only (isInActive=0).
                Case Session("EC_CustomLabel") & " Billable"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(ExpBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ExpBillable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ExpBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ExpBillable"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    End If

                ' TEBillStatus is a text code: 'P' maps to the billed label and any other code to
                ' the un-billed label. Only CustomValues is set, and the descending sort puts 'P'
                ' ahead of codes that sort before it.
                Case Session("TECustomLabel") & " Bill Status"
                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time Entries Only','Un-Billed Time Entries Only') AS [TimeEntries Bill Status],TEBillStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time Entries Only' ELSE 'Un-Billed Time Entries Only' END AS [TimeEntries Bill Status],TEBillStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"
                    End If
                ' The same 'P' test applied to TimeExpense.TEBillStatus, with IsNumericValue left
                ' at 0.
                Case "Time Expense Bill Status"
                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time&Expense Only','Un-Billed Time&Expense Only') AS [TimeExpense Bill Status],TEBillStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time&Expense Only' ELSE 'Un-Billed Time&Expense Only' END AS [TimeExpense Bill Status],TEBillStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"
                    End If
                ' TEXtraWork -1 is labelled extra time and other values regular time. The data
                ' comes from TimeEntry with NULLs dropped.
                Case Session("TECustomLabel") & " Extra Work"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Time Entry Extra Time Only)','No (Time Entry Regular Time Only)') AS [Time Entry Type],TExtraWork"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Time Entry Extra Time Only)' ELSE 'No (Time Entry Regular Time Only)' END AS [Time Entry Type],TExtraWork"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"
                    End If
                ' IsSub -1 marks vendor entries and other values employee entries. The data comes
                ' from TimeExpense.
                Case "Time Expense is Vendor"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsSub=-1,'Yes (Vendor Entries Only)','No (Employee Entries Only)') AS [TimeExpense Type],IsSub"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE NOT ISNULL(IsSub) ORDER BY IsSub;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (Vendor Entries Only)' ELSE 'No (Employee Entries Only)' END AS [TimeExpense Type],IsSub"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    End If
                ' The same extra-work mapping as the TE case but read from TimeExpense, with
                ' shorter labels.
                Case "Time Expense Extra"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Extra Time Only)','No (Regular Time Only)') AS [Time Expense Type],TExtraWork"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Extra Time Only)' ELSE 'No (Regular Time Only)' END AS [Time Expense Type],TExtraWork"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"
                    End If
                ' Reads TEMemoExists from the TimeEntry table: -1 is labelled 'with memo' and
                ' other values 'without memo'.
                Case "Time Expense Memo Exists"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEMemoExists=-1,'Yes (Entries with memo Only)','No (Entries without memo Only)') AS [TimeEntry Memo],TEMemoExists"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE NOT ISNULL(TEMemoExists) ORDER BY TEMemoExists;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEMemoExists WHEN -1 THEN 'Yes (Entries with memo Only)' ELSE 'No (Entries without memo Only)' END  AS [TimeEntry Memo],TEMemoExists"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE TEMemoExists IS NOT NULL ORDER BY TEMemoExists;"
                    End If
                ' Lists both states of Expense.IsInActive, -1 as inactive and others as active. No
                ' activity filter is applied, since the status itself is the choice.
                Case Session("EC_CustomLabel") & " Is Inactive"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Expenses Only)','No (Active Expenses Only)') AS [Expense Status],IsInActive"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE IsInActive WHEN -1 THEN 'Yes (Inactive Expenses Only)' ELSE 'No (Active Expenses Only)' END AS [Expense Status],IsInActive"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Expense WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If
                ' The same inactive and active choice for the Activity table.
                Case Session("Activity_CustomLabel") & " Is Inactive"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Activities Only)','No (Active Activities Only)') AS [Activity Status],IsInActive"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Activity WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Activities Only)' ELSE 'No (Active Activities Only)' END AS [Activity Status],IsInActive"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM Activity WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If
                ' TEFlag1 from TimeEntry, reached by the TE label joined to the TE Flag1 label. -1
                ' is labelled checked and other values unchecked.
                Case (Session("TECustomLabel") & " " & Session("TECustomLabelFlag1"))
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],TEFlag1"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],TEFlag1"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    End If
                ' Same pattern for TEFlag2 through the TE Flag2 label.
                Case (Session("TECustomLabel") & " " & Session("TECustomLabelFlag2"))
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],TEFlag2"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],TEFlag2"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    End If
                ' Same pattern for TEFlag3 through the TE Flag3 label.
                Case (Session("TECustomLabel") & " " & Session("TECustomLabelFlag3"))
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],TEFlag3"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],TEFlag3"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    End If

                ' A fixed-caption version of the flag lists that reads TEFlag1 from TimeExpense
                ' instead of TimeEntry.
                Case "Time Expense Flag 1"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],TEFlag1"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],TEFlag1"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    End If

                ' Fixed caption for TEFlag2 on TimeExpense.
                Case "Time Expense Flag 2"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],TEFlag2"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],TEFlag2"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    End If
                ' Fixed caption for TEFlag3 on TimeExpense.
                Case "Time Expense Flag 3"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],TEFlag3"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],TEFlag3"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    End If

                ' Four captions share this list of TimeExpense approval states: 0 No Status, 1
                ' Submitted, 2 Approved, 3 Forwarded and 4 Rejected. A value outside 0 to 4 gets a
                ' NULL label in both dialects.
                Case "Time Expense Approval Status", Session("TECustomLabel") & " Approval Status", Session("ELCustomLabel") & " Approval Status", Session("VNDRCustonLabel") & " Bill Approval Status"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=3,'Forwarded',ApprovalStatus=4,'Rejected')"
                        ' The label column is aliased with the caller's caption in brackets. A
                        ' caption like "Time Approval Status" therefore becomes the column header.
                        ls_MStrSQL += " AS [" & pCombo & "],ApprovalStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL) "
                        ls_MStrSQL += "ORDER BY ApprovalStatus;"
                    Else
                        ' The non-Jet form has no ORDER BY, while the Jet form sorts by
                        ' ApprovalStatus. The two providers can therefore list the states in
                        ' different orders.
                        ls_MStrSQL = "Select DISTINCT CASE ApprovalStatus "
                        ls_MStrSQL += "WHEN 0 THEN 'No Status' "
                        ls_MStrSQL += "WHEN 1 THEN 'Submitted' "
                        ls_MStrSQL += "WHEN 2 THEN 'Approved' "
                        ls_MStrSQL += "WHEN 3 THEN 'Forwarded' "
                        ls_MStrSQL += "WHEN 4 THEN 'Rejected' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "AS [" & pCombo & "],ApprovalStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL)"
                    End If

                ' The same five approval states read from TransactionTable. In the Jet Switch, 4
                ' is tested before 3. Each test matches a single value, so the order of the pairs
                ' does not change any label.
                Case "Invoice Approval Status"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=4,'Rejected',ApprovalStatus=3,'Forwarded')"
                        ls_MStrSQL += " AS [Invoice Approval Status],ApprovalStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TransactionTable WHERE (ApprovalStatus Is Not NULL) "
                        ls_MStrSQL += "ORDER BY ApprovalStatus;"
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE ApprovalStatus "
                        ls_MStrSQL += "WHEN 0 THEN 'No Status' "
                        ls_MStrSQL += "WHEN 1 THEN 'Submitted' "
                        ls_MStrSQL += "WHEN 2 THEN 'Approved' "
                        ls_MStrSQL += "WHEN 3 THEN 'Forwarded' "
                        ls_MStrSQL += "WHEN 4 THEN 'Rejected' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "AS [Invoice Approval Status],ApprovalStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TransactionTable WHERE (ApprovalStatus Is Not NULL)"
                    End If

                ' TEOT -1 is labelled overtime and other non-NULL values regular time. The data
                ' comes from TimeEntry.
                Case (Session("TECustomLabel") & " OT")
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeEntry Type],TEOT"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeEntry Type],TEOT"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeEntry WHERE TEOT IS NOT NULL ORDER BY TEOT;"
                    End If
                ' The same overtime mapping applied to TimeExpense.
                Case "Time Expense Overtime"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeExpense Type],TEOT"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeExpense Type],TEOT"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TimeExpense WHERE TEOT IS NOT NULL ORDER BY TEOT;"
                    End If
                ' TEPosted -1 is labelled approved and other non-NULL values unapproved. The data
                ' comes from TimeEntry.
                Case Session("TECustomLabel") & " Approved"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time Entries Only)','No (Unapproved Time Entries Only)') AS [Time Entries Posted Status],TEPosted"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time Entries Only)' ELSE 'No (Unapproved Time Entries Only)' END AS [Time Entries Approval Status],TEPosted"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    End If
                ' The same approved and un-approved mapping applied to TimeExpense.TEPosted.
                Case "Time Expense Approved"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time & Expense Only)','No (Un-Approved Time & Expense Only)') AS [TimeExpense Approved Status],TEPosted"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time & Expense Only)' ELSE 'No (Un-Approved Time & Expense Only)' END AS [TimeExpense Approved Status],TEPosted"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    End If
                ' DISTINCT non-NULL invoice numbers from TransactionTable, shown raw.
                Case "Invoice Number"
                    ls_MStrSQL = "SELECT DISTINCT TransactionInvNum AS [Invoice Number]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                ' DISTINCT non-NULL PayID values from TransactionTable. The column is not aliased.
                Case "Transaction Pay ID"
                    ls_MStrSQL = "SELECT DISTINCT PayID"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"
                ' Lists the five employee custom fields. The outer case matches the caption, and
                ' the inner Select Case repeats the same expressions in the same order to pick
                ' EmpOther1 to EmpOther5. If two custom labels are equal, both captions resolve to
                ' the lower-numbered field.
                Case (Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")), (Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")), (Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")), (Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")), (Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
                    Dim lsFieldName As String
                    Select Case pCombo
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")
                            lsFieldName = "EmpOther1"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")
                            lsFieldName = "EmpOther2"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")
                            lsFieldName = "EmpOther3"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")
                            lsFieldName = "EmpOther4"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
                            lsFieldName = "EmpOther5"
                    End Select
                    ' The column name comes only from the fixed names above, never from the
                    ' caption text. NULL and empty values are excluded, no ORDER BY is applied,
                    ' and both flags stay 0 so the raw text is shown.
                    ls_MStrSQL = "SELECT DISTINCT " & lsFieldName & " "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Employee "

                    ls_MStrSQL += "WHERE (" & lsFieldName & " IS NOT NULL) "
                    ls_MStrSQL += "AND (" & lsFieldName & " <> '');"
                ' The same two-step lookup maps the five client custom captions to ClientOther1 to
                ' ClientOther5.
                Case (Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")), (Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")), (Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")), (Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")), (Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
                    Dim lsFieldName As String = ""
                    Select Case pCombo
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")
                            lsFieldName = "ClientOther1"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")
                            lsFieldName = "ClientOther2"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")
                            lsFieldName = "ClientOther3"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")
                            lsFieldName = "ClientOther4"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
                            lsFieldName = "ClientOther5"
                    End Select
                    ls_MStrSQL = "SELECT DISTINCT " & lsFieldName & ""
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Client "

                    ls_MStrSQL += "WHERE (" & lsFieldName & " IS NOT NULL) "
                    ls_MStrSQL += "AND (" & lsFieldName & " <> '');"
                ' The same lookup for seven project custom captions, mapping to ProjectOther1 to
                ' ProjectOther7.
                Case (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")), (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")), (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")), (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")), (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")), (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")), (Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))
                    Dim lsFieldName As String = ""
                    Select Case pCombo
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")
                            lsFieldName = "ProjectOther1"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")
                            lsFieldName = "ProjectOther2"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")
                            lsFieldName = "ProjectOther3"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")
                            lsFieldName = "ProjectOther4"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")
                            lsFieldName = "ProjectOther5"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")
                            lsFieldName = "ProjectOther6"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")
                            lsFieldName = "ProjectOther7"
                    End Select
                    ls_MStrSQL = "SELECT DISTINCT " & lsFieldName & " "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Project "
                    ls_MStrSQL += "WHERE (" & lsFieldName & " IS NOT NULL) "
                    ls_MStrSQL += "AND (" & lsFieldName & " <> '');"
                ' PayMethod holds text codes, so only CustomValues is set. Code '1' shows the
                ' CMainCheck session label, and '13' shows that label prefixed with "E-". With the
                ' label "Check", '13' is listed as 'E-Check'. A code outside the listed set gets a
                ' NULL label.
                Case "Payment Method"
                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(PayMethod='1','" & Session("CMainCheck") & "',PayMethod='2','Cash',PayMethod='3','Credit ',PayMethod='4','Write-Off',PayMethod='5','Other',"
                        ' The Jet Switch lists '12' to '14' before '11', while the CASE below
                        ' lists '11' first. Each test matches one code, so both produce the same
                        ' label for a given code.
                        ls_MStrSQL += "PayMethod='6','Debit',PayMethod='7','Credit-Card',PayMethod='8','EFT',PayMethod='9','Money-Order',PayMethod='A','Used-Retainer',PayMethod='12','PayPal',PayMethod='13','E-" & Session("CMainCheck") & "',PayMethod='14','Wire Transfer',PayMethod='11','NSF') As  [Payment Method],PayMethod "
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM Payment "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE PayMethod "
                        ls_MStrSQL += "WHEN '1' THEN '" & Session("CMainCheck") & "' "
                        ls_MStrSQL += "WHEN '2' THEN 'Cash' "
                        ls_MStrSQL += "WHEN '3' THEN 'Credit' "
                        ls_MStrSQL += "WHEN '4' THEN 'Write-Off' "
                        ls_MStrSQL += "WHEN '5' THEN 'Other' "
                        ls_MStrSQL += "WHEN '6' THEN 'Debit' "
                        ls_MStrSQL += "WHEN '7' THEN 'Credit-Card' "
                        ls_MStrSQL += "WHEN '8' THEN 'EFT' "
                        ls_MStrSQL += "WHEN '9' THEN 'Money-Order' "
                        ls_MStrSQL += "WHEN 'A' THEN 'Used-Retainer' "
                        ls_MStrSQL += "WHEN '11' THEN 'NSF' "
                        ls_MStrSQL += "WHEN '12' THEN 'PayPal' "
                        ls_MStrSQL += "WHEN '13' THEN 'E-" & Session("CMainCheck") & "' "
                        ls_MStrSQL += "WHEN '14' THEN 'Wire Transfer' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "As  [Payment Method],PayMethod "
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM Payment"
                    End If

                ' Shows raw bill rates with IsNumericValue -1 and CustomValues 0. The values are
                ' numbers to compare, not coded labels.
                Case "Time Expense Bill Rate"
                    li_IsNumericValue = -1
                    ls_MStrSQL = "SELECT DISTINCT TEBillRate AS [Bill Rate] "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY TEBillRate;"

                ' Raw cost rates, flagged the same way as bill rates.
                Case "Time Expense Cost Rate"
                    li_IsNumericValue = -1
                    ls_MStrSQL = "SELECT DISTINCT TECostRate  AS [Cost Rate]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY TECostRate;"
                ' DISTINCT fee schedule statuses with no NULL filter. A NULL status, if present,
                ' appears as its own row.
                Case "Fee Schedule Status"
                    ls_MStrSQL = "SELECT DISTINCT Status "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM FeeSchedule ORDER BY Status"
                ' DISTINCT statuses from FeeScheduleExp, likewise without a NULL filter.
                Case "Expense Fee Schedule Status"
                    ls_MStrSQL = "SELECT DISTINCT Status "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM FeeScheduleExp ORDER BY Status"
                ' Lists expense fee schedules whose status is NULL or 'Active', mirroring the
                ' project fee schedule list.
                Case "Expense Fee Schedule ID"
                    ls_MStrSQL = "SELECT FSExpID AS [Expense Fee Schedule ID], FSName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM FeeScheduleExp  WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
                ' DISTINCT non-NULL client statuses.
                Case (Session("Client_CustomLabel") & " Status")
                    ls_MStrSQL = "SELECT DISTINCT Status"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Client WHERE Status IS NOT NULL ORDER BY Status"
                ' Shows Description as the label next to the raw JType, with both flags set. The
                ' rows come from ProjectJournaltype sorted by description.
                Case "Journal Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    ls_MStrSQL = "SELECT DISTINCT Description AS [Journal Type],JType"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM  ProjectJournaltype ORDER BY Description"
                ' DISTINCT non-NULL employee statuses.
                Case (Session("gs_Employee_CusLabels_0") & " Status")
                    ls_MStrSQL = "SELECT DISTINCT Status"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM Employee WHERE Status IS NOT NULL ORDER BY Status;"
                ' IsSub -1 is labelled as vendor records and other values as employee records. The
                ' labels, and the alias built from the vendor label, come from Session.
                Case (Session("VNDRCustonLabel") & " Records")
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsSub=-1,'Yes (" & Session("VNDRCustonLabel") & " Records Only)','No (" & Session("gs_Employee_CusLabels_0") & " Records Only)') AS [" & Session("VNDRCustonLabel") & "Records],IsSub"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "  FROM Employee WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (" & Session("VNDRCustonLabel") & " Records Only)' ELSE 'No (" & Session("gs_Employee_CusLabels_0") & " Records Only)' END AS [" & Session("VNDRCustonLabel") & "Records],IsSub"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "  FROM Employee WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    End If
                ' Seven account captions, including debit, credit, deposit and PL accounts, share
                ' one account list. The list shows ID, name and type name, taken through an inner
                ' join to AccountTypeList.
                Case "Account ID", "Debit Account", "Credit Account", "Deposit To Account", "Deposit From Account", "PL Cash Account ID", "PL Accrual Account ID"

                    ls_MStrSQL = "SELECT AccountID AS [Account ID],AccountName AS [Account Name],AccountTypeName AS [Type] "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ' The text after ORDER BY comes from mdlGProc.gf_SetAccountOrderBy(False).
                    ' That call must return a valid ordering expression for these joined tables.
                    ls_MStrSQL += "FROM AccountList INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID ORDER BY " & mdlGProc.gf_SetAccountOrderBy(False) & ";"
                ' Shows the type name with the raw AccountTypeID, with both flags set.
                Case "Account Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    ls_MStrSQL = "SELECT DISTINCT AccountTypeName AS [Account Type],AccountTypeID"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM  AccountTypeList ORDER BY AccountTypeName"
                ' Lists both states of AccountList.IsInActive, -1 as inactive and others as
                ' active.
                Case "Account Is Inactive"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Accounts Only)','No (Active Accounts Only)') AS [Account Status],IsInActive"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM AccountList WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Accounts Only)' ELSE 'No (Active Accounts Only)' END AS [Account Status],IsInActive"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM AccountList WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If
                ' DISTINCT non-NULL purchase order numbers.
                Case (Session("PurchaseOrder_CustomLabel") & " Number")
                    ls_MStrSQL = "SELECT DISTINCT PONumber AS [Purchase Order Number] "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM PurchaseOrder WHERE PONumber IS NOT NULL ORDER BY PONumber;"
                ' Vendors are Employee rows with IsSub <> 0. This list is reached by the vendor ID
                ' caption or the purchase-order-prefixed one.
                Case (Session("VNDRCustonLabel") & " ID"), (Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID")
                    ls_MStrSQL = "SELECT EmployeeID AS [Vendor ID], EmpLName AS [Last Name]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
                ' DISTINCT non-NULL vendor bill numbers.
                Case (Session("VNDRCustonLabel") & " Bill Number")
                    ls_MStrSQL = "SELECT DISTINCT BillNumber As [Vendor Bill Number]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM VendorBill WHERE BillNumber IS NOT NULL ORDER BY BillNumber;"
                ' IsLateFeeInvoice -1 is labelled as late fee invoices and other values as regular
                ' invoices. The data comes from TransactionTable.
                Case "Late Fee Invoices"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT IIF(IsLateFeeInvoice=-1,'Yes (Late Fee Invoices Only)','No (Regular Invoices Only)') AS [Show Late Fee Invoices],isLateFeeInvoice"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TransactionTable WHERE NOT ISNULL(IsLateFeeInvoice) ORDER BY IsLateFeeInvoice;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT  CASE IsLateFeeInvoice WHEN -1 THEN 'Yes (Late Fee Invoices Only)' ELSE 'No (Regular Invoices Only)' END AS [Show Late Fee Invoices],isLateFeeInvoice"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM TransactionTable WHERE IsLateFeeInvoice IS NOT NULL ORDER BY IsLateFeeInvoice;"
                    End If
                ' Vendor groups are EmployeeGroup rows with IsVendorGroup <> 0, aliased with the
                ' same headers as the employee group list.
                Case (Session("VNDRCustonLabel") & " Group")
                    ls_MStrSQL = "SELECT EGID AS [Employee Group ID], EGName AS Name"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM EmployeeGroup WHERE IsVendorGroup <> 0 ORDER BY EGID;"
                ' DISTINCT non-NULL invoice numbers taken from RetainerHistory rather than
                ' TransactionTable.
                Case "Retainer Invoice Number"
                    ls_MStrSQL = "SELECT DISTINCT TransactionInvNum AS [Retainer Invoice Number]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM RetainerHistory WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                ' Maps To Do entry types 0, 1, 2, 3 and 17 to labels. Any other value gets a NULL
                ' label, and no ORDER BY is applied.
                Case "To Do Entry Type"
                    li_IsNumericValue = -1
                    li_CustomValues = -1

                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(EntryType=0,'Employees',EntryType=1,'Vendors',EntryType=2,'Clients',EntryType=3,'Projects',"
                        ls_MStrSQL += "EntryType=17,'General') As [Entry Type],EntryType "
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM ToDoTable "

                    Else
                        ls_MStrSQL = "Select DISTINCT CASE EntryType "
                        ls_MStrSQL += "WHEN  0 THEN 'Employees' "
                        ls_MStrSQL += "WHEN 1 THEN 'Vendors' "
                        ls_MStrSQL += "WHEN 2 THEN 'Clients' "
                        ls_MStrSQL += "WHEN 3 THEN 'Projects' "
                        ls_MStrSQL += "WHEN 17 THEN 'General' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "As  [Entry Type],EntryType "
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM ToDoTable"
                    End If

                ' Priority 0 is labelled High, 1 Medium and 2 Low, so a smaller number means a
                ' higher priority. No sort is applied.
                Case "Priority"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(Priority=0,'High',Priority=1,'Medium',Priority=2,'Low') AS [Entry Priority],Priority"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM ToDoTable "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE Priority "
                        ls_MStrSQL += "WHEN  0 THEN 'High' "
                        ls_MStrSQL += "WHEN 1 THEN 'Medium' "
                        ls_MStrSQL += "WHEN 2 THEN 'Low' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "As [Entry Priority],Priority"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM ToDoTable"
                    End If
                ' Maps workflow entry types 7, 8, 9, 11, 15 and 16 to labels. Other values get a
                ' NULL label, and NULL EntryType rows are not filtered.
                Case "Work Flow Entry Type"
                    li_IsNumericValue = -1
                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH("
                        ls_MStrSQL += "EntryType=7,'ExpenseLog',EntryType=8,'TimeEntries',EntryType=9,'Invoices',"
                        ls_MStrSQL += "EntryType=11,'VendorBill',"
                        ls_MStrSQL += "EntryType=15,'Purchase Order',"
                        ls_MStrSQL += "EntryType=16,'PTO')"
                        ls_MStrSQL += " As [Entry Type],EntryType "
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM WorkFlow "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE EntryType "
                        ls_MStrSQL += "WHEN 7 THEN 'ExpenseLog' "
                        ls_MStrSQL += "WHEN 8 THEN 'TimeEntries' "
                        ls_MStrSQL += "WHEN 9 THEN 'Invoices' "
                        ls_MStrSQL += "WHEN 11 THEN 'VendorBill' "
                        ls_MStrSQL += "WHEN 15 THEN 'Purchase Order' "
                        ls_MStrSQL += "WHEN 16 THEN 'PTO' "

                        ls_MStrSQL += "END "
                        ls_MStrSQL += "As  [Entry Type],EntryType "
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM WorkFlow"
                    End If
                ' Workflow actions 0 to 5 are labelled UnSubmit through UnApprove. NULL actions
                ' are dropped, and no ORDER BY is applied.
                Case "Work Flow Action"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(WorkFlowAction=0,'UnSubmit',WorkFlowAction=1,'Submit',WorkFlowAction=2,'Approve',"
                        ls_MStrSQL += "WorkFlowAction=3,'Forward',WorkFlowAction=4,'Reject',WorkFlowAction=5,'UnApprove') As [Work Flow Action],WorkFlowAction"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM WorkFlow WHERE WorkFlowAction IS NOT NULL "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE WorkFlowAction "
                        ls_MStrSQL += "WHEN  0 THEN 'UnSubmit' "
                        ls_MStrSQL += "WHEN 1 THEN 'Submit' "
                        ls_MStrSQL += "WHEN 2 THEN 'Approve' "
                        ls_MStrSQL += "WHEN 3 THEN 'Forward' "
                        ls_MStrSQL += "WHEN 4 THEN 'Reject' "
                        ls_MStrSQL += "WHEN 5 THEN 'UnApprove' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "AS [Work Flow Action],WorkFlowAction"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM WorkFlow WHERE WorkFlowAction IS NOT NULL "
                    End If
                ' DISTINCT non-NULL ActionBy values, shown raw.
                Case "Work Flow Action By"
                    ls_MStrSQL = "SELECT DISTINCT ActionBy AS [Work Flow Action By]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM WorkFlow WHERE ActionBy IS NOT NULL ORDER BY ActionBy;"
                ' DISTINCT non-NULL workflow types, shown raw.
                Case "Work Flow Type"
                    ls_MStrSQL = "SELECT DISTINCT WorkFlowType AS [Work Flow Type]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM WorkFlow WHERE WorkFlowType IS NOT NULL ORDER BY WorkFlowType;"
                ' Maps TransactionType codes from APTransactionTable to short names. Code 20 is
                ' not listed, so it gets a NULL label in both dialects.
                Case "Transaction Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ' The Jet form splits the mapping in two. IIF sends codes 0 to 10 to the
                        ' first Switch and all others to the second. Example: 16 fails the IIF
                        ' test, reaches the second Switch and yields 'Payment', while 3 is handled
                        ' by the first Switch as 'Deposit'.
                        ls_MStrSQL = "Select DISTINCT IIF(TransactionType=0 OR TransactionType=1 OR TransactionType=2 OR TransactionType=3 OR TransactionType=4 OR TransactionType=5 OR TransactionType=6 OR TransactionType=7 OR TransactionType=8 OR TransactionType=9 OR TransactionType=10,"
                        ls_MStrSQL += "SWITCH(TransactionType=0,'Check',TransactionType=1,'EFT',TransactionType=2,'Transfer',TransactionType=3,'Deposit',TransactionType=4,'BillPay',TransactionType=5,'GENJRNL',TransactionType=6,'Bill',TransactionType=7,'BillCredit',TransactionType=8,'CREDMEMO',TransactionType=9,'CCCHARGE',TransactionType=10,'CCCREDIT'),"
                        ls_MStrSQL += "SWITCH(TransactionType=11,'Discount',TransactionType=12,'Invoice',TransactionType=13,'ITEMRCPT',TransactionType=14,'LIABCHK',TransactionType=15,'PAYCHK',TransactionType=16,'Payment',TransactionType=17,'STMTCHG',TransactionType=18,'RCPT',TransactionType=19,'TAXPMT',TransactionType=21,'OTHER',TransactionType=22,'MNLINV')) "
                        ls_MStrSQL += "AS [Transaction Type],TransactionType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM APTransactionTable WHERE TransactionType IS NOT NULL ORDER BY TransactionType"
                    Else
                        ' The non-Jet form uses a single CASE for every code, so it needs no
                        ' split.
                        ls_MStrSQL = "Select DISTINCT CASE TransactionType "
                        ls_MStrSQL += "WHEN 0 THEN 'Check' "
                        ls_MStrSQL += "WHEN 1 THEN 'EFT' "
                        ls_MStrSQL += "WHEN 2 THEN 'Transfer' "
                        ls_MStrSQL += "WHEN 3 THEN 'Deposit' "
                        ls_MStrSQL += " WHEN 4 THEN 'BillPay' "
                        ls_MStrSQL += "WHEN 5 THEN 'GENJRNL' "
                        ls_MStrSQL += "WHEN 6 THEN 'Bill' "
                        ls_MStrSQL += " WHEN 7 THEN 'BillCredit' "
                        ls_MStrSQL += " WHEN  8 THEN 'CREDMEMO' "
                        ls_MStrSQL += "WHEN  9 THEN 'CCCHARGE' "
                        ls_MStrSQL += " WHEN  10 THEN 'CCCREDIT' "
                        ls_MStrSQL += "WHEN 11 THEN 'Discount' "
                        ls_MStrSQL += "WHEN 12 THEN   'Invoice' "
                        ls_MStrSQL += "WHEN 13 THEN 'ITEMRCPT' "
                        ls_MStrSQL += "WHEN 14 THEN 'LIABCHK' "
                        ls_MStrSQL += "WHEN 15 THEN   'PAYCHK' "
                        ls_MStrSQL += "WHEN 16 THEN  'Payment'  "
                        ls_MStrSQL += "  WHEN 17 THEN 'STMTCHG'  "
                        ls_MStrSQL += "WHEN 18 THEN  'RCPT'  "
                        ls_MStrSQL += "WHEN 19 THEN 'TAXPMT'  "
                        ls_MStrSQL += "WHEN 22 THEN  'MNLINV' "
                        ls_MStrSQL += " WHEN  21 THEN  'OTHER' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "AS [Transaction Type],TransactionType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM APTransactionTable WHERE TransactionType IS NOT NULL ORDER BY TransactionType "
                    End If

                ' DISTINCT non-NULL Ref values from APTransactionTable.
                Case "Reference"
                    ls_MStrSQL = "SELECT DISTINCT Ref AS [Reference]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM APTransactionTable WHERE Ref IS NOT NULL ORDER BY Ref;"
                ' DISTINCT payee IDs, excluding both NULL and empty strings.
                Case "Payee"
                    ls_MStrSQL = "SELECT DISTINCT PayeeID AS [Payee]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM APTransactionTable WHERE PayeeID IS NOT NULL AND PayeeID  <> '' ORDER BY PayeeID;"
                ' DISTINCT check numbers from CheckDetails, excluding NULL and empty strings.
                Case "Check Number"
                    ls_MStrSQL = "SELECT DISTINCT CheckNumber AS [Check Number]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM CheckDetails WHERE CheckNumber IS NOT NULL AND CheckNumber  <> '' ORDER BY CheckNumber;"
                ' PrintStatus -1 and 1 both become 'Yes' and 0 becomes 'No'. Sorting descending
                ' gives 1 (Yes), then 0 (No), then -1 (Yes), so two 'Yes' rows can appear.
                Case "To Print"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(PrintStatus=-1 OR PrintStatus=1,'Yes',PrintStatus=0,'No') AS [To Print],PrintStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM CheckDetails WHERE PrintStatus IS NOT NULL ORDER BY PrintStatus DESC "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE PrintStatus "
                        ls_MStrSQL += "WHEN  -1 THEN 'Yes' "
                        ls_MStrSQL += "WHEN 1 THEN 'Yes' "
                        ls_MStrSQL += "WHEN 0 THEN 'No' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += " AS [To Print],PrintStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM CheckDetails  WHERE PrintStatus IS NOT NULL ORDER BY PrintStatus DESC"
                    End If

                ' DISTINCT depositor IDs from DepositDetails, excluding NULL and empty strings.
                Case "Depositor"
                    ls_MStrSQL = "SELECT DISTINCT DepositorID AS [Depositor]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM DepositDetails WHERE DepositorID IS NOT NULL AND DepositorID  <> '' ORDER BY DepositorID;"
                ' PayeeType 0, 1 and 2 are labelled with the vendor, employee and client labels.
                ' Each label is quote-doubled, with Nothing turned into an empty string first. No
                ' ORDER BY is applied.
                Case "Payee Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(PayeeType=0,'" & (Session("VNDRCustonLabel") & "").Replace("'", "''") & "',PayeeType=1,'" & (Session("gs_Employee_CusLabels_0") & "").Replace("'", "''") & "',PayeeType=2,'" & (Session("Client_CustomLabel") & "").Replace("'", "''") & "') AS [Payee Type],PayeeType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM APTransactionTable WHERE PayeeType IS NOT NULL  "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE PayeeType "
                        ls_MStrSQL += "WHEN  0 THEN '" & (Session("VNDRCustonLabel") & "").Replace("'", "''") & "' "
                        ls_MStrSQL += "WHEN 1 THEN '" & (Session("gs_Employee_CusLabels_0") & "").Replace("'", "''") & "' "
                        ls_MStrSQL += "WHEN 2 THEN '" & (Session("Client_CustomLabel") & "").Replace("'", "''") & "' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += " AS [Payee Type],PayeeType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM APTransactionTable WHERE PayeeType IS NOT NULL "
                    End If
                ' The same three-label mapping applied to DepositDetails.DepositorType.
                Case "Depositor Type"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "Select DISTINCT SWITCH(DepositorType=0,'" & (Session("VNDRCustonLabel") & "").Replace("'", "''") & "',DepositorType=1,'" & (Session("gs_Employee_CusLabels_0") & "").Replace("'", "''") & "',DepositorType=2,'" & (Session("Client_CustomLabel") & "").Replace("'", "''") & "') AS [Depositor Type],DepositorType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM DepositDetails WHERE DepositorType IS NOT NULL "
                    Else
                        ls_MStrSQL = "Select DISTINCT CASE DepositorType "
                        ls_MStrSQL += "WHEN  0 THEN '" & (Session("VNDRCustonLabel") & "").Replace("'", "''") & "' "
                        ls_MStrSQL += "WHEN 1 THEN '" & (Session("gs_Employee_CusLabels_0") & "").Replace("'", "''") & "' "
                        ls_MStrSQL += "WHEN 2 THEN '" & (Session("Client_CustomLabel") & "").Replace("'", "''") & "' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += " AS [Depositor Type],DepositorType"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM DepositDetails WHERE DepositorType IS NOT NULL "
                    End If
                ' DISTINCT non-empty reference numbers from TransactionTable.
                Case "Reference Number"
                    ls_MStrSQL = "SELECT DISTINCT ReferenceNum AS [Reference Number]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM TransactionTable WHERE ReferenceNum IS NOT NULL AND ReferenceNum  <> '' ORDER BY ReferenceNum;"
                ' DISTINCT non-empty referral numbers from TransactionTable.
                Case "Referral Number"
                    ls_MStrSQL = "SELECT DISTINCT RFNumber AS [Referral Number]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM TransactionTable WHERE RFNumber IS NOT NULL AND RFNumber  <> '' ORDER BY RFNumber;"
                ' DISTINCT non-empty To Do statuses, shown raw.
                Case "To Do Status"
                    ls_MStrSQL = "SELECT DISTINCT Status AS [Status]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM ToDoTable WHERE Status IS NOT NULL AND Status  <> '' ORDER BY Status;"
                ' DISTINCT non-empty PayRef values from Payment.
                Case "Payment Reference"
                    ls_MStrSQL = "SELECT DISTINCT PayRef AS [Pay Ref]"
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM Payment WHERE PayRef IS NOT NULL AND PayRef  <> '' ORDER BY PayRef;"
                ' Maps the five invoice custom captions, "Invoice " plus an IR label, to Other1 to
                ' Other5 of TransactionTable. The two-step lookup works as in the other
                ' custom-field cases.
                Case "Invoice " & Session("gs_IR_CustLabel_1"), "Invoice " & Session("gs_IR_CustLabel_2"), "Invoice " & Session("gs_IR_CustLabel_3"), "Invoice " & Session("gs_IR_CustLabel_4"), "Invoice " & Session("gs_IR_CustLabel_5")
                    Dim lsFieldName As String
                    Select Case pCombo
                        Case "Invoice " & Session("gs_IR_CustLabel_1")
                            lsFieldName = "Other1"
                        Case "Invoice " & Session("gs_IR_CustLabel_2")
                            lsFieldName = "Other2"
                        Case "Invoice " & Session("gs_IR_CustLabel_3")
                            lsFieldName = "Other3"
                        Case "Invoice " & Session("gs_IR_CustLabel_4")
                            lsFieldName = "Other4"

                        Case "Invoice " & Session("gs_IR_CustLabel_5")
                            lsFieldName = "Other5"
                    End Select
                    ls_MStrSQL = "SELECT DISTINCT " & lsFieldName & ""
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += " FROM TransactionTable "

                    ls_MStrSQL += "WHERE (" & lsFieldName & " IS NOT NULL) "
                    ls_MStrSQL += "AND (" & lsFieldName & " <> '');"
                ' The same five approval states read from PTORequests. Unlike the TimeExpense
                ' version, both dialects sort by ApprovalStatus.
                Case "PTO Approval Status"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=3,'Forwarded',ApprovalStatus=4,'Rejected')"
                        ls_MStrSQL += " AS [" & pCombo & "],ApprovalStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM PTORequests WHERE (ApprovalStatus Is Not NULL) "
                        ls_MStrSQL += "ORDER BY ApprovalStatus;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE ApprovalStatus "
                        ls_MStrSQL += "WHEN 0 THEN 'No Status' "
                        ls_MStrSQL += "WHEN 1 THEN 'Submitted' "
                        ls_MStrSQL += "WHEN 2 THEN 'Approved' "
                        ls_MStrSQL += "WHEN 3 THEN 'Forwarded' "
                        ls_MStrSQL += "WHEN 4 THEN 'Rejected' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "AS [" & pCombo & "],ApprovalStatus"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += " FROM PTORequests WHERE (ApprovalStatus Is Not NULL) "
                        ls_MStrSQL += "ORDER BY ApprovalStatus;"
                    End If
                ' Eighteen captions are handled here: six TE custom labels, six EL custom labels
                ' and six fixed "Time Expense Custom" captions. The inner lookup sets a
                ' table-qualified column and its table together, so SELECT, FROM and WHERE always
                ' refer to the same table.
                Case (Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_1")), (Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_2")), (Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_3")), (Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_4")), (Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_5")), (Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_6")), (Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_1")), (Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_2")), (Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_3")), (Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_4")), (Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_5")), (Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_6")), ("Time Expense Custom 1"), ("Time Expense Custom 2"), ("Time Expense Custom 3"), ("Time Expense Custom 4"), ("Time Expense Custom 5"), ("Time Expense Custom 6")
                    Dim lsFieldName As String
                    Dim lsTable As String
                    Select Case pCombo
                        Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_1")
                            lsFieldName = "TimeEntry.Other1"
                            lsTable = "TimeEntry"
                        Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_2")
                            lsFieldName = "TimeEntry.Other2"
                            lsTable = "TimeEntry"
                        Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_3")
                            lsFieldName = "TimeEntry.Other3"
                            lsTable = "TimeEntry"
                        Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_4")
                            lsFieldName = "TimeEntry.Other4"
                            lsTable = "TimeEntry"
                        Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_5")
                            lsFieldName = "TimeEntry.Other5"
                            lsTable = "TimeEntry"
                        Case Session("TECustomLabel") & " " & Session("gs_TimeEntry_CusLabels_6")
                            lsFieldName = "TimeEntry.Other6"
                            lsTable = "TimeEntry"
                        Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_1")
                            lsFieldName = "ExpenseLog.Other1"
                            lsTable = "ExpenseLog"
                        Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_2")
                            lsFieldName = "ExpenseLog.Other2"
                            lsTable = "ExpenseLog"
                        Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_3")
                            lsFieldName = "ExpenseLog.Other3"
                            lsTable = "ExpenseLog"
                        Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_4")
                            lsFieldName = "ExpenseLog.Other4"
                            lsTable = "ExpenseLog"
                        Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_5")
                            lsFieldName = "ExpenseLog.Other5"
                            lsTable = "ExpenseLog"
                        Case Session("ELCustomLabel") & " " & Session("gs_ExpenseLog_CusLabels_6")
                            lsFieldName = "ExpenseLog.Other6"
                            lsTable = "ExpenseLog"
                        Case "Time Expense Custom 1"
                            lsFieldName = "TimeExpense.Other1"
                            lsTable = "TimeExpense"
                        Case "Time Expense Custom 2"
                            lsFieldName = "TimeExpense.Other2"
                            lsTable = "TimeExpense"
                        Case "Time Expense Custom 3"
                            lsFieldName = "TimeExpense.Other3"
                            lsTable = "TimeExpense"
                        Case "Time Expense Custom 4"
                            lsFieldName = "TimeExpense.Other4"
                            lsTable = "TimeExpense"
                        Case "Time Expense Custom 5"
                            lsFieldName = "TimeExpense.Other5"
                            lsTable = "TimeExpense"
                        Case "Time Expense Custom 6"
                            lsFieldName = "TimeExpense.Other6"
                            lsTable = "TimeExpense"
                    End Select
                    ' The qualified name such as ExpenseLog.Other3 is used in SELECT and in both
                    ' WHERE tests. Rows with NULL or empty values are dropped, and no ORDER BY is
                    ' applied.
                    ls_MStrSQL = "SELECT DISTINCT " & lsFieldName & " "
                    ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_MStrSQL += "FROM " & lsTable & " "
                    ls_MStrSQL += "WHERE (" & lsFieldName & " IS NOT NULL) "
                    ls_MStrSQL += "AND (" & lsFieldName & " <> '');"
                ' Maps EmployeeProjectData priorities 100, 80, 60, 40 and 0 to Urgent, High,
                ' Medium, Low and No Priority. The descending sort lists Urgent first, and any
                ' other value gets a NULL label.
                Case "Allocation Priority"
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_MStrSQL = "SELECT DISTINCT SWITCH(Priority=100,'Urgent',Priority=80,'High',Priority=60,'Medium',Priority=40,'Low',Priority=0,'No Priority') AS [Allocation Priority],Priority"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM EmployeeProjectData WHERE Priority IS NOT NULL ORDER BY Priority DESC;"
                    Else
                        ls_MStrSQL = "SELECT DISTINCT CASE Priority "
                        ls_MStrSQL += "WHEN  100 THEN 'Urgent' "
                        ls_MStrSQL += "WHEN  80 THEN 'High' "
                        ls_MStrSQL += "WHEN 60 THEN 'Medium' "
                        ls_MStrSQL += "WHEN 40 THEN 'Low' "
                        ls_MStrSQL += "WHEN 0 THEN 'No Priority' "
                        ls_MStrSQL += "END "
                        ls_MStrSQL += "As [Allocation Priority],Priority"
                        ls_MStrSQL += ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_MStrSQL += "FROM EmployeeProjectData WHERE Priority IS NOT NULL ORDER BY Priority DESC;"
                    End If

            End Select
            ' Packs the result. Slot 0 holds the SQL, slot 1 the entry table, and slots 2 and 3
            ' the flags as text. Example: the Activity Billable caption returns the SQL, the entry
            ' table as initialized, "-1" and "-1", with slot 4 left as Nothing.
            ls_Return(0) = ls_MStrSQL
            ls_Return(1) = ls_EntryTable
            ls_Return(2) = li_CustomValues
            ls_Return(3) = li_IsNumericValue
            Return ls_Return

        Catch
        End Try
    End Function

End Class
