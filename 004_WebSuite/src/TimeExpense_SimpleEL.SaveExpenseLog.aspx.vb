' Validates one expense-log entry and records it, returning True only when the entry's insert
' reports success. Checks run in this order: the date against the closing date and the session day
' limits, negative values, whether the project and item are active, whether the expense item
' exists and, for budget-restricted projects, whether the employee belongs to the budget. A
' BQExpenseLog.ExpenseEntry is then filled with billable status, accounts, class, memo flags and
' unit or amount costing, drawn from the Expense and Project rows, session values and page
' controls. InsertExpenseLog is called next, and its results return through the ByRef message,
' entry ID and charged amount, while inserted GUIDs accumulate in fs_InsertedGUIDArray.
Imports System.Data.OleDb
Imports BQTimeLock2015
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Mail

Partial Class TimeExpense_SimpleEL
    Inherits BasePage

    ''' <summary>
    ''' Every early exit returns False and leaves pELID and calcultedCost as the caller passed them.
    ''' Only text placed in rtnMessage reaches the user, and several exits below set none.
    ''' </summary>
    Private Function saveExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, _
                                    ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByRef rtnMessage As String, ByVal pMemo As String, _
                                    ByVal pELMoreOptions As String, Optional ByRef pELID As String = "", Optional ByRef calcultedCost As String = "") As Boolean
        Dim lDate As String = pDate
        Dim lb_RecordStatus As Boolean
        Dim lds_DataSet As DataSet
        Dim lastupdated As Date
        Dim lbAllowExceeding As Boolean
        Dim ldrData As DataRow
        Dim lsSql As String
        Dim lsExpenseAccountID As String
        Dim lsProjectControlOff As String
        Dim lsBillable As String
        Dim lsExpPartofContract As String
        Dim lbZeroHour As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "")

        ' Empty units and cost both default to "1". Other values are converted from US number
        ' format to the global decimal format before any numeric use.
        If pUnits <> "" Then
            pUnits = gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If
        If pCost <> "" Then
            pCost = gf_ConvertUSNumToGlobalDecimal(pCost)
        Else
            pCost = "1"
        End If

        ' Entries dated on or before the session closing date are refused. Exit Function returns
        ' the Boolean default, False.
        If CDate(lDate) <= Session("gs_ClosingDate") Then
            rtnMessage = "Expense Entries with date prior to the closing date are not permitted."
            Exit Function
        End If

        ' Positive values mean the entry is in the past and negative values mean the future. For
        ' an entry dated three days ago the value is 3, so a DATE_ENT_OLDER_EXP of 2 refuses it
        ' while 3 accepts it, because the test is strictly greater.
        Dim li_DaysDiff As Integer = DateDiff(DateInterval.Day, CDate(lDate), CDate(Now.ToShortDateString))
        ' The session flag lets some users bypass both day limits.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            Dim liDateEntryOlderDEF As Integer = Session("DATE_ENT_OLDER_EXP")
            Dim liDateEntryGreaterDEF As Integer = Session("DATE_ENT_GREATER_EXP")
            Select Case li_DaysDiff
                Case Is = 0
                'No need to check
                Case Is > 0 'Check to Ensure the date is not longer than OLDER_DEF days ago. 
                    If li_DaysDiff > liDateEntryOlderDEF Then
                        Dim lsMessage As String = "Your security settings restrict you from recording a expense entry "
                        lsMessage = lsMessage & "that is more than " & liDateEntryOlderDEF & " days old."
                        rtnMessage = lsMessage
                        Return False
                    End If
                Case Is < 0 'Check to ensure the date is not more than GREATER_DEF days in the future.
                    ' Negating gives the number of days ahead. For example, an entry five days
                    ' ahead gives -5, which is refused when DATE_ENT_GREATER_EXP is 4.
                    If -li_DaysDiff > liDateEntryGreaterDEF Then
                        Dim lsMessage As String = "Your security settings restrict you from recording a expense entry "
                        lsMessage = lsMessage & "that is more than " & liDateEntryGreaterDEF & " days in advance."
                        rtnMessage = lsMessage
                        Return False
                    End If
            End Select
        End If

        ' When negative entries are not allowed, a negative units or cost value ends the save with
        ' False and sets no message.
        if Session("AllowNegTE") = False And (pUnits < 0 Or pCost < 0) Then
            Exit Function
        End If

        ' A non-empty result from the activity check stops the save, but that text is not copied
        ' into rtnMessage here.
        if IsProjectOrItemID_Active(pProject, pExpense, False) <> "" then
            Exit Function
        End If

        ' rtnMessage is ByRef, so any text the caller passes in stops the save at this point.
        ' Callers must clear it before each call.
        If rtnMessage <> "" then
            Exit Function
        End If

        Dim objExpenseTable As DataTable

        lsExpenseAccountID = pExpense
        Dim loELData As BQExpenseLog.ExpenseEntry
        ' A provider of "JET" selects the MSAccess database type, and every other provider uses
        ' SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" then
            loELData = New BQExpenseLog.ExpenseEntry(Session("cnGlobal"), BQExpenseLog.DataBaseType.MSAccess)
        else
            loELData = New BQExpenseLog.ExpenseEntry(Session("cnGlobal"), BQExpenseLog.DataBaseType.SQL)
        End If

        ' Single quotes in the expense ID are doubled before being embedded in the query. An empty
        ' result ends the save with a message.
        loELData.ExpenseTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
        loELData.PurchaseTaxFlag = hdnCostIncludesPurchaseTax.Value

        If loELData.ExpenseTable.Rows.Count = 0 Then
            rtnMessage = "The expense item does not exist in the system. Please enter the approporiate expense item value."
            Exit Function
        End If

        ' Employee and project rows are loaded only when cmbViewBy is on its first or second
        ' option.
        If (cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1) Then
            loELData.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            loELData.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        End If

        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "1" Then
            Dim lsBudgetID As String = ""
            Dim lbUse_EmpfromBudgetOnly As Short = 0
            Dim lsSQLstring As String = ""
            ' A DBNull Use_EmpfromBudgetOnly leaves the restriction off (0). A missing BudgetID
            ' leaves lsBudgetID empty.
            If Not loELData.ProjectTable Is Nothing And loELData.ProjectTable.Rows.Count > 0 Then
                lsBudgetID = loELData.ProjectTable.Rows(0).Item("BudgetID") & ""
                If Not IsDBNull(loELData.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly")) Then lbUse_EmpfromBudgetOnly = loELData.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & ""
            End If
            ' The restriction applies only when the flag is set and the project has a budget.
            ' Membership is first checked directly in BudgetExpense, then through employee groups
            ' joined on EGID. Both checks use loELData.EmployeeID.
            If lbUse_EmpfromBudgetOnly = True And Not lsBudgetID = "" Then
                lsSQLstring = "SELECT EmployeeID FROM BudgetExpense WHERE "
                lsSQLstring = lsSQLstring & "BudgetID = '" & Replace(lsBudgetID, "'", "''") & "' AND "
                lsSQLstring = lsSQLstring & "EmployeeID = '" & Replace(loELData.EmployeeID, "'", "''") & "';"
                Dim loDRTemp As IDataReader = Nothing
                ' Any exception in either lookup is reported through rtnMessage and stops
                ' the save. The Finally closes the reader on every path, including the
                ' Return False below.
                Try

                    loDRTemp = gf_ExecuteReader(lsSQLstring, Session("cnGlobal"))
                    If loDRTemp.Read() Then
                        'Found the record, hence permission granted
                        gp_CloseReader(loDRTemp)
                    Else
                        gp_CloseReader(loDRTemp)
                        'Double Check by fetching employeeid for the respective associated groups belonging to the Budget - Ticket 1019651
                        lsSQLstring = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                        lsSQLstring += "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                        lsSQLstring = lsSQLstring & "((BudgetExpense.BudgetID = '" & Replace(lsBudgetID, "'", "''") & "') AND (EmployeeGroupDetail.EmployeeID = '" & Replace(loELData.EmployeeID, "'", "''") & "'));"
                        loDRTemp = gf_ExecuteReader(lsSQLstring, Session("cnGlobal"))

                        If loDRTemp.Read() Then
                            'Found the record, hence permission granted
                        Else
                            ' The refusal text is built from the session's custom labels for
                            ' project, budget and employee.
                            rtnMessage = "You are not allowed to record expenses against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to log expenses to the " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and hence restricted."
                            Return False
                        End If
                        gp_CloseReader(loDRTemp)
                    End If

                Catch FNFExcep As Exception
                    rtnMessage = FNFExcep.Message
                    Return False
                Finally
                    gp_CloseReader(loDRTemp)
                End Try
            End If

        End If

        ' The description is applied only when the session allows editing, and it is cut to its
        ' first 100 characters. For example, a 130-character text keeps characters 1 to 100.
        If Session("gi_ELAllowDescriptionEdit") = True Then
            If Not pELDescription = String.Empty Then
                If pELDescription.Length > 100 Then
                    pELDescription = pELDescription.Substring(0, 100)
                End If
            End If
            loELData.Description = pELDescription
        End If

        ' Billable starts from the expense item's ExpBillable. The AJAX cache and the control
        ' tables below may each override it in turn.
        loELData.Billable = loELData.ExpenseTable.Rows(0)("ExpBillable")


        ' The cached expense list is searched for a row whose ID starts with the expense ID
        ' followed by " |. ". Its text is split on that separator. For example, "TRAVEL |. Travel
        ' |. NB" gives a third part of "NB", so Billable becomes 0; any other third part gives -1.
        If Not Session("ExpenseTableAJAX") Is Nothing Then
            Dim lDtAllExpense As DataTable
            lDtAllExpense = Session("ExpenseTableAJAX")
            If Not lDtAllExpense Is Nothing Then
                Dim filteredRows() As DataRow = lDtAllExpense.Select("ID Like '" & mdlGProc.EscapeFilter(loELData.ExpenseID) & " |. %'")
                If Not filteredRows Is Nothing AndAlso filteredRows.Length > 0 Then
                    Dim StringArray As Array
                    ' A two-column row keeps the combined text in its second column, otherwise the
                    ' first column is split.
                    If filteredRows(0).ItemArray.Length = 2 Then
                        StringArray = Split(filteredRows(0)(1), " |. ")
                    Else
                        StringArray = Split(filteredRows(0)(0), " |. ")
                    End If
                    If StringArray.Length > 0 Then
                        If StringArray(2).ToString().Trim() = "NB" Then
                            loELData.Billable = 0
                        Else
                            loELData.Billable = -1
                        End If
                    End If
                End If
            End If

        End If


        lsSql = ""
        lsBillable = ""
        ' ProjectControlOff is read from the loaded project row that matches pProject.
        lsProjectControlOff = loELData.ProjectTable.Select("ProjectID='" & Replace(pProject, "'", "''") & "'")(0)("ProjectControlOff") & ""

        ' Unless the skip flag is set, billable status comes from the current user's
        ' EmployeeControl row for this expense. Otherwise it comes from the project's
        ' ProjectControl row, but only when project control is not "-1".
        If Session("giEL_SkipEmployeeControl") = False Then
            lsSql = "SELECT Billable FROM EmployeeControl WHERE ControlType=3 AND EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ControlID = '" & Replace(pExpense, "'", "''") & "';"
            lsBillable = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
        Else
            If lsProjectControlOff <> "-1" Then
                lsSql = "SELECT Billable FROM ProjectControl WHERE ControlType=3 AND ProjectID ='" & Replace(pProject, "'", "''") & "' AND ControlID = '" & Replace(pExpense, "'", "''") & "';"
                lsBillable = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            End If
        End If

        ' An empty scalar means no control row was found, so the earlier billable value stands.
        ' "0" means non-billable, and any other value means billable (-1).
        If lsBillable <> "" Then
            If lsBillable = "0" Then
                loELData.Billable = "0"
            Else
                loELData.Billable = "-1"
            End If
        End If

        loELData.Tax1 = 0
        loELData.Tax2 = 0
        loELData.Tax3 = 0
        loELData.Flag1 = 0
        loELData.Flag2 = 0
        loELData.Flag3 = 0

        lsExpPartofContract = gf_ExecuteQueryScalar("SELECT ExpPartofContract FROM Project WHERE ProjectID ='" & Replace(loELData.ProjectID, "'", "''") & "';", Session("cnGlobal"))
        ' ELXtra is 0 when the entry is non-billable, or when it is billable and the project marks
        ' expenses as part of the contract ("-1"). For example, a billable entry on a project
        ' whose ExpPartofContract is "0" gets -1.
        If loELData.Billable = 0 Or (loELData.Billable = -1 And lsExpPartofContract = "-1") Then
            loELData.ELXtra = 0
        Else
            loELData.ELXtra = -1
        End If


        ' In unit mode the entered units are used, and the cost comes from the item's ExpCost
        ' rather than from pCost.
        If optUnits.Checked Then
            If pUnits <> "" Then
                loELData.Units = pUnits
            Else
                loELData.Units = 1
            End If
            ' Unit mode is refused only when the item's ExpCost is null or not positive and
            ' ff_GetEfsCost is also negative. Otherwise ExpCost, or 0 when it is null, is used
            ' as the unit cost.
            If (IsDBNull(loELData.ExpenseTable.Rows(0)("ExpCost")) OrElse loELData.ExpenseTable.Rows(0)("ExpCost") <= 0) And ff_GetEfsCost(pEmployee, pProject, pExpense) < 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                loELData.ELCost = 0
                Return False
            Else
                loELData.ELCost = If(IsDBNull(loELData.ExpenseTable.Rows(0)("ExpCost")), 0, loELData.ExpenseTable.Rows(0)("ExpCost"))
            End If
        ElseIf optAmount.Checked Then
            If pCost <> "" Then
                loELData.ELCost = pCost
                loELData._ELNewEntry = True
                loELData.Units = 1 'Defaulting the unit to 1 in amount mode
            Else
                loELData.ELCost = 1
                loELData.Units = 1 'Defaulting the unit to 1 in amount mode
            End If
        End If
        ' The date is wrapped in # delimiters, the Access-style date literal form.
        loELData.ELDate = "#" & pDate & "#"

        ' By default the memo is hidden on the journal and shown on the invoice, with approval
        ' status 0. The checkboxes change these flags only when a memo is supplied.
        loELData.ShowMemoOnJournal = False
        loELData.ShowMemoOnInvoice = True
        loELData.ApprovalStatus = 0
        If pMemo <> "" Then
            loELData.Memo = pMemo
            If chkMemoOnJournal.Checked = False Then
                loELData.ShowMemoOnJournal = False
            Else
                loELData.ShowMemoOnJournal = True
            End If

            If chkMemoOnInvoice.Checked = False Then
                loELData.ShowMemoOnInvoice = False
            Else
                loELData.ShowMemoOnInvoice = True
            End If
        End If

        ' The income account, expense account and ClassID prefer the project row's value and fall
        ' back to the expense item's when the project's is empty. Other1 to Other6 always come
        ' from the expense item.
        If Not (loELData.ExpenseTable Is Nothing) AndAlso loELData.ExpenseTable.Rows.Count > 0 Then
            If Not loELData.ProjectTable.Rows(0)("IncomeAccountID") & "" = "" Then
                loELData.ELIncomeAccountID = loELData.ProjectTable.Rows(0)("IncomeAccountID") & ""
            Else
                loELData.ELIncomeAccountID = loELData.ExpenseTable.Rows(0)("IncomeAccountID") & ""
            End If
            If Not loELData.ProjectTable.Rows(0)("ExpenseAccountID") & "" = "" Then
                loELData.ELExpenseAccountID = loELData.ProjectTable.Rows(0)("ExpenseAccountID") & ""
            Else
                loELData.ELExpenseAccountID = loELData.ExpenseTable.Rows(0)("ExpenseAccountID") & ""
            End If
            If loELData.ProjectTable.Rows(0).Item("ClassID").ToString() <> "" Then
                loELData.ClassID = loELData.ProjectTable.Rows(0)("ClassID").ToString()
            Else
                loELData.ClassID = loELData.ExpenseTable.Rows(0).Item("ClassID").ToString()
            End If
            loELData.Other1 = loELData.ExpenseTable.Rows(0)("Other1") & ""
            loELData.Other2 = loELData.ExpenseTable.Rows(0)("Other2") & ""
            loELData.Other3 = loELData.ExpenseTable.Rows(0)("Other3") & ""
            loELData.Other4 = loELData.ExpenseTable.Rows(0)("Other4") & ""
            loELData.Other5 = loELData.ExpenseTable.Rows(0)("Other5") & ""
            loELData.Other6 = loELData.ExpenseTable.Rows(0)("Other6") & ""
        End If
        'Sprint-23 -1992 A- Gather and populate the values at the Project-Employee-Expense level
        loELData.Classification = fp_CheckEFSClassification(pProject, pExpense)
        'Sprint-23 -1992 E-
        If loELData.Classification = "" Then
            ' The fallback classification is looked up by project and employee only when the
            ' previous lookup returned an empty value.
            loELData.Classification = gf_GetClassification(loELData.Classification, pProject, pEmployee)
        End If

        loELData.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        ' The entry is flagged as new in both modes, and unit mode mirrors the optUnits selection.
        loELData._ELNewEntry = True

        If optUnits.Checked Then
            loELData._SELUnitMode = True
        Else
            loELData._SELUnitMode = False
        End If


        lb_RecordStatus = loELData.InsertExpenseLog(pELMoreOptions)


        ' On failure, ErrorMessage is preferred and ReturnMessage is used when ErrorMessage is
        ' empty. On success, ReturnMessage carries the confirmation text tested below.
        If lb_RecordStatus = False Then
            If loELData.ErrorMessage = "" Then
                rtnMessage = loELData.ReturnMessage
            Else
                rtnMessage = loELData.ErrorMessage
            End If
        Else
            rtnMessage = loELData.ReturnMessage
        End If

        ' The ID and the charged amount are copied back even when the insert failed.
        pELID = loELData.ELID.ToString()
        calcultedCost = loELData.ELChargrAmt.ToString()
        ' GUIDs from each call are appended with commas, so repeated saves build one list. For
        ' example, "a" followed by "b" gives "a,b".
        If fs_InsertedGUIDArray = "" Then
            fs_InsertedGUIDArray = loELData.InsertedGUIDArray
        Else
            fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & loELData.InsertedGUIDArray
        End If

        ' The success text is matched after trimming and upper-casing. When alerts are turned off
        ' (-1) it only goes to the browser status bar; otherwise gf_DisplayUpdateAddMessage shows
        ' it at the top of the page.
        If (rtnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & rtnMessage & "' </script>")
        ElseIf rtnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & rtnMessage & "','TOP'); </script>")
        End If

        Return lb_RecordStatus

    End Function


End Class
