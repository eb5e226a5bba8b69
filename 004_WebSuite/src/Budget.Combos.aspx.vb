' Fills the budget page's lookup lists and switches its entry form between hour lines and expense
' lines. fp_FillCombos builds one SELECT per lookup table, choosing SQL Server or Access syntax
' from the session's data provider, so that each row shows "ID |. description". Some results are
' bound to dropdowns with a blank first entry; others are stored in session under the *AJAX keys.
' fp_ShowHideControls and fp_ClearControls work on the same form fields, and the clearing relies
' on those blank entries being present.
Imports System.data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web

Partial Public Class Budget
    Inherits BasePage

#Region "Public Fields"

#End Region

#Region "Expense Controls"

#End Region

    ''' <summary>
    ''' Builds two employee tables from the same select list and stores both in session. One keeps
    ''' vendor rows out unless chkShowVendors is ticked. The other (myText) always holds every
    ''' active employee.
    ''' </summary>
    Private Sub fp_FillEmpCombo()
        Dim myText As String
        Try
            myText = ""
            ' SQL Server joins strings with + and turns the whole result NULL if any part is NULL,
            ' so coalesce is needed on each name. Access's & treats Null as empty, so its branch
            ' needs no coalesce.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fs_SQL = "SELECT EmployeeID, " & _
                      " EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  coalesce(EmpTitle,'') as ID " & _
                      " "
            Else
                ' The doubled quotes produce Access SQL such as EmployeeID & " |. " & EmpLName,
                ' with the separator as a double-quoted Access string.
                fs_SQL = "SELECT EmployeeID, " & _
                     "EmployeeID & """ + " |. " + """ & EmpLName & """ + " |. " + """ & EmpFName & """ + " |. " + """ & EmpTitle as ID " & _
                     " "
            End If

            ' The FROM clause is added here, before the vendor filter, so this query has no
            ' IsSub/VendorType condition.
            myText = fs_SQL & " FROM Employee WHERE Status ='Active'"

            If chkShowVendors.Checked = True Then
                fs_SQL = fs_SQL & " FROM Employee WHERE Status ='Active'"
            Else
                ' With the box unticked, a row is kept if it is not a sub (IsSub 0 or NULL), or if
                ' its VendorType differs from vbFalse.
                fs_SQL = fs_SQL & " FROM Employee WHERE (Status = 'Active' AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & vbFalse & ")))"
            End If

            f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
            ' The filtered result goes to session, not to a control. The variable is then reused
            ' for the unfiltered query.
            Session("BudgetEmployeeTableAJAX") = f_Dt
            f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), myText, 1, 10, Session("MaximumRecords"), True)

            Session("BudgetVenEmpTableAJAX") = f_Dt

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Private Sub fp_FillCombos()
        Try
            ' SessionExpired is compared as the string "False". Only when it matches are the
            ' budget, fee schedule and group dropdowns refilled. The employee, activity and
            ' expense tables below load either way.
            If Session("SessionExpired") = "False" Then
                fp_FillBudgetCombo(ddBudgetId)

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    fs_SQL = "SELECT FSID, " & _
                          " FSID + ' |. ' + coalesce(FSName,'') as myText " & _
                          " "
                Else
                    fs_SQL = "SELECT FSID, " & _
                         "FSID & """ + " |. " + """ & FSName as myText " & _
                         " "
                End If

                fs_SQL = fs_SQL & " from FeeSchedule WHERE Status ='Active'"
                ddSFS.DataValueField = "FSID"
                ddSFS.DataTextField = "myText"
                f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
                ' Inserts a row at index 0 whose value column is empty, so the dropdown gets a
                ' blank first choice. fp_ClearControls needs this when it sets SelectedValue to
                ' "".
                f_drow = f_Dt.NewRow
                f_drow(0) = ""
                f_Dt.Rows.InsertAt(f_drow, 0)
                ddSFS.DataSource = f_Dt
                ddSFS.DataBind()

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    fs_SQL = "Select FSExpID, " & _
                        " FSExpID + ' |. ' + coalesce(FSName,'') as myText " & _
                        " "
                Else
                    fs_SQL = "SELECT FSExpID, " & _
                    "FSExpID & """ + " |. " + """ & FSName as myText " & _
                    " "
                End If

                fs_SQL = fs_SQL & " from FeeScheduleExp WHERE Status ='Active'"
                ddEFS.DataValueField = "FSExpID"
                ddEFS.DataTextField = "myText"
                f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
                f_drow = f_Dt.NewRow
                f_drow(0) = ""
                f_Dt.Rows.InsertAt(f_drow, 0)
                ddEFS.DataSource = f_Dt
                ddEFS.DataBind()

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    fs_SQL = "Select EGID, " & _
                        " EGID + ' |. ' + coalesce(EGName,'') as ID " & _
                        " "
                Else
                    fs_SQL = "SELECT EGID, " & _
                     "EGID & """ + " |. " + """ & EGName as ID " & _
                     " "
                End If

                fs_SQL = fs_SQL & " FROM EmployeeGroup"
                ' EmployeeGroup and the later group, activity and expense tables filter on
                ' IsInActive = 0. The fee schedule tables filter on Status = 'Active'.
                fs_SQL = fs_SQL & " WHERE IsInActive = 0 "
                ddEmpGroupId.DataValueField = "EGID"
                ddEmpGroupId.DataTextField = "ID"
                f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
                f_drow = f_Dt.NewRow
                f_drow(0) = ""
                f_Dt.Rows.InsertAt(f_drow, 0)
                ddEmpGroupId.DataSource = f_Dt
                ddEmpGroupId.DataBind()

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    fs_SQL = "Select XGID, " & _
                        " XGID + ' |. ' + coalesce(XGName,'') as ID " & _
                        " "
                Else
                    fs_SQL = "SELECT XGID, " & _
                      "XGID & """ + " |. " + """ & XGName as ID " & _
                      " "
                End If

                fs_SQL = fs_SQL & " from ExpenseGroup"
                fs_SQL = fs_SQL & " WHERE IsInActive = 0 "
                ddXGID.DataValueField = "XGID"
                ddXGID.DataTextField = "ID"
                f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
                f_drow = f_Dt.NewRow
                f_drow(0) = ""
                f_Dt.Rows.InsertAt(f_drow, 0)
                ddXGID.DataSource = f_Dt
                ddXGID.DataBind()


            End If

            ' Runs outside the SessionExpired check, so the employee tables in session are
            ' refreshed on every call.
            fp_FillEmpCombo()

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fs_SQL = "SELECT ActivityID, " & _
                      " ActivityID + ' |. ' + coalesce(ActivityDescription,'') as ID " & _
                      " "
            Else
                fs_SQL = "SELECT ActivityID, " & _
                   "ActivityID & """ + " |. " + """ & ActivityDescription as ID " & _
                   " "
            End If

            fs_SQL = fs_SQL & " FROM Activity "

            'In some cases, you need to show ALL activities
            If Session("giBudget_SkipEmployeeControl") = False And
                Session("gb_SecurityOn") = True And
                (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then

                ' The derived table EC keeps the ControlIDs of rows with ControlType 2 for this
                ' user. The inner join then drops every activity not among them.
                fs_SQL += " INNER JOIN " & _
                              "(SELECT ControlID FROM EmployeeControl" & _
                              " WHERE  ControlType = 2" & _
                              " AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & _
                              ") EC "
                fs_SQL += " ON Activity.ActivityID = EC.ControlID "
            End If

            ' The WHERE is added after any join, so the same filter applies with or without the
            ' restriction.
            fs_SQL = fs_SQL & " WHERE IsInActive = 0 "
            f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
            Session("BudgetActTableAJAX") = f_Dt

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fs_SQL = "Select AGID, " & _
                    " AGID + ' |. ' + coalesce(AGDesc,'') as ID " & _
                    " "
            Else
                fs_SQL = "SELECT AGID, " & _
                  "AGID & """ + " |. " + """ & AGDesc as ID " & _
                  " "
            End If

            fs_SQL = fs_SQL & " from ActivityGroup"
            fs_SQL = fs_SQL & " WHERE IsInActive = 0 "
            ddAGID.DataValueField = "AGID"
            ddAGID.DataTextField = "ID"
            f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
            ' The activity group table goes to session and is also bound to ddAGID with a blank
            ' first row.
            Session("BudgetAGTableAJAX") = f_Dt
            f_drow = f_Dt.NewRow
            f_drow(0) = ""
            f_Dt.Rows.InsertAt(f_drow, 0)
            ddAGID.DataSource = f_Dt
            ddAGID.DataBind()


            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fs_SQL = "Select ExpID, " & _
                    " ExpID + ' |. ' + coalesce(ExpDescription,'') as ID " & _
                    " "
            Else
                fs_SQL = "SELECT ExpID, " & _
                  "ExpID & """ + " |. " + """ & ExpDescription as ID " & _
                  " "
            End If

            fs_SQL = fs_SQL & " FROM Expense "

            ' Same restriction as for activities, but expenses use ControlType 3 entries in
            ' EmployeeControl.
            If Session("giBudget_SkipEmployeeControl") = False And
                  Session("gb_SecurityOn") = True And
                  (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                fs_SQL += " INNER JOIN " & _
                          "(SELECT ControlID FROM EmployeeControl" & _
                          " WHERE  ControlType = 3" & _
                          " AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & _
                          ") EC "
                fs_SQL += " ON Expense.ExpID = EC.ControlID "
            End If

            fs_SQL = fs_SQL & " WHERE IsInActive=0 "
            f_Dt = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
            Session("BudgetExpTableAJAX") = f_Dt

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills whichever dropdown is passed in with non-estimate budgets, ordered by BudgetID. When
    ''' ChkApprovedOnly is ticked, it keeps only budgets with isLocked = -1.
    ''' </summary>
    Private Sub fp_FillBudgetCombo(ByVal budgetCombo As DropDownList)
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                fs_SQL = "Select BudgetID, " & _
                      " BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'') as myText " & _
                      " "
            Else
                fs_SQL = "SELECT BudgetID, " & _
                      "BudgetID & """ + " |. " + """ & BudgetGroupDesc  as myText " & _
                      " "
            End If

            ' IIf adds the isLocked condition with its own trailing AND, so the clause reads
            ' either "isLocked=-1 AND IsEstimate=0" or just "IsEstimate=0".
            fs_SQL = fs_SQL & " from Budget WHERE " & IIf(ChkApprovedOnly.Checked, " isLocked=-1 AND ", "") & " IsEstimate=0 ORDER BY BudgetID;"

            budgetCombo.DataValueField = "BudgetID"
            budgetCombo.DataTextField = "myText"
            budgetCombo.DataSource = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 1, 10, Session("MaximumRecords"), True)
            budgetCombo.DataBind()
            ' The blank entry is added to Items after DataBind, because binding would replace
            ' items added earlier.
            budgetCombo.Items.Insert(0, New ListItem(String.Empty, String.Empty))
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' The visibility of gridService chooses the form mode. When the grid is hidden, the expense
    ''' fields show and the activity, hours and rate fields hide. When it is visible, the reverse
    ''' happens.
    ''' </summary>
    Private Sub fp_ShowHideControls()
        If gridService.Visible = False Then

            lblAC.Visible = False
            txtact.Visible = False
            lnkactList.Visible = False
            lblAGID.Visible = False
            ddAGID.Visible = False
            lblHrs.Visible = False
            txtHrs.Visible = False
            lblRate.Visible = False
            txtRate.Visible = False
            lblEC.Visible = True
            txtExp.Visible = True
            lnkExpList.Visible = True
            lblXGID.Visible = True
            ddXGID.Visible = True
            lblUnit.Visible = True
            txtUnit.Visible = True
            lblCost.Visible = True
            txtCost.Visible = True
            lblMU.Visible = True
            txtMU.Visible = True
            lblTax1.Visible = True
            txtTax1.Visible = True
            lblTax2.Visible = True
            txtTax2.Visible = True
            lblTax3.Visible = True
            txtTax3.Visible = True
            ' In expense mode the cost rate is hidden by SetVisibilityCssStyle instead of Visible,
            ' and activity rate retrieval is disabled.
            SetVisibilityCssStyle(lblCostRate, False)
            SetVisibilityCssStyle(TxtCostRate, False)
            chkGetRatesFromActivity.Enabled = False
        Else
            lblAC.Visible = True
            txtact.Visible = True
            lnkactList.Visible = True
            lblAGID.Visible = True
            ddAGID.Visible = True
            lblHrs.Visible = True
            txtHrs.Visible = True
            lblRate.Visible = True
            txtRate.Visible = True
            ' This branch leaves the tax fields as they are, so in service mode they keep whatever
            ' visibility they had before.
            lblEC.Visible = False
            txtExp.Visible = False
            lnkExpList.Visible = False
            lblXGID.Visible = False
            ddXGID.Visible = False
            lblUnit.Visible = False
            txtUnit.Visible = False
            lblCost.Visible = False
            txtCost.Visible = False
            lblMU.Visible = False
            txtMU.Visible = False

            ' The ShowCostRate and ShowBillRate flags in view state decide, through
            ' SetVisibilityCssStyle, whether the rate fields show. txtRate's Visible was already
            ' set True above.
            If ViewState("ShowCostRate") = True Then
                SetVisibilityCssStyle(lblCostRate, True)
                SetVisibilityCssStyle(TxtCostRate, True)
            Else
                SetVisibilityCssStyle(lblCostRate, False)
                SetVisibilityCssStyle(TxtCostRate, False)
            End If

            If ViewState("ShowBillRate") = True Then
                SetVisibilityCssStyle(lblRate, True)
                SetVisibilityCssStyle(txtRate, True)
            Else
                SetVisibilityCssStyle(lblRate, False)
                SetVisibilityCssStyle(txtRate, False)
            End If
            chkGetRatesFromActivity.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' When a different budget is chosen, its details are loaded and any pending edit is cancelled.
    ''' Controls are then enabled and the activity entry reset, and focus moves to txtCreatedby.
    ''' </summary>
    Private Sub ddBudgetId_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddBudgetId.SelectedIndexChanged
        fp_SelectBudgetDetails()
        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()
        txtCreatedby.Focus()
    End Sub

    ''' <summary>
    ''' Resets both the hours and the expense fields, since one form serves both line types. Some
    ''' fields are cleared in both halves.
    ''' </summary>
    Private Sub fp_ClearControls()
        'Hrs
        txtEmp.Text = ""
        ' Setting SelectedValue to "" works only if the list holds an empty item, which
        ' fp_FillCombos inserts. DropDownList throws ArgumentOutOfRangeException for a value it
        ' does not contain.
        ddEmpGroupId.SelectedValue = ""
        txtact.Text = ""
        ddAGID.SelectedValue = ""
        txtDesc.Text = ""
        txtHrs.Text = ""
        txtRate.Text = ""
        txtDone.Text = ""

        'Exp
        txtEmp.Text = ""
        ddEmpGroupId.SelectedValue = ""
        txtExp.Text = ""
        ddXGID.SelectedValue = ""
        txtDesc.Text = ""
        txtUnit.Text = ""
        txtCost.Text = ""
        txtMU.Text = ""
        txtTax1.Text = ""
        txtTax2.Text = ""
        txtTax3.Text = ""
        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""

        ' An index of -1 leaves no row selected in either grid.
        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1
    End Sub

End Class
