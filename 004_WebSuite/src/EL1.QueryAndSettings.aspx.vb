' Builds the SQL pieces and per-user settings for an expense log grid page, and handles its
' paging, closing and entry checks. The query helpers return fragments that other code joins
' together: a SELECT and FROM part, an optional join that keeps only expense logs whose latest
' workflow step matches the submittal filter in Session, and an employee filter kept in
' Session("gs_EmpFilter"). Display choices are saved as one delimited string per user and read
' back by position, so the save and load methods must keep the same field order. The budget and
' fee schedule checks read the view mode and the employee, project and expense text boxes.
Imports System.Data.OleDb

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

#Region "Page Level Variables & Form Controls"
    ''' <summary>
    ''' Lookup tables held for this request; fp_NavigateToHome sets them to Nothing.
    ''' </summary>
    Dim dt_Emp As DataTable
    Dim dt_Proj As DataTable
    Dim dt_Expense As DataTable

    ''' <summary>
    ''' Its state is saved at position 9 of the display settings string and restored from that
    ''' position.
    ''' </summary>
    Protected WithEvents chkCostIncludesPurchaseTax As System.Web.UI.WebControls.CheckBox

#End Region

    ' Functions used only in this file
#Region "Page Specific Functions"

    ' Doubles the single quotes of a value that is placed inside a quoted SQL text literal
    Private Function ff_SqlText(ByVal pValue As Object) As String
        ' Appending "" turns Nothing or DBNull into an empty string before quotes are doubled, so
        ' "it's" becomes "it''s" and the literal stays closed.
        Return CStr(pValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the SELECT and FROM text for a named use, matched without regard to case; "LOAD",
    ''' "REFRESH" and any unknown name return an empty string.
    ''' </summary>
    Private Function ff_GetSelectQueryPart(ByVal pSelectStatementFor As String) As String
        Dim lsSQL As String = ""
        Select Case pSelectStatementFor.ToUpper
            Case "LOAD"
            Case "REFRESH"
            Case "SUBMIT"
                ' SUBMIT returns an empty TransactionInvNum, while EXPENSEDETAILS joins
                ' TransactionTable to fill it.
                lsSQL = "SELECT ELID, ELDate, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpID, ELUnits, " &
                        "ELCostForeign, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, "

                ' ForeignAmount removes purchase tax from the cost, then adds markup and the three
                ' taxes: 2 units at 55 with PurchaseTaxRate 10, ELMarkup 20 and ELTax1 5 gives
                ' 110/1.1=100, then 100*1.2=120, then 120*1.05=126; CostAmt is 110. The FROM opens
                ' three parentheses and closes two, and the join text from
                ' ff_GetELSubmittalWorkflow ends with the ")" that closes the third.
                lsSQL = lsSQL & " ELMemoFlag, VendorBillID, CreatedOn,'' AS TransactionInvNum, " &
                    "Classification, ExpenseLog.CurrencyID AS CurrencyID, ExpenseLog.TransactionID AS TransactionID," &
                    " ((ELunits*ELCostForeign)/(1+PurchaseTaxRate/100)) * (1 + (ELMarkup/100)) * (1 + ((ELTax1 + ELTax2 + ELTax3)/100)) AS ForeignAmount,(ELunits*ELCostForeign) AS CostAmt, " &
                    " CurrencyMultiplier.CurrencySymbol,ExpenseLog.HasLinkedFiles " &
                    " FROM (((ExpenseLog " &
                    " INNER JOIN Project ON ExpenseLog.ProjectID=Project.ProjectID) LEFT JOIN CurrencyMultiplier ON " &
                    "ExpenseLog.CurrencyID = CurrencyMultiplier.CurrencyID )"

            ' The FROM here closes all three parentheses, so it stands on its own. The inner join
            ' drops expense logs that have no matching TransactionTable row.
            Case "EXPENSEDETAILS"
                lsSQL = "SELECT ELID,ELDate,ExpenseLog.ProjectID, ExpenseLog.EmployeeID, " &
                        " ExpID,ELUnits, ELCostForeign, ELDescription, "
                lsSQL = lsSQL & " ELChgAmt, ELBillable, ELPosted, " &
                    " ELBilled, " &
                    " ELMemoFlag, " &
                    " VendorBillID, " &
                    " CreatedOn, TransactionTable.TransactionInvNum AS TransactionInvNum, " &
                    "Classification, ExpenseLog.CurrencyID AS CurrencyID," &
                    " ((ELunits*ELCostForeign)/(1+PurchaseTaxRate/100)) * (1 + (ELMarkup/100)) * (1 + ((ELTax1 + ELTax2 + ELTax3)/100)) AS ForeignAmount,(ELunits*ELCostForeign) AS CostAmt, " &
                    " CurrencyMultiplier.CurrencySymbol,ExpenseLog.HasLinkedFiles,  " &
                    " TransactionTable.TransactionID AS TransactionID  " &
                    " FROM (((ExpenseLog " &
                    " INNER JOIN Project ON ExpenseLog.ProjectID=Project.ProjectID)" &
                    " LEFT JOIN CurrencyMultiplier ON ExpenseLog.CurrencyID = CurrencyMultiplier.CurrencyID) " &
                    " INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID ) "
        End Select
        Return lsSQL
    End Function

    ''' <summary>
    ''' Returns an INNER JOIN on a derived table named WorkFlow that keeps only each record's most
    ''' recent workflow row with EntryType 7, filtered by the action chosen in
    ''' Session("SelectSubmittedFilter").
    ''' </summary>
    Private Function ff_GetELSubmittalWorkflow() As String
        Dim ls_WorkFlowFilter As String = ""

        ls_WorkFlowFilter = " INNER JOIN "
        ' The inner grouped query finds the latest LastUpdated for each LinkedRecordID and
        ' WorkFlowType. Joining back on all three columns keeps only the rows stamped at that
        ' latest time.
        ls_WorkFlowFilter = ls_WorkFlowFilter & " (SELECT WorkFlow.LinkedRecordID, "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " Workflow.WorkFlowType "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " FROM WorkFlow "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " INNER JOIN"
        ls_WorkFlowFilter = ls_WorkFlowFilter & " (SELECT WorkFlow.LinkedRecordID, "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " WorkFlow.WorkFlowType, "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " MAX(WorkFlow.LastUpdated) AS MaxOfLastUpdated "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " FROM WorkFlow "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " GROUP BY WorkFlow.LinkedRecordID, "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " WorkFlow.WorkFlowType) LastWFItems ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType "
        ls_WorkFlowFilter = ls_WorkFlowFilter & " AND WorkFlow.LastUpdated = LastWFItems.MaxofLastUpdated) "

        ls_WorkFlowFilter = ls_WorkFlowFilter & " WHERE(WorkFlow.EntryType = 7) "

        ls_WorkFlowFilter = ls_WorkFlowFilter & " AND "
        ' With "Submitted" the two pieces combine into ((WorkFlowAction=1) OR
        ' (WorkFlowAction=3))), which matches submitted or resubmitted logs. With "Rejected" only
        ' action 4 is kept.
        If Session("SelectSubmittedFilter") = "Submitted" Then
            'Retrieve all EL with last EntryType = Submitted
            ls_WorkFlowFilter = ls_WorkFlowFilter & " ((WorkFlow.WorkFlowAction=1) "
        End If
        If Session("SelectSubmittedFilter") = "Rejected" Then
            'Retrieve all EL with last EntryType = Rejected)
            ls_WorkFlowFilter = ls_WorkFlowFilter & " (WorkFlow.WorkFlowAction=4)) "
        Else
            'Retrieve all EL with last EntryType = Resubmitted) 
            ls_WorkFlowFilter = ls_WorkFlowFilter & " OR (WorkFlow.WorkFlowAction=3))) "
        End If

        ls_WorkFlowFilter = ls_WorkFlowFilter & " WorkFlow ON "

        ' LinkedRecordID is text, so the two providers compare it to ELID differently: SQL casts
        ' ELID to Varchar(255), and the other provider wraps LinkedRecordID in braces so it
        ' matches ELID's text form.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_WorkFlowFilter = ls_WorkFlowFilter & " WorkFlow.LinkedRecordID = CAST(ExpenseLog.ELID AS Varchar(255))) "
        Else
            ls_WorkFlowFilter = ls_WorkFlowFilter & " ('{' + WorkFlow.LinkedRecordID + '}') = ExpenseLog.ELID )"
        End If

        Return ls_WorkFlowFilter
    End Function

    ' BuildEmpMgrFilterString
    ' Sets Session("gs_EmpFilter") to the EmployeeID Filter of the Expense Log
    '   When dealing with Expenses, gi_ELAllow_RUD_EmpMNGR is used
    Private Sub fp_BuildEmpMgrFilterString()
        ' Each filter starts with " AND ", so it is meant to be appended after an existing WHERE
        ' condition. When giELReadAllEmpData is missing or True, the filter is empty and no
        ' employee limit applies.
        If Session("giELReadAllEmpData") IsNot Nothing AndAlso Session("giELReadAllEmpData") = False Then 'If True, it does not matter whether this individual is the Employee Mngr or not
            'NOTE: This first part allows setting Read for all data: vs: this mean that regardless of the value, 
            '   all records are going to be display and therefore we don't need to filter for that. 
            If Session("gi_ELAllow_RUD_EmpMNGR") IsNot Nothing AndAlso Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                'When Accessing From DashBoard Show Only Submitted Expenses
                If Session("ShowSubmitted") = True AndAlso Session("ShowOnlyEmployee") <> "" Then 'From Dashboard
                    ' The dashboard branch marks ViewState and shows the employee named in
                    ' ShowOnlyEmployee plus everyone whose EmpManager is the logged-in user.
                    ViewState("DashBoard_ShowSubmittedTime") = "True"
                    'Case 1: This Employee is also a Employee Manager:: Show His records and records from all the other employees under his mngt
                    Session("gs_EmpFilter") = " AND ((ExpenseLog.EmployeeID='" & ff_SqlText(Session("ShowOnlyEmployee")) &
                                    "') OR (ExpenseLog.EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" &
                                    ff_SqlText(Session("gs_UserID")) & "')) )"
                Else
                    'Case 1: This Employee is also a Employee Manager:: Show His records and records from all the other employees under his mngt
                    Session("gs_EmpFilter") = " AND ((ExpenseLog.EmployeeID='" & ff_SqlText(Session("gs_UserID")) &
                                    "') OR (ExpenseLog.EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" &
                                    ff_SqlText(Session("gs_UserID")) & "')) )"
                End If
            Else
                'This Employee has only Read for own data:: Show only his Records
                Session("gs_EmpFilter") = " AND (ExpenseLog.EmployeeID='" & ff_SqlText(Session("gs_UserID")) & "') "
            End If
        Else
            Session("gs_EmpFilter") = "" 'Show Expenses for All Employees
            'Note: this will allow seeing all Expense records including his own. 
            '      This will allow works on expense reports just in case this Employee has been assigned Expense Project Manager Rights
        End If
    End Sub
#End Region

    'ADD ALL GENERIC FUNCTIONS BELOW THIS LINE--------------------------------------------------------------
    'Section where all page specific subs and functions go.
#Region "Page Specific Subs"

    Private Sub ddRows_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRows.SelectedIndexChanged
        ' The page index is reset before the page size changes, so the grid is never left on a
        ' page past the end of the new paging. The query stored in Session("EL_sSQL") is then run
        ' again with the new row count.
        gridEL.CurrentPageIndex = 0
        gridEL.PageSize = CInt(ddRows.SelectedValue)
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("EL_sSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
        Call BindGrid(gridEL, dt)
        fp_Refresh(0)
    End Sub

    ' SaveDisplaySettings
    Private Sub fp_SaveDisplaySettings()
        ' Joins the controls into one string with " .| " between fields. The order is 0 view, 1
        ' employee/project, 2 period, 3 including date, 4 rows, 5 filters, 6 match by name, 7
        ' totals, 8 control units, 9 purchase tax and 10 apply filters; 11 and 12 are added only
        ' for a Custom period.
        Dim lsSettings As String
        Dim lsUserID As String

        Try
            lsUserID = Session("gs_UserID").ToUpper()
            lsSettings = cmbViewBy.SelectedIndex
            lsSettings = lsSettings & " .| " & txtEmpProj.Text.Trim
            lsSettings = lsSettings & " .| " & cmbPeriod.SelectedIndex
            lsSettings = lsSettings & " .| " & periodIncludingDate.Text.Trim
            lsSettings = lsSettings & " .| " & ddRows.SelectedIndex
            ' CInt on a Boolean stores True as -1 and False as 0; fp_GetLastUserInfo converts
            ' these strings back when it assigns Checked.
            lsSettings = lsSettings & " .| " & CInt(chkFilters.Checked)
            lsSettings = lsSettings & " .| " & CInt(chkMatchByName.Checked)
            lsSettings = lsSettings & " .| " & CInt(chkShowTotals.Checked)
            lsSettings = lsSettings & " .| " & CInt(chkShowControlUnits.Checked)
            lsSettings = lsSettings & " .| " & CInt(chkCostIncludesPurchaseTax.Checked)
            lsSettings = lsSettings & " .| " & ddApplyFilters.SelectedIndex
            If cmbPeriod.SelectedValue = "Custom" Then
                lsSettings = lsSettings & " .| " & txtDateFromEL.Text
                lsSettings = lsSettings & " .| " & txtDateToEL.Text
            End If

            ' Any exception is discarded, so a failed save does not stop the close or navigation
            ' that called this method.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_DisplaySettings", lsSettings, True, lsUserID)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_NavigateToHome()

        ' Each failing step is skipped and the next one runs, so the cleanup, the settings save
        ' and the script registration are all attempted.
        On Error Resume Next

        Dim script As String

        'Remove all session variables stored for this page
        dt = Nothing
        dt_Emp = Nothing
        dt_Proj = Nothing
        dt_Expense = Nothing
        ' None of the removed keys are read by fp_SaveDisplaySettings, which needs only gs_UserID
        ' and cnGlobal, so saving after the removal still works.
        Session.Remove("giELAllowUpdate")
        Session.Remove("giELAllowDelete")
        Session.Remove("giELReadAllEmpData")
        Session.Remove("giELAccesTopEval")
        Session.Remove("giELAllowPrint")
        Session.Remove("giELAccesBillCol")
        Session.Remove("giELAllowRemb")
        Session.Remove("giELAllowMarkPaid")
        Session.Remove("giELAllowPost")
        Session.Remove("giELAllowMemo")
        Session.Remove("gi_ELAllowBilledEdit")
        Session.Remove("gi_ELAllowPostedEdit")
        Session.Remove("giELAllowAddNew")
        Session.Remove("giELPostWhenEmpIsMgr")
        Session.Remove("gi_ELAllowDescriptionEdit")
        Session.Remove("HideTaxFieldforExpE")
        Session.Remove("gs_ELFocusID")
        Session.Remove("gi_AllowEditSubmittedEL")

        'save last settings from the report
        fp_SaveDisplaySettings()

        'Navigate to next module
        MaintainScrollPositionOnPostBack = False
        ' send user back to home page
        script = "<script language=Javascript> LogoutNavigator(); </script>"
        ' The registered script calls the client-side LogoutNavigator function when the page
        ' renders.
        Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", script)
    End Sub

    ''' <summary>
    ''' Restores the controls from the saved settings string by position. Its indexes must match the
    ''' order written by fp_SaveDisplaySettings.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim lsUserSettings() As String
        Dim lsSettings As String
        Dim lsUserID As String
        Dim lsProjectStatus As String

        lsUserID = UCase(Session("gs_UserID"))
        lsSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_DisplaySettings", "0", True, lsUserID)
        lsUserSettings = Split(lsSettings, " .| ")
        ' At least four fields are needed to restore anything. A shorter or missing string only
        ' sets the including date to today.
        If UBound(lsUserSettings) > 2 Then
            cmbViewBy.SelectedIndex = lsUserSettings(0)
            If Session("giELReadAllEmpData") = False Then
                'Do Nothing
            Else
                Try
                    txtEmpProj.Text = gf_ValidateLastUserInfo(lsUserSettings(1), cmbViewBy.SelectedIndex, False)
                Catch   'ignore the error and keep the default value
                End Try
            End If
            ' For a user other than SUPERVISOR who lacks read-all rights and manager rights, views
            ' 0 and 2 force the box to the user's own ID and lock it. Only one view is kept per
            ' vendor flag: view 0 is cleared for a vendor user and view 2 for a non-vendor user.
            If Session("gs_UserID") <> "" And Not (Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR") Then
                If Session("giELReadAllEmpData") = False Then
                    'go to Workgroup Mngr
                    If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                        'Do nothing
                    Else
                        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                            txtEmpProj.Text = gf_ValidateLastUserInfo(Session("gs_UserID"), cmbViewBy.SelectedIndex, False)
                            If cmbViewBy.SelectedIndex = 0 And Session("gs_IsLoggedInUserVendor") = True Then
                                txtEmpProj.Text = ""
                            ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                                txtEmpProj.Text = ""
                            End If
                            txtEmpProj.ReadOnly = True
                            txtEmpProj2.ReadOnly = False
                        Else
                            txtEmpProj.Text = gf_ValidateLastUserInfo(lsUserSettings(1), cmbViewBy.SelectedIndex, False)
                            txtEmpProj2.ReadOnly = True
                            txtEmpProj.ReadOnly = False
                        End If
                    End If
                Else
                    'keep last value
                    txtEmpProj.Text = gf_ValidateLastUserInfo(lsUserSettings(1), cmbViewBy.SelectedIndex, False)
                End If
            End If
            ' In view 1, a saved project whose status is missing or "MAIN" is cleared, so no such
            ' project is restored.
            If cmbViewBy.SelectedIndex = 1 And lsUserSettings(1) <> "" Then
                lsProjectStatus = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID = '" & ff_SqlText(lsUserSettings(1)) & "';", Session("cnGlobal")) & ""
                If lsProjectStatus = "" Or lsProjectStatus.ToUpper() = "MAIN" Then
                    txtEmpProj.Text = ""
                End If
            End If
            ' Each restore from the saved string is wrapped so that a bad index or conversion
            ' leaves the control at its default. The three checkboxes fall back to unchecked.
            Try
                cmbPeriod.SelectedIndex = lsUserSettings(2)
            Catch ex As Exception
            End Try
            periodIncludingDate.Text = lsUserSettings(3)
            If Not IsDate(periodIncludingDate.Text.Trim) Then
                periodIncludingDate.Text = Date.Now.Date
            End If
            Try
                ddRows.SelectedIndex = lsUserSettings(4)
            Catch ex As Exception
            End Try
            Try
                chkFilters.Checked = lsUserSettings(5)
            Catch ex As Exception
            End Try
            Try
                chkShowTotals.Checked = lsUserSettings(7)
            Catch ex As Exception
                chkShowTotals.Checked = False
            End Try
            Try
                chkShowControlUnits.Checked = lsUserSettings(8)
            Catch ex As Exception
                chkShowControlUnits.Checked = False
            End Try
            Try
                chkCostIncludesPurchaseTax.Checked = lsUserSettings(9)
            Catch ex As Exception
                chkCostIncludesPurchaseTax.Checked = False
            End Try

            ' Fields 10 to 12 are optional, and the custom dates exist only when they were saved
            ' for a Custom period, so the length is checked before each index is read.
            If lsUserSettings.Length > 10 Then
                ddApplyFilters.SelectedIndex = lsUserSettings(10)
            End If
            If lsUserSettings.Length > 11 Then
                txtDateFromEL.Text = lsUserSettings(11)
            End If
            If lsUserSettings.Length > 12 Then
                txtDateToEL.Text = lsUserSettings(12)
            End If

        Else
            Try
                periodIncludingDate.Text = Date.Now.Date
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub fp_Close()
        ' A page opened from invoice details closes its own window and asks the opener to refresh.
        ' If the opener has no RefreshOpener, the catch just closes again. The flag is then
        ' cleared; any other caller goes home.
        If Session("CalledFromInvoiceDetails") IsNot Nothing Then
            If Session("CalledFromInvoiceDetails") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "MyWin", "<script language=Javascript>" &
                "window.close(); " &
                "try{window.opener.RefreshOpener()}" &
                "catch(e){window.close();};" &
                "</script>")
                Session("CalledFromInvoiceDetails") = Nothing
            Else
                fp_NavigateToHome()
            End If
        Else
            fp_NavigateToHome()
        End If
    End Sub

#End Region

#Region "OK to Change for New Expense Log Entries"

    'This function performs a check against the FS to see if the Employee is classified as a Budgeted Employees Only.
    ' if that is the case, then only those employees in the FS can be accepted to enter log records.

    Private Function ff_CheckBudgetedEmpsOnly(pProjectID As String, pEmployeeID As String) As Boolean
        ' Starts as True, so the employee is accepted unless the later checks prove otherwise.
        ' This includes views other than 0 and 2, a project without the flag or a budget, and a
        ' failed query.
        Dim lb_Emp_in_FS As Boolean = True
        Dim ldr As DataRow
        Dim lb_UseEmpfromBudgetOnly As Short
        Dim ls_BudgetID As String
        Dim lds_Emp As IDataReader
        Dim lsSQL As String = ""

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then

            ls_BudgetID = String.Empty
            lsSQL = "SELECT BudgetID,Use_EmpfromBudgetOnly FROM Project " &
                    "WHERE ProjectID='" & ff_SqlText(pProjectID) & "'"
            ' Assumes the project exists; reading Rows(0) happens before the Try, so an unknown
            ' project raises an error to the caller.
            ldr = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 1, 10, 10, True).Rows(0)
            ls_BudgetID = ldr("BudgetID") & ""
            If Not IsDBNull(ldr("Use_EmpfromBudgetOnly")) Then lb_UseEmpfromBudgetOnly = ldr("Use_EmpfromBudgetOnly") & ""
            ldr = Nothing
            ' The employee passes if listed directly in BudgetExpense for the project's budget.
            ' Failing that, the employee passes if a member of an employee group listed there. The
            ' result is False only when both lookups find nothing.
            If lb_UseEmpfromBudgetOnly = True And Not (ls_BudgetID = "") Then
                'First Check if the employee is listed individually
                lsSQL = "SELECT EmployeeID FROM BudgetExpense WHERE "
                lsSQL = lsSQL & "BudgetID = '" & ff_SqlText(ls_BudgetID) & "' AND "
                lsSQL = lsSQL & "EmployeeID = '" & ff_SqlText(pEmployeeID) & "';"
                lds_Emp = Nothing
                Try
                    lds_Emp = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
                    If lds_Emp.Read Then
                        gp_CloseReader(lds_Emp)
                        'continua
                    Else
                        gp_CloseReader(lds_Emp)
                        'To include the cases where the employee was entered as a group
                        lsSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                        lsSQL = lsSQL & "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                        lsSQL = lsSQL & "((BudgetExpense.BudgetID = '" & ff_SqlText(ls_BudgetID) & "') AND " &
                                "(EmployeeGroupDetail.EmployeeID = '" & ff_SqlText(pEmployeeID) & "'));"
                        lds_Emp = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
                        If lds_Emp.Read Then
                            'continua
                        Else
                            lb_Emp_in_FS = False
                        End If
                        gp_CloseReader(lds_Emp)
                    End If
                Catch ex As Exception
                    ' The exception is handled without rethrowing, and the Finally block closes
                    ' the reader whichever branch was taken.
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    'Make sure the reader is closed
                    gp_CloseReader(lds_Emp) 'Verify that this is closed
                End Try
            End If
        End If

        Return lb_Emp_in_FS

    End Function

    'This function assists to see if there is a record in the FS for the selected employee, expense and project
    'if there is a record, it returns the classification allow for this individual for the selected expense.
    Private Function ff_CheckEFSClassification() As String
        ' Returns the Classification from the project's expense fee schedule for the chosen
        ' expense and employee, or "" when the project has no FSExpID.
        Dim strfsdID As String = ""
        Dim pid As String = ""
        Dim eid As String = ""

        ' Which text box holds which ID depends on the view. The value in eid is looked up as the
        ' ProjectID, and the value in pid is matched as the EmployeeID.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            pid = txtEmpProj.Text
            eid = txtEmpProj2.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            pid = txtEmpProj2.Text
            eid = txtEmpProj.Text
        End If

        strfsdID = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & ff_SqlText(eid) & "';",
                                         Session("cnGlobal"))

        Dim lsDetSQL As String = ""
        If strfsdID <> "" Then
            lsDetSQL = "SELECT fsd.Classification "
            lsDetSQL = lsDetSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            lsDetSQL = lsDetSQL &
                       "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            lsDetSQL = lsDetSQL &
                       "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            lsDetSQL = lsDetSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            lsDetSQL = lsDetSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            lsDetSQL = lsDetSQL & " WHERE ((FSExpID = '" & ff_SqlText(strfsdID) & "') "
            ' A row matches if the expense is given directly or through an expense group, and the
            ' employee is given directly or through an employee group. Sorting by PriorityNumber
            ' ascending puts the lowest priority number first for the scalar result.
            lsDetSQL = lsDetSQL &
                       " AND ((fsd.ExpID = '" & ff_SqlText(Trim(txtExpense.Text)) & "' OR " &
                       "ExpenseGroupDetail.ExpID = '" & ff_SqlText(Trim(txtExpense.Text)) & "') AND " &
                       "(fsd.EmployeeID = '" & ff_SqlText(Trim(pid)) & "' OR " &
                       "EmployeeGroupDetail.EmployeeID = '" & ff_SqlText(Trim(pid)) & "'))) " &
                       "ORDER BY PriorityNumber ASC;"

            Dim fsEntry As String = gf_ExecuteQueryScalar(lsDetSQL, Session("cnGlobal"))
            Return fsEntry
        End If
        Return ""
    End Function

#End Region

End Class
