#Region "   Imports"
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Provides the editing, navigation, saving, printing and copy/paste logic of the TC1_AJAX
    ''' time-entry page around the gridTE grid. Navigation writes the selected row index to
    ''' ViewState("ReturnGridSelectedIndex"), and BindGrid reapplies it to gridTE after every
    ''' rebind. Saving validates the detail fields, calls updateTimeEntry and then fp_Refresh, so
    ''' the grid reflects the change before the success script is registered. The print links pass a
    ''' report path to fp_PrintReport, which builds a selection formula from the period and the
    ''' employee or project, stores it in Session and previews the report. Copy/paste takes two
    ''' clicks on LnkPaste: the first (text "Copy") highlights the checked rows, and the second
    ''' (text "Paste") calls fp_PasteTEntries and restores the "Copy" text.
    ''' </summary>
    Private Sub fp_LockForEdit(ByVal pIsLocked As Boolean)
        ' The lock state goes to the client through hdnIsLocked. Dropdown lists are hidden with
        ' CSS visibility, which keeps their layout space, while text boxes become read-only and
        ' check boxes and time dropdowns are disabled.
        If pIsLocked = True Then
            'Make the fields read only
            hdnIsLocked.Value = True
            lnkDelete.Enabled = False

            ' View-by indexes 0 and 2 use the txtEmpProj2/lstcmbEmp2 pair, and index 1 uses
            ' txtEmpProj/lstcmbEmp1. Any other index leaves both pairs unchanged.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                txtEmpProj2.ReadOnly = True
                lstcmbEmp2.Style.Add("visibility", "hidden")
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                txtEmpProj.ReadOnly = True
                lstcmbEmp1.Style.Add("visibility", "hidden")
            End If
            txtaHours.ReadOnly = True
            txtTEHours.ReadOnly = True
            txtTEBillRate.ReadOnly = True
            txtTECostRate.ReadOnly = True
            txtTETax1.ReadOnly = True
            txtTETax2.ReadOnly = True
            txtTETax3.ReadOnly = True
            chkBillable.Enabled = False
            chkApproved.Enabled = False
            chkOT.Enabled = False
            chkXtra.Enabled = False
            ddStartTime.Enabled = False
            ddStopTime.Enabled = False
            lstExpenseAccount.Style.Add("visibility", "hidden")
            lstIncomeAccount.Style.Add("visibility", "hidden")
            txtIncomeAccount.ReadOnly = True
            txtExpenseAccount.ReadOnly = True
        Else
            'Make the fields editable
            hdnIsLocked.Value = False
            lnkDelete.Enabled = True

            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                txtEmpProj2.ReadOnly = False
                lstcmbEmp2.Style.Add("visibility", "visible")
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                txtEmpProj.ReadOnly = False
                lstcmbEmp1.Style.Add("visibility", "visible")
            End If

            ' Unlocking shows both employee dropdown lists whatever the view-by index, so the
            ' per-index visibility set just above does not limit them.
            lstcmbEmp1.Style.Add("visibility", "visible")
            lstcmbEmp2.Style.Add("visibility", "visible")

            txtaHours.ReadOnly = False
            txtTEHours.ReadOnly = False
            txtTEBillRate.ReadOnly = False
            txtTECostRate.ReadOnly = False
            ' The cost-rate box is the only text box whose Enabled is also forced to True on
            ' unlock. The lock branch only makes it read-only.
            txtTECostRate.Enabled = True
            txtTETax1.ReadOnly = False
            txtTETax2.ReadOnly = False
            txtTETax3.ReadOnly = False
            chkOT.Enabled = True
            chkXtra.Enabled = True
            chkBillable.Enabled = True
            chkApproved.Enabled = True
            ddStartTime.Enabled = True
            ddStopTime.Enabled = True
            lstExpenseAccount.Style.Add("visibility", "visible")
            lstIncomeAccount.Style.Add("visibility", "visible")
            txtIncomeAccount.ReadOnly = False
            txtExpenseAccount.ReadOnly = False
        End If

    End Sub

    ''' <summary>
    ''' Rebinds a grid to a table. When the current page has become empty it steps CurrentPageIndex
    ''' back so a page with rows is shown, and it then reselects the stored row in gridTE, whichever
    ''' grid was passed.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable, Optional ByVal pResetGridPageIndex As Boolean = False)
        Try
            grid.DataSource = Nothing
            grid.DataSource = pTable

            ' The reset runs before the back-step checks, so with True the index is 0 and neither
            ' back-step below fires.
            If pResetGridPageIndex = True Then
                grid.CurrentPageIndex = 0
            End If

            'This condition takes care of setting the right page index when the last row in the last page is deleted. 
            'Erstwhile behaviour was such that, when last row in last page is deleted, the previous page is 
            'not displayed in the grid. 
            If grid IsNot Nothing AndAlso grid.Items.Count <= 1 AndAlso _
                    (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
                ' Items.Count still reflects the previous bind. For example, on page index 2 of 3
                ' with one row, deleting that row leaves Items.Count at 1, so the index becomes 1
                ' and the previous page is shown.
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            End If
            ' A table that is Nothing or has no rows takes the else branch, which can step back
            ' one more page when the index is still above 0.
            If pTable IsNot Nothing AndAlso pTable.Rows.Count <> 0 Then
                grid.DataBind()
            Else
                If grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0 Then
                    grid.CurrentPageIndex = grid.CurrentPageIndex - 1
                    grid.DataBind()
                Else
                    'setting the grid page index to 0, resulted in an unexpected exception.
                    grid.DataBind() 'setting the grid page index to 0, resulted in an unexpected exception.
                End If
            End If

            ' A missing value or -1 means no row to restore. fp_MoveNext and fp_MovePrevious write
            ' this key.
            If Me.ViewState("ReturnGridSelectedIndex") IsNot Nothing AndAlso CInt(Me.ViewState("ReturnGridSelectedIndex")) <> -1 Then
                gridTE.SelectedIndex = CInt(Me.ViewState("ReturnGridSelectedIndex"))
            End If
        Catch ex As Exception
            ' Binding errors go to gp_ExceptionHandler and are not rethrown, so callers continue
            ' as if the bind succeeded.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub

    ''' <summary>
    ''' Moves the selection up one row within the current grid page. On an empty grid or at row 0 it
    ''' disables lnkPrevious instead, and every call re-enables lnkNext.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Dim gridItemsCount As Integer
        lnkNext.Enabled = True
        gridItemsCount = gridTE.Items.Count
        If gridItemsCount > 0 And (gridTE.SelectedIndex > 0) Then
            ' The checkbox of the row being left is cleared before the index changes, because
            ' SelectedItem refers to that row only until SelectedIndex is changed.
            CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = False
            gridTE.SelectedIndex = gridTE.SelectedIndex - 1
            ' Stored so BindGrid can reselect the same row after the next rebind.
            Me.ViewState("ReturnGridSelectedIndex") = gridTE.SelectedIndex
            ' Called after both the index and ViewState are updated, so it works on the new
            ' selection.
            FillTimeEntryDetails()


        Else
            lnkPrevious.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Moves the selection down one row within the current page. For example, with 5 rows and index
    ''' 4 it disables lnkNext instead of moving.
    ''' </summary>
    Private Sub fp_MoveNext()
        Dim gridItemsCount As Integer
        lnkPrevious.Enabled = True
        gridItemsCount = gridTE.Items.Count
        If gridItemsCount > 0 And gridTE.SelectedIndex < gridItemsCount - 1 Then
            ' With no selection (-1), the first Next selects row 0 rather than row 1 and clears
            ' row 0's checkbox.
            If gridTE.SelectedIndex = -1 Then
                gridTE.SelectedIndex = 0
                CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = False
            Else
                CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = False
                gridTE.SelectedIndex = gridTE.SelectedIndex + 1
            End If
            Me.ViewState("ReturnGridSelectedIndex") = gridTE.SelectedIndex
            FillTimeEntryDetails()

        Else
            lnkNext.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' A Nothing sender marks a new entry (blnIsNew True). A non-Nothing sender is an edit and
    ''' needs a value in txtTEID, otherwise the method returns without saving.
    ''' </summary>
    Private Sub fp_cmdUpdateClick(ByVal sender As Object)
        Dim ls_msg As String
        Dim blnIsNew As Boolean = False
        Dim blnRetStatus As Boolean
        Dim dblActualHours As Double    'Declared in order to avoid raising error in the following line 
        'on empty ahours value while zero hour entries are allowed
        Dim bAllowZeroHourEntry As Boolean
        If sender Is Nothing Then
            blnIsNew = True
        End If
        If sender IsNot Nothing Then
            If txtTEID.Text.Trim.Equals(String.Empty) Then
                Exit Sub
            End If
        End If
        ' When DCAA_Compliant is True, the employee box for the current view must equal
        ' Session("gs_UserID"), otherwise an alert is shown and nothing is saved. View-by indexes
        ' other than 1 check txtEmpProj, and index 1 checks txtEmpProj2.
        If Me.ViewState("DCAA_Compliant") = True Then
            If cmbViewBy.SelectedIndex <> 1 Then
                'Users other than Super Visor
                If (Session("gs_UserID") <> txtEmpProj.Text.Trim) Then
                    If Me.ViewState("DCAA_Compliant") = True Then
                        'User cannot update other's time entries when DCAA compliant setting is turned on.
                        Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot update time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "", False, "", Page.Title)
                        Exit Sub
                    End If
                End If
            Else
                'Super Visor user
                If (Session("gs_UserID") <> txtEmpProj2.Text.Trim) Then
                    If Me.ViewState("DCAA_Compliant") = True Then
                        'User cannot update other's time entries when DCAA compliant setting is turned on.
                        Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot update time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "", False, "", Page.Title)
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Reads the zero-hour setting with default "0", and the result is converted to Boolean.
        bAllowZeroHourEntry = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")

        If sender IsNot Nothing Then
            ' On the edit path, a hidden hours box takes the value of the visible one, so the two
            ' "not empty" checks below pass when only one hours field is displayed.
            If txtaHours.Attributes.CssStyle("display") = "none" Then
                txtaHours.Text = txtTEHours.Text
            End If
            If txtTEHours.Attributes.CssStyle("display") = "none" Then
                txtTEHours.Text = txtaHours.Text
            End If
        End If

        ' Or evaluates all three tests. Any one blank field stops the save with a client-side
        ' modal alert.
        If txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Or txtActivity.Text.Trim.Equals(String.Empty) Then
            ls_msg = "Please enter required fields."
            ' Both validation alerts register under the same type and key, "Alert Message", and
            ' each is followed by Exit Sub, so only one is emitted per request.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" + ls_msg + "'); </script>")
            Exit Sub
        End If
        If txtaHours.Text.Trim.Length <= 0 Or txtTEHours.Text.Trim.Length <= 0 Then
            ls_msg = "Hours field cannot be empty."
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" + ls_msg + "'); </script>")
            Exit Sub
            'while zero hour entries are allowed, errors get raised in the following line since 
            ' no value gets assigned to dblActualHours
        Else
            If txtaHours.Text.Trim <> "" Then
                ' The trimmed text is converted implicitly to Double, so "0" or "0.00" both give 0
                ' for the zero-hour check below.
                dblActualHours = txtaHours.Text.Trim
            End If
        End If

        ' If zero-hour entries are allowed, the save goes ahead whatever the hours. If they are
        ' not, an actual-hours value of 0 disables lnkSave and shows an alert instead of saving.
        If bAllowZeroHourEntry = True Then
            blnRetStatus = updateTimeEntry(blnIsNew)
            If blnRetStatus = True Then
                'lnkSave.Text remains as New in New Time Entry Mode and also
                'after the record is saved in DB.
                'Changing lnkSave.Text to Save from New resulted in unexpected behavior
                ' Hence later only lnkSave.Enabled was set to True so as to avoid unexpected behaviour.
                If Session("RBAddNewModeTE") = True Then
                Else
                    ' After a successful save, lnkSave stays enabled in add-new mode
                    ' (Session("RBAddNewModeTE") True) and is disabled otherwise.
                    lnkSave.Enabled = False
                End If
            End If
        Else
            If dblActualHours = 0 Then
                lnkSave.Enabled = False
                Alert.Show("Zero Hour Time Entry is not allowed.", "", False, "", Page.Title)
                Exit Sub
            Else
                blnRetStatus = updateTimeEntry(blnIsNew)
                If blnRetStatus = True Then
                    'lnkSave.Text remains as New in New Time Entry Mode and also
                    'after the record is saved in DB.
                    'Changing lnkSave.Text to Save from New resulted in unexpected behavior
                    ' Hence later only lnkSave.Enabled was set to True so as to avoid unexpected behaviour.
                    If Session("RBAddNewModeTE") = True Then
                    Else
                        lnkSave.Enabled = False
                    End If
                End If
            End If
        End If
        ' Nothing was saved: no refresh and no success message.
        If blnRetStatus = False Then Exit Sub

        ' Reloads the current page and then re-checks the checkbox of the still-selected row, so
        ' the saved row stays marked.
        fp_Refresh(gridTE.CurrentPageIndex)
        If gridTE.DataSource IsNot Nothing Then
            If gridTE.Items.Count > 0 Then
                If gridTE.SelectedIndex <> -1 Then
                    CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True
                End If
            End If
        End If

        ' Only the edit path calls fp_HideEditPanel. A new entry saved with a Nothing sender skips
        ' it.
        If sender IsNot Nothing Then
            fp_HideEditPanel(False)
        End If

        Session("TCViewMode") = "Edit" 'Moved here in order to prevent showing of new Edit screen 
        'after updating time entry while sender is nothing


        ls_msg = "Data updated successfully"

        ' The success text is shown by the client function gf_DisplayUpdateAddMessage with the
        ' "MID" argument.
        Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" + ls_msg + "','" + "MID" + "'); </script>")
    End Sub

    ''' <summary>
    ''' Each print link passes a report path relative to Session("ReportsPath"). fp_PrintReport adds
    ''' the filter and opens the preview.
    ''' </summary>
    Protected Sub lnkPrintSV1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV1.Click
        fp_PrintReport("TimeExpense\Weekview Timecard.rpt")
    End Sub
    Protected Sub lnkPrintSV3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV3.Click
        fp_PrintReport("Employee\Employee Time Card(bi-weekly).rpt")
    End Sub
    Protected Sub lnkPrintSV4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV4.Click
        fp_PrintReport("Employee\Employee Time Card(daily).rpt")
    End Sub
    Protected Sub lnkPrintSV5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV5.Click
        fp_PrintReport("Employee\Employee Time Records with Start and Stop Time.rpt")
    End Sub
    Protected Sub lnkPrintSV6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV6.Click
        fp_PrintReport("TimeExpense\Time Verification.rpt")
    End Sub
    Protected Sub lnkPrintSV7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV7.Click
        fp_PrintReport("TimeExpense\Time Verification(with memo).rpt")
    End Sub
    Protected Sub lnkPrintSV8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV8.Click
        ' Shows an alert instead of the report when the rate-visibility session flags restrict
        ' bill or cost rates and the user ID does not match "SUPERVISOR".
        If (Session("gi_TEShowBill_CostRates") = False Or Session("gi_TEHideCostRate") <> False) And Session("gs_UserID") & "".ToUpper <> "SUPERVISOR" Then
            Alert.Show("Your security settings does not allow you to view this report.", "", False, "", Page.Title)
        Else
            fp_PrintReport("Project\project time records.rpt")
        End If
    End Sub
    Protected Sub lnkPrintSV9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV9.Click
        If (Session("gi_TEShowBill_CostRates") = False Or Session("gi_TEHideCostRate") <> False) And Session("gs_UserID") & "".ToUpper <> "SUPERVISOR" Then
            Alert.Show("Your security settings does not allow you to view this report.", "", False, "", Page.Title)
        Else
            fp_PrintReport("Project\Project Time Records(by emp-activity).rpt")
        End If
    End Sub
    Protected Sub lnkPrintSV10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV10.Click
        fp_PrintReport("Project\Project Control Hours Comparison.rpt")
    End Sub
    ''' <summary>
    ''' An empty report name does nothing. Otherwise the method builds a selection formula, stores
    ''' it in Session("ls_SelFormula") and opens a print preview.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ll_day As Short
        Dim ld_date_from, ld_date_to As String
        Dim li_value As Short
        Dim ls_string_array, ls_formula_array As String()
        Dim ls_date_field_names As String()
        Dim selectstr As String
        Dim ls_MainReportName As String
        Dim ls_SQL As String
        Dim ldt_tempDate As Date
        Dim ls_PeriodIncludeDate As String
        Dim dateFilter As String = ""
        Dim la_NoDataValue As String = "{?PARAM"
        Dim ls_msg As String = ""


        ls_PeriodIncludeDate = txtPeriodIncludeDate.Text.Trim()
        ld_date_from = ""
        ld_date_to = ""
        li_value = 0
        ls_string_array = Nothing
        ls_formula_array = Nothing
        ls_MainReportName = ""
        If ls_report <> "" Then
            ' When opened from invoice details with an InvoiceNo, it looks up the TransactionID
            ' for that invoice and project where PayID is null, and filters on it instead of on a
            ' date range. Single quotes are doubled before they are inserted into the SQL.
            If Session("CalledFromInvoiceDetails") = True AndAlso Request.QueryString("InvoiceNo") <> "" Then
                Dim ls_res As String
                ls_SQL = "SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum='" & Replace(Request.QueryString("InvoiceNo"), "'", "''") & "' AND ProjectID='" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' AND PayID IS NULL;"
                ls_res = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
                ' Wraps the returned ID in braces so it matches the braced form compared in the
                ' formula.
                ls_res = "{" & ls_res & "}"
                dateFilter = "((" & "{TimeEntry.TransactionID}" & "='" & ls_res & "') "
            Else
                ' GetDateFilter supplies ld_date_from and ld_date_to for the chosen period. Both
                ' must parse as dates for the CType calls that follow.
                GetDateFilter(cmbPeriod.SelectedItem.Text, ls_PeriodIncludeDate, True, ld_date_from, ld_date_to)
                ' Produces a formula of the form (({TimeEntry.TEDate} >= Date(y, m, d) AND
                ' {TimeEntry.TEDate} <= Date(y, m, d)), built from the year, month and day of each
                ' bound.
                dateFilter = "(({" & "TimeEntry.TEDate" & "} >= " & "Date(" & CType(ld_date_from, Date).Year & ", " & CType(ld_date_from, Date).Month & ", " & CType(ld_date_from, Date).Day & ")"
                dateFilter &= " AND {" & "TimeEntry.TEDate" & "} <= " & "Date(" & CType(ld_date_to, Date).Year & ", " & CType(ld_date_to, Date).Month & ", " & CType(ld_date_to, Date).Day & "))"
            End If

            ' Employee views restrict EmployeeID to the single value in txtEmpProj, using >= and
            ' <= on the same value.
            If (cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2) Then
                dateFilter = dateFilter & " AND ({" & "TimeEntry.EmployeeID" & "} >= '" & (txtEmpProj.Text.Trim.Replace("'", "''") & "' AND {" & "TimeEntry.EmployeeID" & "} <= '" & (txtEmpProj.Text.Trim.Replace("'", "''") & "'))"))
            Else
                'Check for DCAA settings
                If Session("giTERUDNUrTEs") = True Then
                    dateFilter = dateFilter & " AND ({" & "TimeEntry.ProjectID" & "} >= '" & (txtEmpProj.Text.Trim.Replace("'", "''") & "' AND {" & "TimeEntry.ProjectID" & "} <= '" & (txtEmpProj.Text.Trim.Replace("'", "''") & "'))"))
                Else
                    dateFilter = dateFilter + (" AND (({" & "TimeEntry.ProjectID" & "} >= " & "'" & txtEmpProj.Text.Trim.Replace("'", "''") & "' AND {" & "TimeEntry.ProjectID" & "} <= '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' ) AND ({" & "TimeEntry.EmployeeID" & "} >= '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND {" & "TimeEntry.EmployeeID" & "} <= '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')))")
                End If
            End If

            If dateFilter <> "" Then
                Session("ls_SelFormula") = dateFilter
            End If
            Try
                'Print Preview
                ls_MainReportName = Session("ReportsPath") & "\" & ls_report
                ' "PV" selects preview mode. Errors are passed to gp_ExceptionHandler, so a failed
                ' preview does not stop the handler.
                gp_PrintReportNET("PV", ls_MainReportName, dateFilter, li_value, ls_string_array, ls_formula_array, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
            End Try




            ' Set after every non-empty print request, whether or not the preview succeeded.
            Session("gs_TC1FocusID") = "DoNotFocus"
        End If
    End Sub
    Private Sub gridTE_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTE.PreRender
        ' Runs on every render, so the footer layout is applied after each bind.
        gp_SpanDataGridFooter(gridTE)
    End Sub

    ''' <summary>
    ''' Loads every column of the checked grid rows, matched by TEID, into fdt_PasteTC through
    ''' fda_CopyPaste. The attached OleDbCommandBuilder lets the adapter generate insert, update and
    ''' delete commands from this single-table select.
    ''' </summary>
    Private Sub fp_FillDatasetWithToBeCopiedRows()
        Dim ls_proj_cond(4), ls_selectstr(4), ls_whereclause(4), ls_orderby(4), ls_SQLselect As String
        Dim cmdBuilder As OleDbCommandBuilder

        ls_selectstr(0) = "SELECT TimeEntry.TEDate, TimeEntry.ProjectID, TimeEntry.EmployeeID, TimeEntry.ActivityID, " & _
                       "TimeEntry.StartTime, TimeEntry.StopTime, TimeEntry.TEHours, TimeEntry.aHours, TimeEntry.TEDescription, " & _
                       "TimeEntry.ProjectName, TimeEntry.TEBill, TimeEntry.TEMemoExists, TimeEntry.TEPosted, TimeEntry.isSub, " & _
                       "TimeEntry.LastUpdated, TimeEntry.QBLinkID, TimeEntry.TEBillRate, TimeEntry.TEBillStatus, " & _
                       "TimeEntry.TECompTime, TimeEntry.TECostRate, TimeEntry.TEFlag1, TimeEntry.TEFlag2, TimeEntry.TEFlag3, " & _
                       "TimeEntry.TEID, " & _
                       "TimeEntry.TEMemo, TimeEntry.TEOT, TimeEntry.TETax1, TimeEntry.TETax2, TimeEntry.TETax3, TimeEntry.TETaxFlag, " & _
                       "TimeEntry.TEXtraWork, TimeEntry.TransactionID, TimeEntry.TransNumOld, TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus, " & _
                       "TimeEntry.WUD,TimeEntry.Classification,TimeEntry.IncomeAccountID,TimeEntry.ExpenseAccountID,TimeEntry.ClassID "

        ls_selectstr(0) &= ",ShowMemoOnInvoice,ShowMemoOnJournal,VendorBillID,Other1,Other2,Other3,Other4,Other5,Other6,CreatedOn,LineNumber "

        ' The Linked column is 1 when any of QBLinkID, ptlinkid, MYOBLinkID or SBAlinkID is set,
        ' and 0 when all are null. JET needs SWITCH, while other providers use CASE.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_selectstr(0) &= ",SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked "
        Else
            ls_selectstr(0) &= ",Linked = CASE WHEN TimeEntry.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END "
        End If
        ls_selectstr(0) &= ",HasLinkedFiles "


        ls_proj_cond(0) = " FROM TimeEntry"

        ' The IN list comes from ff_getSelectedTEID and is already quoted in the provider's GUID
        ' literal syntax.
        ls_whereclause(0) = " WHERE TEID in ( " & ff_getSelectedTEID() & " )"
        ls_orderby(0) = ""

        ls_SQLselect = ls_selectstr(0) & ls_proj_cond(0) & ls_whereclause(0) & ls_orderby(0)

        fda_CopyPaste = New OleDbDataAdapter(ls_SQLselect, CType(Session("cnGlobal"), OleDbConnection))
        cmdBuilder = New OleDbCommandBuilder(fda_CopyPaste)
        fda_CopyPaste.SelectCommand.CommandText = ls_SQLselect
        fdt_PasteTC = New DataTable
        fda_CopyPaste.Fill(fdt_PasteTC)

    End Sub
    ''' <summary>
    ''' Scans only the rows of the current grid page. The GUID text in cell 2 of each checked row is
    ''' normalized to "D" format. JET gets {guid {...}} literals and other providers get '{...}'
    ''' strings. For example, two checked rows give '{a}','{b}' once the trailing comma is stripped.
    ''' </summary>
    Protected Function ff_getSelectedTEID()
        Dim cell_value As String, ls_TEIDs As String = ""
        Dim chk As CheckBox
        For i As Integer = 0 To gridTE.Items.Count - 1
            chk = gridTE.Items(i).FindControl("chkSelected")
            If chk IsNot Nothing Then
                If chk.Checked = True Then
                    cell_value = New Guid(gridTE.Items(i).Cells(2).Text.Trim()).ToString("D")
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_TEIDs = ls_TEIDs & "{guid {" & cell_value & "}},"
                    Else
                        ls_TEIDs = ls_TEIDs & "'{" & cell_value & "}',"
                    End If
                End If
            End If
        Next i
        'Strip the last ,
        ls_TEIDs = ls_TEIDs.Substring(0, ls_TEIDs.LastIndexOf(","))
        Return ls_TEIDs
    End Function
    ''' <summary>
    ''' The first click (text "Copy") highlights the checked rows and switches the link to "Paste".
    ''' The second click pastes them and switches it back. ViewState("CopyEntriesClicked") records
    ''' which state the page is in.
    ''' </summary>
    Protected Sub LnkPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkPaste.Click
        Dim blnRowSelectionFlag As Boolean
        Dim idx As Integer
        Try
            ' Stops with only an explanatory tooltip when the grid is empty or hidden, or when
            ' Session("giTEAllowAddNew") is False.
            If gridTE.Items.Count = 0 Or gridTE.Visible = False Or Session("giTEAllowAddNew") = False Then
                LnkPaste.ToolTip = "Either you have not selected any record or your security settings restrict you from copying record(s)"
                Exit Sub
            End If
            LnkPasteSpecial.Enabled = True
            If LnkPaste.Text = "Paste" Then
                ' Appending "" turns a Nothing session value into "", so fbCopyAsIs is True
                ' whenever no paste-special details have been set.
                fbCopyAsIs = (Session("pastespecial_okdetails") & "" = "")
                fp_PasteTEntries(Nothing)
                LnkPasteSpecial.Enabled = False
                LnkPaste.Text = "Copy"
                Me.ViewState("CopyEntriesClicked") = "False"
            Else
                idx = -1
                blnRowSelectionFlag = True
                ' Checked rows get the highlight class and unchecked rows lose it. If no row is
                ' checked, row 0 is selected, checked and highlighted, so a copy always has at
                ' least one row.
                For idx = 0 To gridTE.Items.Count - 1
                    If CType(gridTE.Items(idx).FindControl("chkSelected"), CheckBox).Checked = True Then
                        gridTE.Items(idx).CssClass = "BQGridNewSelectedRow"
                        blnRowSelectionFlag = False
                    Else
                        gridTE.Items(idx).CssClass = ""
                    End If
                Next idx
                If blnRowSelectionFlag = True Then
                    gridTE.SelectedIndex = 0
                    CType(gridTE.Items(0).FindControl("chkSelected"), CheckBox).Checked = True
                    gridTE.Items(0).CssClass = "BQGridNewSelectedRow"
                End If
                LnkPaste.Text = "Paste"
                LnkPaste.ToolTip = "Paste the copied entries"
                Me.ViewState("CopyEntriesClicked") = "True"
            End If
        Catch ex As Exception
            ' Any failure resets the copy state to "False" without reporting the error, so the
            ' next click starts a fresh copy.
            Me.ViewState("CopyEntriesClicked") = "False"
        End Try



    End Sub


End Class
