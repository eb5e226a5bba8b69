' Loads lookup data and estimate details for the estimate screen. It reads custom field types into
' ViewState, builds "ID |. description" lists for employees, activities and expenses into Session
' tables, binds the estimate, employee and group dropdowns, switches between the service and
' expense entry controls, and loads the selected estimate's header. Each query's text depends on
' Session("gs_DataProvider"): "SQL" joins text with + and coalesce, and any other provider uses &.
' fp_FillCombos calls fp_FillEstimateCombo and fp_FillEmpCombo, and several methods reuse the
' class-level dt and dr, overwriting each other's contents.
Imports System.Web.UI.WebControls

Partial Public Class Estimate
    Inherits BasePage

#Region "Field Mask Function"


    ''' <summary>
    ''' Records the field type of each of the estimate's three custom "Other" fields in ViewState,
    ''' reading the CustomLabel rows for the Estimate table.
    ''' </summary>
    Private Sub fp_GetEstimateCustomTypesExpense()
        Dim l_str_Select As String
        Dim l_Reader As System.Data.IDataReader = Nothing
        Dim l_Exception As Exception = Nothing
        l_str_Select = String.Empty

        ' These defaults stay in place for any field with no CustomLabel row, and also when the
        ' query fails, because the Catch only reports the error.
        Me.ViewState("Other1TypeEstimateExpense") = "String"
        Me.ViewState("Other2TypeEstimateExpense") = "String"
        Me.ViewState("Other3TypeEstimateExpense") = "String"

        l_str_Select = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType " & _
                        "FROM CustomLabel " & _
                        "WHERE cTableName = 'Estimate'"

        Try
            l_Reader = gf_ExecuteReader(l_str_Select, CType(Session("cnGlobal"), OleDbConnection))

            While (l_Reader.Read())
                ' Field names are compared in upper case, so "other1" also matches. Rows for other
                ' fields are ignored, and if a field appears twice the last row read wins.
                Select Case CStr(l_Reader("cFieldName")).ToUpper()
                    Case "OTHER1"
                        ' Appending "" turns the column into a String, so a null type is stored as
                        ' an empty string.
                        Me.ViewState("Other1TypeEstimateExpense") = l_Reader("cFieldType") & ""
                    Case "OTHER2"
                        Me.ViewState("Other2TypeEstimateExpense") = l_Reader("cFieldType") & ""
                    Case "OTHER3"
                        Me.ViewState("Other3TypeEstimateExpense") = l_Reader("cFieldType") & ""
                End Select
            End While

        Catch l_Exception
            gp_ExceptionHandler(l_Exception, False, "")
        Finally
            ' Runs on both the success and the error path, so the reader is closed either way.
            gp_CloseReader(l_Reader)

            l_str_Select = Nothing
        End Try
    End Sub

#End Region

    'Function calls
    'To fill employee combobox
    Private Sub fp_FillEmpCombo()
        Dim lstr_sql As String
        Dim lstr_SELECT As String = ""

        ' Under SQL, coalesce stops a null name part from blanking the whole text. For example,
        ' E01 with last name Smith, no first name and title PM gives "E01 |. Smith |.  |. PM".
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_sql = "Select EmployeeID, " & _
                        " EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' + " & _
                        " coalesce(EmpTitle,'') as ID  "
        Else
            lstr_sql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName & "" |. "" & EmpTitle as ID  "
        End If

        ' Must be built before the next line extends lstr_sql, because both statements share the
        ' same select list but have different FROM/WHERE clauses.
        lstr_SELECT = lstr_sql & " FROM Employee WHERE Status ='Active'"
        ' This takes active non-sub employees plus active rows whose VendorType is not 0.
        lstr_sql = lstr_sql & " FROM Employee WHERE (Status = 'Active' AND ((IsSub = 0 OR IsSub IS NULL) OR (VendorType <>" & CStr(0) & ")))"

        ' dt is class-level and is overwritten again below, so after this method it holds the list
        ' of all active employees.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_sql, 1, 10, CInt(Session("MaximumRecords")), True)
        ' This session entry gets the list above; EstVenEmpTableAJAX below gets every active
        ' employee.
        Session("EstEmployeeTableAJAX") = dt

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_SELECT, 1, 10, CInt(Session("MaximumRecords")), True)
        Session("EstVenEmpTableAJAX") = dt


    End Sub

    'To fill all combobox.
    Private Sub fp_FillCombos()
        Dim lstr_SQLstr_sql As String

        ' The setting is read only once per session, keyed by the upper-cased user ID. Later calls
        ' reuse the cached value.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, CStr(Session("gs_UserID").ToUpper)))


        ' The estimate dropdown is bound only when the session flag is the string "False". The
        ' employee, activity and expense lists are refreshed on every call.
        If Session("SessionExpired") = "False" Then
            Call fp_FillEstimateCombo(ddEstimateId)
        End If
        fp_FillEmpCombo()

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_SQLstr_sql = "Select ActivityID, " & _
                        " ActivityID + ' |. ' + coalesce(ActivityDescription,'') as ID  "
        Else
            lstr_SQLstr_sql = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription as ID  "
        End If

        lstr_SQLstr_sql = lstr_SQLstr_sql & " FROM Activity "
        ' When employee control is not skipped, security is on and the user is not SUPERVISOR, an
        ' inner join with the user's EmployeeControl rows of ControlType 2 limits the list to the
        ' activities assigned to that user. Doubling the quotes turns O'Neil into 'O''Neil'.
        If Session("giEstimate_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lstr_SQLstr_sql += " INNER JOIN " & _
             "(SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            lstr_SQLstr_sql += " ON Activity.ActivityID = EC.ControlID "
        End If
        ' Appended after the optional join so that the join stays between FROM and WHERE.
        lstr_SQLstr_sql = lstr_SQLstr_sql & " WHERE IsInActive = 0 "
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_SQLstr_sql, 1, 10, CInt(Session("MaximumRecords")), True)
        Session("EstActTableAJAX") = dt


        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_SQLstr_sql = "Select ExpID, " & _
                        " ExpID + ' |. ' + coalesce(ExpDescription,'') as ID  "
        Else
            lstr_SQLstr_sql = "SELECT ExpID, ExpID & "" |. "" & ExpDescription as ID  "
        End If

        lstr_SQLstr_sql = lstr_SQLstr_sql & " FROM Expense "
        ' Uses the same restriction as for activities, but with ControlType 3 and matched against
        ' expense IDs.
        If Session("giEstimate_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lstr_SQLstr_sql += " INNER JOIN " & _
             "(SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            lstr_SQLstr_sql += " ON Expense.ExpID = EC.ControlID "
        End If
        lstr_SQLstr_sql = lstr_SQLstr_sql & " WHERE IsInActive = 0 "
        dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lstr_SQLstr_sql, 1, 10, CInt(Session("MaximumRecords")), True)
        Session("EstExpTableAJAX") = dt

    End Sub

    'To fill the estimate combo
    Private Sub fp_FillEstimateCombo(ByVal budgetCombo As DropDownList)
        ' Binds the estimates, which are Budget rows with IsEstimate = -1, showing "BudgetID |.
        ' description" and using BudgetID as the value.
        Dim lstr_SqlStr As String = ""
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_SqlStr = "Select BudgetID, " & _
                        " BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'') as myText  "
        Else
            lstr_SqlStr = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
        End If
        lstr_SqlStr = lstr_SqlStr & " FROM Budget WHERE IsEstimate = -1"
        budgetCombo.DataValueField = "BudgetID"
        budgetCombo.DataTextField = "myText"
        budgetCombo.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_SqlStr, 1, 10, CInt(Session("MaximumRecords")), True)
        budgetCombo.DataBind()
        ' Inserted after DataBind, because binding replaces the list's items. The list therefore
        ' opens on an empty choice.
        budgetCombo.Items.Insert(0, New ListItem(String.Empty, String.Empty))
    End Sub

    'To fill the employee combo.
    Private Sub fp_FillEmployeeCombo(ByVal dg As DropDownList)
        ' Adds the blank choice as a data row before binding, not as a list item. It also
        ' overwrites the class-level dt and dr.
        Dim lstr_sql As String = ""

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_sql = "Select EmployeeID, " & _
                        " EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' + " & _
                        " coalesce(EmpTitle,'') as myText  "
        Else
            lstr_sql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName & "" |. "" & EmpTitle as myText  "

        End If
        lstr_sql = lstr_sql & " FROM Employee WHERE Status ='Active'"
        dg.DataValueField = "EmployeeID"
        dg.DataTextField = "myText"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_sql, 1, 10, CInt(Session("MaximumRecords")), True)
        dr = dt.NewRow()
        ' Column 0 is EmployeeID, so the blank entry's value is an empty string.
        dr(0) = ""
        dt.Rows.InsertAt(dr, 0)

        dg.DataSource = dt
        dg.DataBind()


    End Sub


    ''' <summary>
    ''' Binds the active activity groups to ddAGID. The local dt and dr hide the class-level ones,
    ''' so those are left untouched.
    ''' </summary>
    Private Sub FillActivityGroupCombo()
        Dim lstr_sql As String = ""

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_sql = "Select AGID, " & _
                        " AGID + ' |. ' + coalesce(AGDesc,'') as ID  "
        Else
            lstr_sql = "SELECT AGID, AGID & "" |. "" & AGDesc as ID  "
        End If

        lstr_sql = lstr_sql & " from ActivityGroup"
        lstr_sql = lstr_sql & " WHERE IsInActive = 0 "

        ddAGID.DataValueField = "AGID"
        ddAGID.DataTextField = "ID"
        Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_sql, 1, 10, CInt(Session("MaximumRecords")), True)
        Dim dr As DataRow = dt.NewRow
        ' This new row has every column empty and is placed first, giving the list a blank entry.
        dt.Rows.InsertAt(dr, 0)
        ddAGID.DataSource = dt
        ddAGID.DataBind()

    End Sub

    ''' <summary>
    ''' Same pattern as FillActivityGroupCombo, applied to the active expense groups and ddXGID.
    ''' </summary>
    Private Sub FillExpenseGroupCombo()
        Dim lstr_sql As String = ""

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstr_sql = "Select XGID, " & _
                        " XGID + ' |. ' + coalesce(XGName,'') as ID  "
        Else
            lstr_sql = "SELECT XGID, XGID & "" |. "" & XGName as ID  "
        End If
        lstr_sql = lstr_sql & " from ExpenseGroup"
        lstr_sql = lstr_sql & " WHERE IsInActive = 0 "
        ddXGID.DataValueField = "XGID"
        ddXGID.DataTextField = "ID"
        Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstr_sql, 1, 10, CInt(Session("MaximumRecords")), True)
        Dim dr As DataRow = dt.NewRow
        dt.Rows.InsertAt(dr, 0)
        ddXGID.DataSource = dt
        ddXGID.DataBind()

    End Sub

    'This is to show and hide the service and expense controls according to the grid that is shown.
    Private Sub fp_ShowHideControls()
        ' The service grid's visibility is checked first. If it is hidden, the expense entry
        ' controls are shown and the expense groups are re-queried. If only the expense grid is
        ' hidden, the activity controls are shown instead. If both grids are visible, nothing
        ' changes.
        If Not gridService.Visible Then
            lblAC.Visible = False
            txtact.Visible = False
            lstact.Visible = False
            lblHrs.Visible = False
            txtHrs.Visible = False
            lblRate.Visible = False
            txtRate.Visible = False
            lblEC.Visible = True
            txtExp.Visible = True
            lstexp.Visible = True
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
            lblActivityGrp.Visible = False
            ddAGID.Visible = False
            lblExpGrp.Visible = True
            ddXGID.Visible = True
            FillExpenseGroupCombo()
        ElseIf Not GridExpense.Visible Then
            lblAC.Visible = True
            txtact.Visible = True
            lstact.Visible = True
            lblHrs.Visible = True
            txtHrs.Visible = True
            lblRate.Visible = True
            txtRate.Visible = True
            lblEC.Visible = False
            txtExp.Visible = False
            lstexp.Visible = False
            lblUnit.Visible = False
            txtUnit.Visible = False
            lblCost.Visible = False
            txtCost.Visible = False
            lblMU.Visible = False
            txtMU.Visible = False
            lblTax1.Visible = False
            txtTax1.Visible = False
            lblTax2.Visible = False
            txtTax2.Visible = False
            lblTax3.Visible = False
            txtTax3.Visible = False
            lblActivityGrp.Visible = True
            ddAGID.Visible = True
            lblExpGrp.Visible = False
            ddXGID.Visible = False
            FillActivityGroupCombo()
        End If
    End Sub

    'On select of estimate id from the combo box, estimate details will be shown on thr screen.
    Private Sub ddEstimateId_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddEstimateId.SelectedIndexChanged

        ' The details are loaded first, and then fp_CancelEst and fp_AddActivity run on the newly
        ' loaded estimate.
        fp_SelectEstimateDetails()

        fp_CancelEst()
        fp_AddActivity()
        txEstimateDesc.Focus()
    End Sub

    'to select estimate details of selected estimate.
    Private Sub fp_SelectEstimateDetails()
        ' When opened with pType=Main, nothing is loaded and the fields keep their current values.
        If Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "Main" Then
            Exit Sub
        End If

        Dim lstr_sql As String
        lstr_sql = ""


        ' Single quotes in the selected ID are doubled so the value stays inside the SQL literal.
        lstr_sql = "SELECT * FROM Budget WHERE BudgetID ='" & ddEstimateId.SelectedValue.ToString.Replace("'", "''") & "'"

        Try

            f_Reader = gf_ExecuteReader(lstr_sql, CType(Session("cnGlobal"), OleDbConnection))

            ' If no row matches, the fields keep their earlier values. If several rows match, the
            ' last one read wins.
            While f_Reader.Read()

                txEstimateDesc.Text = "" & f_Reader("BudgetGroupDesc") & ""

                If Not IsDBNull(f_Reader("EmployeeID")) Then
                    txtcreatedby.Text = f_Reader("EmployeeID").Trim
                Else
                    txtcreatedby.Text = ""
                End If

                ddStatus.SelectedValue = "" & f_Reader("Status") & ""

                ' The string is converted to Boolean. An empty IsLocked value fails to convert and
                ' sends control to the Catch.
                chkApprove.Checked = "" & f_Reader("IsLocked") & ""
                txtMiscAmt.Text = "" & f_Reader("BudgetMiscAmt") & ""

                ViewState("estApprovalStatus") = "" & f_Reader("ApprovalStatus") & ""
                ViewState("estSubmittedBy") = "" & f_Reader("SubmittedBy") & ""
                ViewState("estApprovedBy") = "" & f_Reader("ApprovedBy") & ""

            End While

            ' Closed here so the grid fills below start with the reader released. The Finally
            ' closes it again to cover the error path.
            gp_CloseReader(f_Reader)

            ' An approved estimate is locked for users who lack AllowUpdateApproved_Estimate, and
            ' the lock is recorded in Session. Otherwise each control's access comes from its own
            ' permission in Session.
            If chkApprove.Checked And Session("AllowUpdateApproved_Estimate") = False Then
                lnkUpdate.Enabled = False
                lnkDeleteEstimate.Enabled = False
                lnkDelete.Enabled = False
                txtMiscAmt.Enabled = False
                chkApprove.Enabled = False
                gridService.Enabled = False
                GridExpense.Enabled = False
                Session("chkApproveEstimateChkd") = True
            Else
                lnkUpdate.Enabled = Session("AllowUpdate_Estimate")
                lnkDeleteEstimate.Enabled = Session("AllowDelete_Estimate")
                lnkDelete.Enabled = Session("DeleteRow_Estimate")
                txtMiscAmt.Enabled = True
                chkApprove.Enabled = Session("AllowApprove_Estimate")
                gridService.Enabled = True
                GridExpense.Enabled = True
                Session("chkApproveEstimateChkd") = False
            End If

            ' After loading, the service grid is shown and the expense grid is hidden, and then
            ' both grids are filled.
            GridExpense.Visible = False

            gridService.Visible = True
            fp_FillServiceGrid()
            fp_FillExpenseGrid()

            Dim TotalValue As Double

            ' totalExp and totalLab are read after both grid fills. For example, with totalExp
            ' 120, misc "$30.00" and totalLab 450, the total is 600, formatted to
            ' gs_DecimalPlacesForAmounts decimal places.
            If txtMiscAmt.Text = "" Then txtMiscAmt.Text = 0
            TotalValue = totalExp + Convert.ToDouble(txtMiscAmt.Text.Replace("$", "")) + totalLab
            txtTotal.Text = FormatCurrency(TotalValue, gs_DecimalPlacesForAmounts)
            ' The misc amount is reformatted only after it has been used in the total, so the "$"
            ' removal above only ever sees the previous text.
            txtMiscAmt.Text = FormatCurrency(txtMiscAmt.Text, gs_DecimalPlacesForAmounts)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)

        End Try

    End Sub

End Class
