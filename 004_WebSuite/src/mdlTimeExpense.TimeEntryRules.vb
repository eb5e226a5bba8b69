' Works out how much of a project's contract amount has been used, from time entries and expense
' logs, and checks a proposed time entry against security settings, company settings and project
' rules before it is saved. gp_ContractAmountSpent runs one of four SQL aggregations, chosen by
' two flags, and hands back a full amount and an evaluated amount through ByRef parameters.
' gf_CheckTimeEntryRules runs its checks in a fixed order and returns the first failure message,
' or an empty string when every check passes. Once it gets past the date checks, it builds the
' TimeEntry object in pObj and loads that object's Activity, Employee and Project tables, so the
' caller receives a prepared object. Both routines read the database connection and other values
' from the session under keys such as "cnGlobal".
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.HttpContext
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Web.UI
Imports System.Math

Partial Public Module mdlTimeExpense

#Region " New Functions 4.5 "

    ''' <summary>
    ''' Every time-entry amount is hours times bill rate plus tax on that. For example, 10 hours at
    ''' 50 with taxes 5, 3 and 0 gives 500 + 500*0.08 = 540. pFullAmount always uses every non-extra
    ''' time row. pAmountSpent equals pFullAmount unless pEvaluateTEELBillableOnly is True, in which
    ''' case a second query limits it to billable rows.
    ''' </summary>
    Public Sub gp_ContractAmountSpent(ByVal pProjectID As String, _
                                        ByVal pEvaluateTEELBillableOnly As Boolean, _
                                        ByVal pExpPartOfContractAmt As Boolean, _
                                        ByRef pAmountSpent As Double, _
                                        ByRef pFullAmount As Double)

        Dim sSQL As String = ""
        Dim cnAmount As Double

        'Monthly Contract Amount Spent
        'Full TE and EL or EL Billable = true
        'Full TE and EL or EL Billable = false

        pProjectID = Replace(pProjectID, "'", "''")

        pAmountSpent = 0
        pFullAmount = 0

        ' With pExpPartOfContractAmt False, expenses count at raw cost (ELCost*ELUnits) for all
        ' non-extra rows, with no markup or tax.
        If pExpPartOfContractAmt = False Then
            If pEvaluateTEELBillableOnly = False Then

                sSQL = "SELECT SUM(Amount) AS AmountSpent"
                sSQL = sSQL & " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                sSQL = sSQL & " FROM TimeEntry Where TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                ' UNION ALL keeps both partial sums even when they are equal. A plain UNION would
                ' merge two identical rows, such as two sums of 540, and the outer SUM would then
                ' count only one.
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM(ELCost*ELUnits) as Amount"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"
                ' No billable filter applies in this branch, so the one result feeds both outputs.
                cnAmount = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"), "Double")
                pFullAmount = cnAmount
                pAmountSpent = cnAmount

            Else
                'Monthly Contract Amount Spent
                'Full TEEL and TEEL billable only 

                sSQL = "SELECT SUM(Amount) AS AmountSpent"
                sSQL = sSQL & " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                sSQL = sSQL & " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM(ELCost*ELUnits) as Amount"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"
                cnAmount = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"), "Double")
                pFullAmount = cnAmount


                'Billable only TEEL
                'With extra cost to be billed that too

                sSQL = "SELECT SUM(Amount) AS EvalAmount"
                sSQL = sSQL & " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                ' TEBill=-1 and ELBillable=-1 select the rows flagged true, because Access/Jet
                ' stores True as -1.
                sSQL = sSQL & " FROM TimeEntry WHERE TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                ' Billable expenses are priced with markup and then tax. For example, cost 100 for
                ' 2 units with markup 10 and taxes totalling 5 gives 200*1.1*1.05 = 231.
                sSQL = sSQL & " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"
                cnAmount = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"), "Double")
                pAmountSpent = cnAmount
            End If
        Else

            ' With pExpPartOfContractAmt True, expenses split into two parts. Non-billable rows
            ' count at raw cost whatever their ELXtra value, and billable non-extra rows count
            ' with markup and tax.
            If pEvaluateTEELBillableOnly = False Then

                'Contract amount spent including non billable expenses
                'Full TE and EL 

                sSQL = "SELECT SUM(Amount) AS AmountSpent"
                sSQL = sSQL & " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                sSQL = sSQL & " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM(ELCost*ELUnits)  as Amount"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ELBillable=0 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount"
                sSQL = sSQL & " From ExpenseLog"
                sSQL = sSQL & " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"
                cnAmount = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"), "Double")
                pFullAmount = cnAmount
                pAmountSpent = cnAmount

            Else

                'Contract Amount spent including TE, non-billable EL and billable only EL

                sSQL = "SELECT SUM(Amount) AS AmountSpent"
                sSQL = sSQL & " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                sSQL = sSQL & " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM(ELCost*ELUnits)  as Amount"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ELBillable=0 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"
                cnAmount = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"), "Double")
                ' This total feeds only pFullAmount. pAmountSpent comes from the narrower query
                ' that follows.
                pFullAmount = cnAmount

                ' The evaluated amount leaves out non-billable time and all non-billable expenses,
                ' so it counts only what can be billed.
                sSQL = "SELECT SUM(Amount) AS EvalAmount"
                sSQL = sSQL & " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                sSQL = sSQL & " FROM TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & " UNION ALL"
                sSQL = sSQL & " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount"
                sSQL = sSQL & " FROM ExpenseLog Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "'"
                sSQL = sSQL & ") AS Q1;"
                cnAmount = gf_ExecuteQueryScalar(sSQL, Current.Session("cnGlobal"), "Double")
                pAmountSpent = cnAmount

            End If
        End If
    End Sub

#Region " Check TE Saving Criteria "

    ''' <summary>
    ''' Returns "" when the entry may be saved, otherwise a user-facing reason. A non-empty TEID
    ''' marks an update of an existing entry. pObj is replaced with a new TimeEntry partway through,
    ''' and it is set to Nothing when an approved entry may not be changed.
    ''' </summary>
    Public Function gf_CheckTimeEntryRules(ByRef pObj As BQWS_TimeEntry.TimeEntry, _
                                           ByVal pTEdate As String, _
                                           ByVal pEmployeeID As String, _
                                           ByVal pActivityID As String, _
                                           ByVal paHours As String, _
                                           ByVal pProjectID As String, _
                                           ByVal pDescription As String, _
                                           ByVal pMemo As String, _
                                           Optional ByVal TEID As String = "") As String
        Dim sStopAtCtrlMessg As String
        Dim sQuery As String
        Dim dayDifference As Integer
        Dim nMinPeriod As Integer
        Dim nMaxPeriod As Integer
        Dim sMessg As String
        Dim sMessg1 As String
        Dim sMessg2 As String

        Dim dr As IDataReader
        Dim nProjBudgetID As String
        Dim nProjUseEmployeeBudgetOnly As Short
        Dim sConstraintError As String

        ' Each call needs the add permission, updates included, because this check runs before the
        ' TEID test.
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 3) = False Then
            Return "Your security settings do not allow to add new time entries."
        End If

        If TEID <> "" AndAlso gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 1) = False Then
            Return "Your security settings do not allow to update existing entries."
        End If

        Dim sDateCheck As Boolean = True
        Dim sOldUrl As String
        '18.2.3 debug - To capture Page URL to differentiate request from Add Edit and  
        'TE Batch Update page for modification of negative time entries and Zero hour entry
        Dim appPage As Page = HttpContext.Current.CurrentHandler
        sOldUrl = ""
        ' TryCast leaves appPage as Nothing when the current handler is not a Page. In that case
        ' the referrer stays "", and the required-field check applies with no exemption.
        appPage = TryCast(Current.Handler, Page)
        Try
            'Get the url of the referring page
            If appPage IsNot Nothing Then
                sOldUrl = appPage.Request.UrlReferrer.ToString()
            End If

            'Validate for required fields
            If pEmployeeID = "" OrElse pProjectID = "" OrElse pActivityID = "" Then
                sMessg = "Please enter required fields."
                If sOldUrl = "" Then
                    Return sMessg
                ElseIf Not (sOldUrl.Contains("TimeEntryBatchChange.aspx")) Then
                    Return sMessg
                End If
            End If

        Catch ex As Exception
            If pEmployeeID = "" OrElse pProjectID = "" OrElse pActivityID = "" Then
                sMessg = "Please enter required fields."
                Return sMessg
            End If
        End Try

        ' Blank hours count as 0. Any other value is converted from US number format into the
        ' current culture's format before it is compared numerically.
        If paHours <> "" Then
            paHours = gf_ConvertUSNumToGlobalDecimal(paHours)
        Else : paHours = "0"
        End If
        Dim bPermitZeroEntry As Boolean
        ' The setting defaults to "0", which CBool turns into False, so zero-hour entries are
        ' refused unless the company setting is switched on.
        bPermitZeroEntry = CBool(gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))
        'Not allow zero hr entry     
        If bPermitZeroEntry = False And (paHours = 0) Then
            Return " Zero hour Time Entry is not allowed."
        End If

        Dim bNegativeAllowed As Boolean
        bNegativeAllowed = CBool(gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
        ' Negative hours are refused unless FRMTIMECARD_ALLOW_NEGATIVE_ENTRY is set. The default
        ' "0" keeps them blocked.
        If bNegativeAllowed = False And (paHours < 0 Or paHours < 0) Then
            Return "You are not allowed to record a negative time."
        End If

        sMessg = ""
        sMessg = pTEdate.Trim()
        ' An entry dated on or before the session closing date is refused. A blank date skips this
        ' test and leaves dayDifference at 0, so the range limits below also pass.
        If sMessg <> "" AndAlso CType(sMessg, Date) <= Current.Session("gs_ClosingDate") Then
            Return "Time Entries with date prior to the closing date are not permitted"
        End If

        If sMessg <> "" Then
            ' The difference is positive for past dates and negative for future ones. An entry 10
            ' days ago gives 10, and one 3 days ahead gives -3.
            dayDifference = DateDiff(DateInterval.Day, CType(sMessg, Date), CType(Now.ToShortDateString, Date))
        End If

        ' Holders of security setting 12 skip the date-range limits. For everyone else the limits
        ' are read fresh, defaulting to 365 days each way, and cached in the session.
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 12) = False Then
            Current.Session("DATE_ENT_OLDER") = gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
            Current.Session("DATE_ENT_GREATER") = gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
            nMinPeriod = CInt(Current.Session("DATE_ENT_OLDER"))
            nMaxPeriod = CInt(Current.Session("DATE_ENT_GREATER"))

            Select Case dayDifference
                Case 0
                Case Is > 0
                    ' The test is strictly greater than the limit. With a 365-day limit, an entry
                    ' exactly 365 days old passes and one 366 days old is refused.
                    If dayDifference > nMinPeriod Then
                        sMessg1 = "Your security settings restrict you from recording a time entry "
                        sMessg1 = sMessg1 & "that is more than " & CStr(nMinPeriod) & " days old."
                        Return sMessg1
                    End If
                Case Is < 0
                    If dayDifference * -1 > nMaxPeriod Then
                        sMessg2 = "Your security settings restrict you from recording a time entry "
                        sMessg2 = sMessg2 & "that is more than " & CStr(nMaxPeriod) & " days in advance."
                        Return sMessg2
                    End If
            End Select
        End If

        ' pObj is created only here, so any earlier return leaves the caller's object unchanged.
        If Current.Session("gs_DataProvider").ToString().ToUpper = "JET" Then
            pObj = New BQWS_TimeEntry.TimeEntry(Current.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            pObj = New BQWS_TimeEntry.TimeEntry(Current.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        'If not then check approval status of this TE before updation
        If TEID <> "" AndAlso gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 16) = False Then
            pObj.TEID = TEID
            pObj.GetTimeEntryDetails("")
            If pObj.IsApproved = -1 Then
                pObj = Nothing
                Return "Your security settings do not allow to update approved entries."
            End If
        End If

        ' Quotes are doubled because these IDs go into SQL literals and into the DataTable filter
        ' expression used below.
        Dim sSqlActivityID As String = Replace(pActivityID, "'", "''")
        Dim sSqlEmployeeID As String = Replace(pEmployeeID, "'", "''")
        Dim sSqlProjectID As String = Replace(pProjectID, "'", "''")

        ''Prepare data ...step-wise eliminating DB calls
        If pActivityID <> "" Then
            ' Each table is loaded once and stored on pObj, so the checks that follow, and the
            ' caller, reuse it without another query.
            pObj.ActivityTable = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), "SELECT * FROM Activity WHERE ActivityID='" & sSqlActivityID & "'", 0, 10, 10, False)
        End If
        If pEmployeeID <> "" Then
            pObj.EmployeeTable = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & sSqlEmployeeID & "'", 0, 10, 10, False)
        End If
        If pProjectID <> "" Then
            pObj.ProjectTable = gf_GetDataTable(CType(Current.Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & sSqlProjectID & "'", 0, 10, 10, False)
        End If

        'Check for Prevent EEL project setting
        If pObj.ProjectTable IsNot Nothing AndAlso Not IsDBNull(pObj.ProjectTable.Rows(0)("PreventTEEL")) AndAlso pObj.ProjectTable.Rows(0)("PreventTEEL") <> 0 Then
            ' Any non-null, non-zero PreventTEEL value on the project blocks saving entirely.
            Return "Prevent Time Entry/Expense Entry rule has been set for this project. Time Entry will not be saved."
        End If

        'Check whether memo is required for this project
        Dim bIsTEMemoRequired As Integer
        If pObj.ProjectTable IsNot Nothing Then
            ' Compute returns the column's maximum for the project row. Appending "" turns a null
            ' into an empty string, and Val turns that into 0, meaning no memo is required.
            bIsTEMemoRequired = Val(pObj.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & sSqlProjectID & "'") & "")
        End If

        If bIsTEMemoRequired AndAlso pMemo.Trim() = "" Then
            ' A required memo is also satisfied when the activity carries a non-empty AC_Memo.
            If pObj.ActivityTable IsNot Nothing AndAlso (pObj.ActivityTable.Rows(0)("AC_Memo") & "" <> "") Then
            Else
                Return "Memo is a required field."
            End If
        End If

        'Contract PS Check for Controlled Hours/Unit
        Dim nUnitsWorked As Double = 0
        ' The hours of this entry are added to the hours already recorded when the total is
        ' compared with the controlled limit.
        Dim nWorked As Double = CDbl(paHours)
        Dim nControlledHours As Double = 0
        Dim sNotifyMessage As String = ""
        Dim bControlledHoursNotification As Boolean

        ' After this call, the check below reads nUnitsWorked, nControlledHours and
        ' bControlledHoursNotification. The 0 and "" arguments go in as passed.
        gp_CheckControlHoursUnits(Current.Session, pProjectID, pEmployeeID, pActivityID _
                                                       , 0, nUnitsWorked, nControlledHours _
                                                    , bControlledHoursNotification, "", pTEdate)

        If bControlledHoursNotification = True Then
            ' With 40 controlled hours, 38 already worked and 3 entered, 40 - 41 = -1, so the
            ' limit is exceeded by 1. The entry is refused only when the project's StopatCtrlHrs
            ' reads "-1"; otherwise it passes this check.
            If nControlledHours > 0 AndAlso nControlledHours - (nUnitsWorked + nWorked) < 0 Then
                sStopAtCtrlMessg = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & sSqlProjectID & "';", Current.Session("cnGlobal"))
                If sStopAtCtrlMessg = "-1" Then
                    sNotifyMessage = "By recording this time you have exceeded the assigned " & nControlledHours.ToString() & " hours "
                    ' VB strings have no escape sequences, so \n stays as a backslash and an n in
                    ' the returned text.
                    sNotifyMessage = sNotifyMessage & "by " & CStr(nUnitsWorked + nWorked - nControlledHours) & " hours.\n"
                    sNotifyMessage += "The settings for this " & Current.Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the "
                    sNotifyMessage += "assigned hours. Please contact your supervisor."
                    Return sNotifyMessage
                End If
            End If
        End If

        'Code to check employee allowed to enter time entry against a project 
        'depending on the project setting for restrict time entry against project 
        'assigned to employees thru a budget 
        'if a budget is selected then employee using that budget can enter the time entry 
        'else any employees

        'Get project details
        nProjBudgetID = ""
        ' Budget restriction: when the project both has a BudgetID and is flagged to use budget
        ' employees only, the employee must belong to that budget.
        nProjUseEmployeeBudgetOnly = 0

        If pObj.ProjectTable IsNot Nothing AndAlso pObj.ProjectTable.Rows.Count > 0 Then
            nProjBudgetID = pObj.ProjectTable.Rows(0)("BudgetID") & ""
            ' The field value is converted to Short. A null leaves it at 0, so the restriction
            ' stays off.
            If Not IsDBNull(pObj.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly")) Then nProjUseEmployeeBudgetOnly = pObj.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & ""
        End If

        'if budget id exists then 
        dr = Nothing
        Try
            ' Comparing a Short with True converts True to -1, so only a stored value of -1 turns
            ' the restriction on.
            If nProjUseEmployeeBudgetOnly = True And nProjBudgetID <> "" Then
                Dim sSqlBudgetID As String = Replace(nProjBudgetID, "'", "''")
                sQuery = "SELECT EmployeeID FROM BudgetActivity WHERE "
                sQuery = sQuery & "BudgetID = '" & sSqlBudgetID & "' AND "
                sQuery = sQuery & "EmployeeID = '" & sSqlEmployeeID & "';"

                ' First the employee is looked for directly on the budget's activity rows.
                dr = gf_ExecuteReader(sQuery, Current.Session("cnGlobal"))
                'if employee not in budget then he / she cant record hours against this project 
                If Not dr.Read() Then
                    gp_CloseReader(dr)
                    ' If there is no direct match, membership of an employee group assigned on the
                    ' budget also qualifies. Only when both lookups miss is the entry refused.
                    sQuery = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                    sQuery = sQuery & "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                    sQuery = sQuery & "((BudgetActivity.BudgetID = '" & sSqlBudgetID & "') AND "
                    sQuery = sQuery & "(EmployeeGroupDetail.EmployeeID = '" & sSqlEmployeeID & "'));"
                    dr = gf_ExecuteReader(sQuery, Current.Session("cnGlobal"))

                    If Not dr.Read() Then
                        gp_CloseReader(dr)
                        sConstraintError = "You are not allowed to record time against this " & Current.Session("gs_Project_CusLabels_0") & ". REASON: The " _
                                            & Current.Session("gs_Project_CusLabels_0") & " has a " & Current.Session("Budget_CustomLabel") _
                                            & " associated to it. Also, the " & Current.Session("gs_Project_CusLabels_0") _
                                            & " settings have been restricted to time entry to those " & Current.Session("gs_Employee_CusLabels_0") _
                                            & " who are listed in the budget. Your " & Current.Session("gs_Employee_CusLabels_0") _
                                            & " id is not a part of that budget and therfore is restricted."
                        Return sConstraintError
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception here is reported through the handler, and the function then goes on to
            ' return "", so the entry passes this check.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Finally runs on every exit from the Try, including the early Return, so the last
            ' reader opened is always closed.
            gp_CloseReader(dr)
        End Try

        ' An empty string tells the caller that every check passed.
        Return ""
    End Function

#End Region

#End Region

End Module
