' Validates expense-log entries and answers related lookups. The main rule check takes the raw
' form values and applies the security, required-field, amount, date-window, project-prevention,
' memo and budget-membership rules in that order. It returns an empty string when every rule
' passes, or the message of the first rule that fails. Along the way it builds the ExpenseEntry
' the caller receives through the ByRef argument, and loads the expense, employee and project rows
' that the later project rules read. The other functions query the same session connection for a
' paid-bill link, a control's billable flag, classification lists and values, and whether a
' project's contract amount or prevent flag blocks new expense entries, which also leaves several
' Session flags describing the project's limit state.
Imports System.Web
Imports System.Web.UI
Imports System.Web.SessionState
Imports System.Data.OleDb
Imports WebSuite.BQExpenseLog
Partial Public Module mdlTimeExpense
    ''' <summary>
    ''' Checks run in order and stop at the first failure. pObj is replaced only after the date
    ''' checks pass, so a failure before that leaves the caller's reference as it was.
    ''' </summary>
    Public Function gf_CheckExpenseLogRules(ByRef pObj As ExpenseEntry,
                                            ByVal pELdate As String,
                                            ByVal pEmployeeID As String,
                                            ByVal pExpID As String,
                                            ByVal pUnits As String,
                                            ByVal pProjectID As String,
                                            ByVal pDescription As String,
                                            ByVal pMemo As String) As String

        ' Permission 1 of the expense-log module must be granted before any other check runs.
        If Not gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 1) Then
            Return "Your security settings do not allow to update existing entries."
        End If

        Dim blnCreateFlag As Boolean = True
        ' The referrer stays empty when the current handler is not a page or the request carries
        ' no referrer. In that case the required-field check below applies.
        Dim strRefURL As String = ""
        Dim currPage As Page = HttpContext.Current.CurrentHandler
        strRefURL = ""
        If currPage IsNot Nothing AndAlso currPage.Request.UrlReferrer IsNot Nothing Then
            strRefURL = currPage.Request.UrlReferrer.ToString
        End If

        'this code block is added for the Batch Change Page   
        'When PE change through website and then Change is done on the batch change page 
        'Then to avoid detection of change in the Project, Activity, Employee, Start Date and Start Time
        'the required fields are not checked

        If strRefURL <> "" AndAlso strRefURL.Contains("ExpenseLogBatchChange.aspx") Then

        Else
            ' Employee, project and expense ID must all be non-empty. The date and memo may still
            ' be blank at this point.
            If pEmployeeID = "" Or pProjectID = "" Or pExpID = "" Then
                Return "Please enter required fields."
            End If
        End If

        ' Units are converted before CDbl reads them in the checks below. A blank value becomes
        ' "0", so it fails the zero check unless zero entries are allowed.
        If pUnits <> "" Then
            pUnits = gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "0"
        End If

        Dim sPErDate As String = ""
        Dim dDiff As Integer

        'Check for Zero hour entry
        Dim blnAllowZeroEntry As Boolean
        ' The setting is read with "0" as the default argument and converted to Boolean. A false
        ' result means a zero amount is rejected, and the negative-amount setting below works the
        ' same way.
        blnAllowZeroEntry = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
        If Not blnAllowZeroEntry And CDbl(pUnits) = 0 Then
            Return " Zero hour Time Entry is not allowed."
        End If
        'Check for negative enties
        Dim blnAllowNegativeEntry As Boolean
        blnAllowNegativeEntry = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, "")
        If Not blnAllowNegativeEntry And (CDbl(pUnits) < 0 Or CDbl(pUnits) < 0) Then
            Return "You are not allowed to record a negative expenses."
        End If

        'validate the entered Work Entry Date
        sPErDate = ""
        ' A blank date skips the closing-date check. Otherwise an entry dated on or before
        ' Session("gs_ClosingDate") is rejected.
        sPErDate = pELdate.Trim
        If sPErDate <> "" Then
            If CDate(sPErDate) <= HttpContext.Current.Session("gs_ClosingDate") Then
                Return "Expense Entries with date prior to the closing date are not permitted"
            End If
        End If

        'Entered # of days difference
        If sPErDate <> "" Then
            ' dDiff counts the days from the entry date to today: an entry dated 10 days ago gives
            ' 10, and one dated 3 days ahead gives -3. With a blank date dDiff keeps its default
            ' of 0, so the window check below passes.
            dDiff = DateDiff(DateInterval.Day, CDate(sPErDate), CDate(Now.ToShortDateString))
        End If


        ' Users with permission 13 skip the date-window check. For everyone else, the backward and
        ' forward limits come from settings that default to 365 days, and both limits are also
        ' stored in the session.
        If Not gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 13) Then
            Dim iMaxOldDays As Integer
            Dim iMaxAdvDays As Integer

            HttpContext.Current.Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
            HttpContext.Current.Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

            iMaxOldDays = HttpContext.Current.Session("DATE_ENT_OLDER_EXP")
            iMaxAdvDays = HttpContext.Current.Session("DATE_ENT_GREATER_EXP")

            ' A dDiff of 0 (today) always passes. With both limits at 365, an entry 400 days old
            ' gives 400 > 365 and is rejected. One dated 400 days ahead gives -400, and -1 * -400
            ' = 400 > 365 is rejected as well.
            Select Case dDiff

                Case Is = 0
                Case Is > 0

                    If dDiff > iMaxOldDays Then
                        Dim sMsg As String
                        sMsg = "Your security settings restrict you from recording a expense entry "
                        sMsg = sMsg + "that is more than " & iMaxOldDays & " days old."
                        Return (sMsg)
                    End If

                Case Is < 0


                    If -1 * dDiff > iMaxAdvDays Then
                        Dim sMsg As String
                        sMsg = "Your security settings restrict you from recording a expense entry "
                        sMsg = sMsg + "that is more than " & iMaxAdvDays & " days in advance."
                        Return (sMsg)
                    End If

            End Select
        End If
        ' The provider string picks the database type: "JET" in any letter case means Access, and
        ' anything else means SQL.
        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            pObj = New BQExpenseLog.ExpenseEntry(HttpContext.Current.Session("cnGlobal"), DataBaseType.MSAccess)
        Else
            pObj = New BQExpenseLog.ExpenseEntry(HttpContext.Current.Session("cnGlobal"), DataBaseType.SQL)
        End If
        ' Each table is loaded only when its ID is non-empty and the matching record exists. The
        ' project checks below are skipped whenever ProjectTable is Nothing.
        If pExpID <> "" Then
            If gf_IsExpenseExists(pExpID.Trim) Then
                pObj.ExpenseTable = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM Expense WHERE ExpID='" & Replace(pExpID, "'", "''") & "'", 0, 10, 10, False)
            End If
        End If

        If pEmployeeID <> "" Then
            If gf_IsEmployeeExists(pEmployeeID.Trim) Then
                pObj.EmployeeTable = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployeeID, "'", "''") & "'", 0, 10, 10, False)
            End If
        End If

        If pProjectID <> "" Then
            If gf_IsProjectExists(pProjectID.Trim) Then
                pObj.ProjectTable = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'", 0, 10, 10, False)
            End If
        End If

        If Not pObj.ProjectTable Is Nothing Then
            ' A non-null, non-zero PreventTEEL on the project blocks the entry outright.
            If Not IsDBNull(pObj.ProjectTable.Rows(0)("PreventTEEL")) Then
                If pObj.ProjectTable.Rows(0)("PreventTEEL") <> 0 Then
                    Return "Prevent TimeEntry/ExpenseEntry rule has been set for this project. TimeEntry will not be saved."
                End If
            End If
        End If

        'Check for Memo Required
        Dim iExp_Memo_Required As Integer
        If Not pObj.ProjectTable Is Nothing Then
            ' Compute returns DBNull when no row matches. Appending "" turns that into an empty
            ' string and Val gives 0, so the memo is then not required.
            iExp_Memo_Required = Val(pObj.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & Replace(pProjectID, "'", "''") & "'") & "")
        End If

        If iExp_Memo_Required <> 0 Then
            If pMemo.Trim = "" Then
                ' A blank memo is still accepted when the loaded expense record has a non-empty
                ' Exp_Memo.
                If Not (pObj.ExpenseTable IsNot Nothing AndAlso (pObj.ExpenseTable.Rows(0)("Exp_Memo") & "") <> "") Then
                    Return "Memo is a required field."
                End If
            End If
        End If

        'Validate Budget
        Dim sProjBudgetID As String = ""
        Dim iUseEmpfromBudgetOnly As Short = 0

        If Not (pObj.ProjectTable Is Nothing) AndAlso (pObj.ProjectTable.Rows.Count > 0) Then

            sProjBudgetID = pObj.ProjectTable.Rows(0)("BudgetID") & "" ''Get the budget of the project selected
            ' A null Use_EmpfromBudgetOnly counts as 0, which leaves the budget-membership check
            ' off.
            iUseEmpfromBudgetOnly = If(IsDBNull(pObj.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly")), 0S, CShort(pObj.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & "")) ''Use employee from budget only?
        End If

        If iUseEmpfromBudgetOnly = True And sProjBudgetID <> "" Then ''If the 'User Employee from budget only' option is selected  
            ' The employee passes if listed directly on the project's budget. Group membership is
            ' tried only when this first query returns no row.
            Dim sSql As String = "SELECT EmployeeID FROM BudgetExpense WHERE "
            sSql = sSql & "BudgetID = '" & Replace(sProjBudgetID, "'", "''") & "' AND "
            sSql = sSql & "EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
            Dim pdrResults As IDataReader = Nothing

            Try
                pdrResults = gf_ExecuteReader(sSql, HttpContext.Current.Session("cnGlobal"))
                'If records exists in the BudgetExpense with the employee and budget then return
                If Not pdrResults.Read Then
                    ' The first reader is closed before the variable is pointed at the second
                    ' query. The Finally block then closes whichever reader is current.
                    gp_CloseReader(pdrResults)
                    sSql = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                    sSql = sSql & "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                    sSql = sSql & "((BudgetExpense.BudgetID = '" & Replace(sProjBudgetID, "'", "''") & "') AND "
                    sSql = sSql & "(EmployeeGroupDetail.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "'));"
                    ' This query filters by employee. The entry passes only when the employee is a
                    ' member of a group on the budget, and the message below is returned otherwise.
                    pdrResults = gf_ExecuteReader(sSql, HttpContext.Current.Session("cnGlobal"))

                    'If records exists in the BudgetExpense with EmployeeGroup and the employeegroupdetail tbl and if the
                    'emp id doesn't exist then allow only to save else restrict
                    If Not pdrResults.Read Then
                        gp_CloseReader(pdrResults)
                        ' The message is assembled from the session's custom labels for project,
                        ' budget and employee.
                        Dim strMsg As String = "You are not allowed to record expense against this " & HttpContext.Current.Session("gs_Project_CusLabels_0") & ". REASON: The " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " has a " & HttpContext.Current.Session("Budget_CustomLabel") & " associated to it. Also, the " & HttpContext.Current.Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & HttpContext.Current.Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted."

                        'Return to the calling page if the records exists in the BudgetExpense tbl and else the EmpId doesn't exist with the budget 
                        Return strMsg
                    End If
                End If

            Catch ex As Exception
                ' A query failure is handed to gp_ExceptionHandler, and the function then falls
                ' through to return an empty string, the same result as passing.
                gp_ExceptionHandler(ex, False, "")

            Finally
                gp_CloseReader(pdrResults)

            End Try

        End If

        ' Reaching this line means no rule failed.
        Return ""


    End Function
    ''' <summary>
    ''' Returns whether the accounting object reports the entry pTEELID as linked to a paid bill.
    ''' When it is, pMessage names the bill by APID if one was reported, otherwise the check by
    ''' CMID, otherwise it uses generic text. Both IDs start empty, so an ID still empty afterwards
    ''' means none was reported.
    ''' </summary>
    Public Function gf_TEELLinkedToAP(ByVal pTEELID As String, Optional ByRef pMessage As String = "") As Boolean
        Dim APID As String = ""
        Dim CMID As String = ""
        Dim objAccounting As MeldaZa.BQAccounting.BQAccounting
        objAccounting = fp_IntializeAccountingDll()
        Dim blnFlag As Boolean = objAccounting.IsLinkedToPaidAP(pTEELID, APID, CMID)
        If blnFlag Then
            If APID <> String.Empty Then
                ' The vendor label is the first element of the session value VNDRCustonLabel.
                pMessage = "Some of the field(s) cannot be edited, entry is linked to a " & HttpContext.Current.Session("VNDRCustonLabel")(0) & " Bill " & APID & "."
            Else
                If CMID <> String.Empty Then
                    pMessage = "Some of the field(s) cannot be edited, entry is linked to a " & HttpContext.Current.Session("CMainCheck") & " " & CMID & "."
                Else
                    pMessage = "Some of the field(s) cannot be edited, entry is linked to a " & HttpContext.Current.Session("CMainCheck")
                End If

            End If

        End If
        objAccounting.Dispose()
        Return blnFlag
    End Function
    ''' <summary>
    ''' Reads the Billable column of one control row. A controlTable of "EMPLOYEECONTROL" (exact
    ''' case) queries EmployeeControl by employee, and any other value queries ProjectControl by
    ''' project. ID is the employee or project, pItemId the control and pControlType its numeric
    ''' type.
    ''' </summary>
    Public Function gf_GetControlBillableFlag(ByVal controlTable As String, ByVal ID As String, ByVal pItemId As String, ByVal pControlType As Integer) As String
        Dim Status As String = ""
        Dim strSQL As String = ""
        If controlTable = "EMPLOYEECONTROL" Then
            strSQL = "SELECT Billable FROM EmployeeControl WHERE (EmployeeID='" & Replace(ID, "'", "''") & "' AND ControlID='" & Replace(pItemId, "'", "''") & "' AND ControlType=" & pControlType & ");"
        Else
            strSQL = "SELECT Billable FROM ProjectControl WHERE (ProjectID='" & Replace(ID, "'", "''") & "' AND ControlID='" & Replace(pItemId, "'", "''") & "' AND ControlType=" & pControlType & ");"
        End If

        Status = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
        Return Status

    End Function
    ''' <summary>
    ''' Builds one list of classification names in a column named ID, drawn from fee schedule
    ''' details, project controls and employee titles, with nulls dropped. "TE" picks the time
    ''' schedule details, and any other value picks the expense ones. Returns Nothing if the query
    ''' fails.
    ''' </summary>
    Public Function gf_GetClassificationTE_EL(ByVal Entrytype As String) As DataTable
        Try
            Dim strSQL As String = "SELECT DISTINCT(Classification)AS ID FROM ("
            If Entrytype = "TE" Then
                strSQL = strSQL & "SELECT DISTINCT(Classification) FROM FeeScheduleDetail "
            Else
                strSQL = strSQL & "SELECT DISTINCT(Classification) FROM FeeScheduleDetailExp "
            End If
            strSQL = strSQL & "UNION "
            strSQL = strSQL & "SELECT DISTINCT(Classification) FROM ProjectControl "
            strSQL = strSQL & "UNION "
            ' UNION already removes duplicates across the three sources. The outer DISTINCT and
            ' WHERE then work on the combined set under the alias [Query].
            strSQL = strSQL & "SELECT DISTINCT(EmpTitle) AS Classification From Employee) [Query] WHERE Classification is not null;"
            Return gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), strSQL, 0, 0, 0, True)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' A non-empty pClassificationValue is returned unchanged. Otherwise the project-control
    ''' classification for this employee is tried first, with the employee's title as the fallback.
    ''' On an exception the value reached so far is returned.
    ''' </summary>
    Public Function gf_GetClassification(ByVal pClassificationValue As String, ByVal pProjectID As String, ByVal pEmpID As String) As String
        Try
            Dim strSQL As String
            If pClassificationValue = "" Then
                Dim strClassification As String = ""
                ' Project controls are consulted only when the project's ProjectControlOff reads
                ' "0". Rows are matched with ControlType 1 and the employee ID as ControlID.
                If gf_ExecuteQueryScalar("SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'", HttpContext.Current.Session("cnGlobal")) = "0" Then
                    strSQL = "SELECT Classification FROM Projectcontrol WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "' AND ControlID = '" & Replace(pEmpID, "'", "''") & "' AND ControlType = 1 "
                    strClassification = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
                End If
                If strClassification = "" Then
                    ' Appending "" makes a null title an empty string, which is then returned as
                    ' the classification.
                    pClassificationValue = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID='" & Replace(pEmpID, "'", "''") & "'", HttpContext.Current.Session("cnGlobal")) & ""
                Else
                    pClassificationValue = strClassification
                End If
            End If

            Return pClassificationValue
        Catch ex As Exception
            Return pClassificationValue
        End Try
    End Function
    ''' <summary>
    ''' Finds the classification that a project's time fee schedule gives an employee on an
    ''' activity. Detail rows match the activity directly or through its activity group, and the
    ''' employee directly or through an employee group. ORDER BY PriorityNumber puts the lowest
    ''' number first. Returns an empty string when the project has no FSID or the query fails.
    ''' </summary>
    Public Function gf_CheckSFSClassification(ByVal pProjectID As String, ByVal pActivityID As String, ByVal pEmployeeID As String) As String
        Try
            Dim strFSID As String = gf_ExecuteQueryScalar("SELECT FSID FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
            Dim strSql As String = ""
            Dim strClassification As String = ""
            If strFSID <> "" Then
                strSql = "SELECT fsd.Classification "
                strSql = strSql & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                strSql = strSql & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                strSql = strSql & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strSql = strSql & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strSql = strSql & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                strSql = strSql & " WHERE ((FSID = '" & Replace(strFSID, "'", "''") & "') "
                strSql = strSql & " AND ((fsd.ActivityID = '" & Replace(pActivityID, "'", "''") & "' OR "
                strSql = strSql & "ActivityGroupDetail.ActivityID = '" & Replace(pActivityID, "'", "''") & "') AND "
                strSql = strSql & "(fsd.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "' OR "
                strSql = strSql & "EmployeeGroupDetail.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                strClassification = gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
                Return strClassification
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Works like the time fee schedule lookup, but uses the project's FSExpID,
    ''' FeeScheduleDetailExp and expense groups (XGID) keyed by the expense ID. Employee matching
    ''' and priority order are the same.
    ''' </summary>
    Public Function gf_CheckEFSClassification(ByVal pProjectID As String, ByVal pExpenseID As String, ByVal pEmployeeID As String) As String
        Try
            Dim strFSExpID As String = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
            Dim strSql As String = ""
            Dim strClassification As String = ""
            If strFSExpID <> "" Then
                strSql = "SELECT fsd.Classification"
                strSql = strSql & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                strSql = strSql & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                strSql = strSql & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                strSql = strSql & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                strSql = strSql & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                strSql = strSql & " WHERE ((FSExpID = '" & Replace(strFSExpID, "'", "''") & "') "
                strSql = strSql & " AND ((fsd.ExpID = '" & Replace(pExpenseID, "'", "''") & "' OR "
                strSql = strSql & "ExpenseGroupDetail.ExpID = '" & Replace(pExpenseID, "'", "''") & "') AND "
                strSql = strSql & "(fsd.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "' OR "
                strSql = strSql & "EmployeeGroupDetail.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                strClassification = gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
                Return strClassification
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns True when a new expense entry for the project is blocked, with the reason in
    ''' rtnMessage. It reads the project row through Conn and sets opCurrProjFS to the project's
    ''' expense fee schedule. It also records in the passed session whether the contract is over,
    ''' whether stopping at the limit applies and whether the prevent-expense rule is on.
    ''' </summary>
    Public Function gf_CheckLockContractAmount(ByVal Session As HttpSessionState, ByVal pProjectID As String, ByRef Conn As OleDbConnection, ByVal pContractAmountSpentByCurrentEntry As Double,
                                                    ByVal pOriginalTotalAmount As Double,
                                            Optional ByRef IsBillable As Short = -1,
                                            Optional ByRef rtnMessage As String = "",
                                            Optional ByRef opCurrProjFS As String = "") As Boolean

        Dim strSql As String
        Dim pdrResults As IDataReader
        Dim dblProjRevenue As Double
        Dim dblProjectContractAmt As Double
        Dim dblProjectContractAmtSpent As Double
        Dim OverContractAmt As Boolean = False
        strSql = "SELECT * FROM PROJECT WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'"
        pdrResults = Nothing

        Try

            pdrResults = gf_ExecuteReader(strSql, Conn)

            If pdrResults.Read Then

                If Not IsDBNull(pdrResults("calc_TotalLaborBillAmtWOExtra")) Then
                    dblProjRevenue = pdrResults("calc_TotalLaborBillAmtWOExtra")
                Else
                    dblProjRevenue = 0
                End If

                Dim dblNonReimbExpCost As Double
                If Not (IsDBNull(pdrResults("calc_TotNonReimbExpCost"))) Then
                    dblNonReimbExpCost = CDbl(pdrResults("calc_TotNonReimbExpCost"))
                Else
                    dblNonReimbExpCost = 0
                End If

                If Not IsDBNull(pdrResults("ProjectConAmt")) Then
                    dblProjectContractAmt = CDbl(pdrResults("ProjectConAmt"))
                Else
                    dblProjectContractAmt = 0
                End If

                If Not IsDBNull(pdrResults("FSExpID")) Then
                    opCurrProjFS = pdrResults("FSExpID")
                Else
                    opCurrProjFS = ""
                End If


                If Not IsDBNull(pdrResults("StopatLimit")) Then
                    ' Any non-null StopatLimit sets ELStopAtLimit here. The over-contract branch
                    ' below also requires it to be non-zero before blocking.
                    Session("ELStopAtLimit") = True
                Else
                    Session("ELStopAtLimit") = False
                End If

                Session("IsContractAmtOver") = False
                ' A contract amount of 0 or null turns the over-contract test off.
                If Not (dblProjectContractAmt = 0) Then

                    gp_ContractAmountSpent(pProjectID.Trim, HttpContext.Current.Session("EVALTEBILLABLEHRSONLY"), Session("ExpPartofContract"), dblProjectContractAmtSpent, 0)

                    ' The current entry's amount is added and the edited entry's original amount
                    ' subtracted, so an edit counts only its change. Example: contract 10000,
                    ' spent 9500, entry now 800 and formerly 200 gives 9500 + 800 - 200 = 10100,
                    ' which exceeds 10000.
                    dblProjectContractAmtSpent = dblProjectContractAmtSpent + pContractAmountSpentByCurrentEntry - pOriginalTotalAmount

                    If dblProjectContractAmt < dblProjectContractAmtSpent Then

                        Session("IsContractAmtOver") = True
                        ' Going over the contract with a non-zero StopatLimit blocks the entry,
                        ' and the wording depends on whether expenses are part of the contract.
                        ' Without that stop, the project's SkipELEVal is copied into the session.
                        If Not IsDBNull(pdrResults("StopatLimit")) AndAlso pdrResults("StopatLimit") <> 0 Then
                            Session("ELStopAtLimit") = True
                            OverContractAmt = True
                            If Session("ExpPartofContract") = True Then
                                rtnMessage = "Settings for this project prevent expense entries when over-budget."
                            Else
                                rtnMessage = "Settings for this project prevent non-billable entries when over-budget."
                            End If

                        ElseIf pdrResults("SkipELEVal") = 0 Then
                            Session("SkipELEVal") = False
                        Else
                            Session("SkipELEVal") = True
                        End If

                    End If
                End If

                ' PreventEL is checked after the contract test, so when both apply its message
                ' replaces the over-budget one. The result is True either way.
                If Not IsDBNull(pdrResults("PreventEL")) AndAlso pdrResults("PreventEL") <> 0 Then
                    rtnMessage = "You cannot record entries, because Prevent EL rule is set ON for the selected project."
                    OverContractAmt = True
                    Session("PreventEL") = True
                Else
                    Session("PreventEL") = False
                End If

            End If


        Catch ex As Exception
            ' On a failure the exception goes to gp_ExceptionHandler, and whatever OverContractAmt
            ' held by then is returned.
            gp_ExceptionHandler(ex, False, "")

        Finally
            gp_CloseReader(pdrResults)

        End Try

        Return OverContractAmt
    End Function

End Module
