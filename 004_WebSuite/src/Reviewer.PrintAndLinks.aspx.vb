' Builds and launches time and expense reports from the reviewer page's filter controls, and
' handles the page's smaller link actions: saving an entry memo, toggling and clearing filters,
' opening filter windows, marking entries billed or unbilled, and picking a date period.
' fp_PrintReport is the core: it turns the chosen view, the From/To range, the date range, the
' checkboxes and the session permission flags into one report selection formula. It stores that
' formula in Session("ls_SelFormula") and passes it to mdlReports.gp_PrintReportNET with a report
' path built from Session("ReportsPath"). The two print links differ only in the report file they
' hand it.
Imports System.Web
Partial Public Class Reviewer
    Inherits BasePage
#Region "Filter: LinkChecked"
    ''' <summary>
    ''' For view indexes 3, 4 and 6 the range comes from the From/To combo boxes, keeping only the
    ''' text before the first " |. " separator (so "E001 |. Smith" gives "E001"); every other view
    ''' reads the free-text boxes.
    ''' </summary>
    Public Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_cnString As String = ""
        Dim ls_From, ls_To As String
        ls_From = "" : ls_To = ""
        If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
            ls_From = Split(cmbFrom.Text, " |. ")(0)
            ls_To = Split(cmbTo.Text, " |. ")(0)
        Else
            ls_From = txtFrom.Text.Trim
            ls_To = txtTo.Text.Trim
        End If
        Try
            ' The report is refused when both ends are blank, or when the session denies both time
            ' and expense printing; one blank end is allowed and falls back to a date-only formula
            ' below.
            If (ls_From = "" And ls_To = "") Or (Session("giTEAllowPrint") = False And Session("giELAllowPrint") = False) Then
                Alert.Show("Either the values in the From and To fields are blank or\nyou don't have a proper permission to view this Report", "NoReportPreview", False, "", Me.Page.Title)
                Exit Sub
            End If

            Dim larrShowFields(0) As String
            Dim larrSortFields(0) As String
            Dim lsSelFormula As String = ""

            ' Date parts are split out so they can be written into the formula's Date(y, m, d)
            ' calls; text that CDate cannot parse throws, the outer handler catches it, and
            ' nothing prints.
            Dim lsYear, lsMonth, lsDay, lsToYear, lsToMonth, lsToDay As String
            lsYear = CDate(txtDateFrom.Text).Year
            lsMonth = CDate(txtDateFrom.Text).Month
            lsDay = CDate(txtDateFrom.Text).Day

            lsToYear = CDate(txtDateTo.Text).Year
            lsToMonth = CDate(txtDateTo.Text).Month
            lsToDay = CDate(txtDateTo.Text).Day

            Dim li_num_sort As Int16 = 0
            Dim ls_PARAM As String = "{?PARAM"
            Dim ldsDataTable As DataSet = Nothing
            Dim lbln_Empty As Boolean

            ' For range views the view's text picks the field: if it equals the session's custom
            ' project label plus "s" or " Groups", ProjectID is ranged, otherwise EmployeeID;
            ' single quotes are doubled so the values fit inside the formula's quoted literals.
            If cmbViewBy.SelectedIndex <> 3 AndAlso cmbViewBy.SelectedIndex <> 4 AndAlso cmbViewBy.SelectedIndex <> 6 Then
                lbln_Empty = False
                If ls_From = "" Or ls_To = "" Then
                    lbln_Empty = True
                End If
                If cmbViewBy.Text = (Session("gs_Project_CusLabels_0") & "s") Or _
                    cmbViewBy.Text = (Session("gs_Project_CusLabels_0") & " Groups") Then
                    If lbln_Empty = False Then
                        lsSelFormula = "({TimeExpense.ProjectID} >= '" & ls_From.Replace("'", "''") & "' AND {TimeExpense.ProjectID} <= '" & ls_To.Replace("'", "''") & "') "
                        lsSelFormula = lsSelFormula & "AND ({TimeExpense.TEDate} >= Date(" & lsYear & ", " & lsMonth & ", " & lsDay & ") AND {TimeExpense.TEDate} <= Date(" & lsToYear & ", " & lsToMonth & ", " & lsToDay & ")) "
                    Else
                        ' With either end blank the formula holds only the date range, so the
                        ' "AND" clauses appended later still have a left side.
                        lsSelFormula = lsSelFormula & " ({TimeExpense.TEDate} >= Date(" & lsYear & ", " & lsMonth & ", " & lsDay & ") AND {TimeExpense.TEDate} <= Date(" & lsToYear & ", " & lsToMonth & ", " & lsToDay & ")) "
                    End If

                Else
                    If lbln_Empty = False Then
                        lsSelFormula = "({TimeExpense.EmployeeID} >= '" & ls_From.Replace("'", "''") & "' AND {TimeExpense.EmployeeID} <= '" & ls_To.Replace("'", "''") & "') "
                        lsSelFormula = lsSelFormula & "AND ({TimeExpense.TEDate} >= Date(" & lsYear & ", " & lsMonth & ", " & lsDay & ") AND {TimeExpense.TEDate} <= Date(" & lsToYear & ", " & lsToMonth & ", " & lsToDay & ")) "
                    Else
                        lsSelFormula = lsSelFormula & " ({TimeExpense.TEDate} >= Date(" & lsYear & ", " & lsMonth & ", " & lsDay & ") AND {TimeExpense.TEDate} <= Date(" & lsToYear & ", " & lsToMonth & ", " & lsToDay & ")) "
                    End If
                End If

            Else
                ' Discrete views test membership in the report parameter {?PARAM1}: indexes 3 and
                ' 4 filter employees and 6 filters projects. gp_MakeGroupDiscreteDataTable fills
                ' ldsDataTable from the view and the From/To values, and that DataSet is later
                ' given to the report in place of Nothing.
                Select Case cmbViewBy.SelectedIndex
                    Case 3, 4
                        lsSelFormula = "({TimeExpense.EmployeeID} IN " & ls_PARAM & "1}) "
                        lsSelFormula = lsSelFormula & "AND ({TimeExpense.TEDate} >= Date(" & lsYear & ", " & lsMonth & ", " & lsDay & ") AND {TimeExpense.TEDate} <= Date(" & lsToYear & ", " & lsToMonth & ", " & lsToDay & ")) "
                    Case 6
                        lsSelFormula = "({TimeExpense.ProjectID} IN " & ls_PARAM & "1}) "
                        lsSelFormula = lsSelFormula & "AND ({TimeExpense.TEDate} >= Date(" & lsYear & ", " & lsMonth & ", " & lsDay & ") AND {TimeExpense.TEDate} <= Date(" & lsToYear & ", " & lsToMonth & ", " & lsToDay & ")) "
                End Select
                ldsDataTable = New DataSet
                mdlGProc.gp_MakeGroupDiscreteDataTable(cmbViewBy.Text, "Range", 1, ldsDataTable, ls_From, ls_To, "")
            End If

            ' The entry-type checkboxes count only when the matching print permission is on; equal
            ' bounds such as >= 'TE' AND <= 'TE' keep just rows whose DataTbl is 'TE', so ticking
            ' both type boxes leaves no rows.
            If Session("giTEAllowPrint") = True Then
                If Chck_ShowTEntryOnly.Checked = True Then
                    lsSelFormula = lsSelFormula & "AND ({TimeExpense.DataTbl} >= 'TE' AND {TimeExpense.DataTbl} <= 'TE') "
                End If
            End If

            If Session("giELAllowPrint") = True Then
                If Chck_ShowExpenseEntryOnly.Checked = True Then
                    lsSelFormula = lsSelFormula & "AND ({TimeExpense.DataTbl} >= 'EL' AND {TimeExpense.DataTbl} <= 'EL') "
                End If
            End If

            ' Billed keeps TEBillStatus 'P'; unbilled keeps null, empty or any status other than
            ' 'P'.
            If chkBilledOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.TEBillStatus} = 'P') "
            End If

            If chkUnBilledOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ((ISNULL({TimeExpense.TEBillStatus})) OR ({TimeExpense.TEBillStatus}='') OR ({TimeExpense.TEBillStatus} <> 'P' ))"
            End If

            ' Approved keeps TEPosted equal to -1, and unapproved keeps every other value,
            ' including 0.
            If chkApprovedOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.TEPosted} = -1) "
            End If

            If chkUnApprovedOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.TEPosted} <> -1) "
            End If


            ' Submitted keeps ApprovalStatus 1, unsubmitted keeps null or 0, and rejected keeps 4;
            ' each ticked box adds its own AND clause, so conflicting boxes give no rows.
            If chkSubmittedOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.ApprovalStatus} = 1) "
            End If

            If chkUnSubmittedOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND (IsNull({TimeExpense.ApprovalStatus}) OR ({TimeExpense.ApprovalStatus} = 0)) "
            End If

            If chkRejectedOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.ApprovalStatus} = 4) "
            End If

            ' Billable keeps TEBill -1 and non-billable keeps TEBill 0, again written as equal
            ' lower and upper bounds.
            If Chck_ShowBillableOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.TEBill} >= -1 AND {TimeExpense.TEBill} <= -1)"
            End If

            If Chck_ShowNonBillableOnly.Checked = True Then
                lsSelFormula = lsSelFormula & " AND ({TimeExpense.TEBill} >= 0 AND {TimeExpense.TEBill} <= 0)"
            End If

            ' When this view-state flag is set, only entries on projects whose Project.EmployeeID
            ' is the current user are kept.
            If Me.ViewState("giViewTEndExpForProjsImanage") = True Then
                lsSelFormula = lsSelFormula & " AND ({Project.EmployeeID} >= '" & Session("gs_UserID").ToString & "' AND {Project.EmployeeID} <= '" & Session("gs_UserID").ToString & "')"
            End If

            ' With giTERUDNUrTEs False, rows are narrowed to the current user's own entries. If
            ' the manager flag is also set, employees whose EmpManager is the user are added,
            ' giving a list like ['U1','E2','E3'] for the IN test; with no such employees it falls
            ' back to plain equality.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Dim ls_Rud_emp As String = ""
                    Dim ldt_details As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT EmployeeID FROM Employee WHERE EmpManager = '" & Session("gs_UserID") & "';", True)
                    If ldt_details IsNot Nothing Then
                        For intCnt As Integer = 0 To ldt_details.Rows.Count - 1
                            If ls_Rud_emp = "" Then
                                ls_Rud_emp = "'" & ldt_details.Rows(intCnt).Item("EmployeeID") & "'"
                            Else
                                ls_Rud_emp = ls_Rud_emp + ",'" & ldt_details.Rows(intCnt).Item("EmployeeID") & "'"
                            End If
                        Next
                    End If
                    ldt_details = Nothing
                    If ls_Rud_emp <> "" Then
                        lsSelFormula = lsSelFormula + "AND ({TimeExpense.EmployeeID} IN ['" & Session("gs_UserID") & "'," & ls_Rud_emp & "]) "
                    Else
                        lsSelFormula = lsSelFormula + " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                    End If
                Else
                    lsSelFormula = lsSelFormula + " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                End If
            End If

            ' Every branch above writes at least the date range, so the formula stored in the
            ' session here carries the full selection.
            If lsSelFormula <> "" Then
                Session("ls_SelFormula") = lsSelFormula
            End If
            Try

                ' The report path is ReportsPath, a backslash, then the relative name, for example
                ' ReportsPath\TimeExpense\Approved TimeExpense.rpt; the two calls differ only in
                ' passing the discrete DataSet.
                ls_cnString = Session("ReportsPath") & "\" & ls_report
                If ldsDataTable Is Nothing Then
                    mdlReports.gp_PrintReportNET("PV", ls_cnString, lsSelFormula, li_num_sort, larrShowFields, larrSortFields, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
                Else
                    mdlReports.gp_PrintReportNET("PV", ls_cnString, lsSelFormula, li_num_sort, larrShowFields, larrSortFields, "", True, "", False, ldsDataTable, "", False, False, "", Nothing, "", "")
                End If
            Catch ex As Exception
                ' Report failures are handled here without rethrowing, while input and date errors
                ' reach the outer handler, so the click never raises an error to the page.
                gp_ExceptionHandler(ex, False, "")
            End Try
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Registers a browser alert when either the From or the To box is blank after trimming.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

        If txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "" Then

        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If

    End Sub

    ''' <summary>
    ''' hdnType picks the table: "Time" updates TimeEntry and "Expense" updates ExpenseLog. A blank
    ''' memo clears the text and sets the flag to 0, and any other memo stores the cleaned text with
    ''' the flag set to -1; the WHERE id is appended after the checks.
    ''' </summary>
    Protected Sub lnkSaveMemo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveMemo.Click

        Dim ls_type As String = ""
        Dim lintMemoExists As Integer
        Dim ls_Sql As String = ""
        Dim lgTEELID As Guid
        ls_type = hdnType.Value

        If ls_type = "Time" Then
            If txtMemo.Text.Trim = "" Then
                ls_Sql = "UPDATE TimeEntry SET TEMemoExists = 0,TEMemo = NULL WHERE TEID ="
                lintMemoExists = 0
            Else
                ls_Sql = "UPDATE TimeEntry  SET TEMemoExists = -1, TEMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE TEID ="
                lintMemoExists = -1
            End If
            ' If the entry's project requires a memo, a blank memo is rejected before any update
            ' runs; the project id comes from a hidden field with its quotes doubled.
            If CBool(gf_ExecuteQueryScalar("Select TEMemoRequired from Project where ProjectId='" & HiddenFieldProjectID.Value.Trim.Replace("'", "''") & "'", Session("cnGlobal"))) Then
                If txtMemo.Text.Trim = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
            End If
        ElseIf ls_type = "Expense" Then
            If txtMemo.Text.Trim = "" Then
                ls_Sql = "UPDATE ExpenseLog  SET ELMemoFlag = 0, ELMemo = NULL WHERE ELID ="
                lintMemoExists = 0

            Else

                ls_Sql = "UPDATE ExpenseLog  SET ELMemoFlag = -1, ELMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE ELID ="
                lintMemoExists = -1

            End If
            If CBool(gf_ExecuteQueryScalar("Select ELMemoRequired from Project where ProjectId='" & HiddenFieldProjectID.Value.Trim.Replace("'", "''") & "'", Session("cnGlobal"))) Then
                If txtMemo.Text.Trim = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
            End If
        End If

        ' The entry id must parse as a GUID; otherwise the save stops silently.
        If Not Guid.TryParse(hdnTEELID.Value, lgTEELID) Then Exit Sub

        ' The GUID literal form depends on the provider: "SQL" gets a quoted '{...}' string, and
        ' any other provider gets the {guid {...}} form.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ls_Sql = ls_Sql & "'{" & lgTEELID.ToString & "}';"
        Else
            ls_Sql = ls_Sql & " {guid {" & lgTEELID.ToString & "}};"
        End If

        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)
        ' The grid is reloaded on its current page so the saved memo flag shows.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub

    Protected Sub lnkShowFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkShowFilters.Click
        ' The toggle is keyed on the link's own text, so the caption and the panel's visibility
        ' switch together.
        If lnkShowFilters.Text = "Show More Filters" Then
            PanelMoreFilters.Visible = True
            lnkShowFilters.Text = "Hide More Filters"
        Else
            PanelMoreFilters.Visible = False
            lnkShowFilters.Text = "Show More Filters"
        End If
    End Sub

    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' The switch state is saved for the user under FILTER_SWITCH_REVIEWER before the combos
        ' and list attributes are rebuilt.
        gf_WriteSettings(Session("cnGlobal"), "FILTER_SWITCH_REVIEWER", chkFilters.Checked.ToString, True, Session("gs_UserID").ToString)
        fp_FillFromToCombos()
        fp_setListAttributes()
    End Sub

    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkFilterEmpVen.Click
        ' ReturnURL is cleared before the filter window opens, and the window is pointed at
        ' txtFrom; the project filter below follows the same steps.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtFrom")
    End Sub

    Protected Sub lnkFilterProj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterProj.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Page, "txtFrom")
    End Sub


    Private Sub lnkPrintRV1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintRV1.Click
        fp_PrintReport("TimeExpense\Time & Expense details.rpt")
    End Sub

    Private Sub lnkPrintRV2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintRV2.Click
        fp_PrintReport("TimeExpense\Approved TimeExpense.rpt")
    End Sub


    Private Sub LnkBtnMarkBilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnMarkBilled.Click
        ' Both mark links share one routine and differ only in the ApprovalTypes value they pass.
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.Billed)
    End Sub

    Private Sub LnkBtnMarkUnBilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnMarkUnBilled.Click
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.UnBilled)
    End Sub

    Private Sub lnkClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        ' Clearing turns the filter switch off and saves it first, then unchecks every filter box
        ' and rebuilds the combos and list attributes as a filter change does.
        chkFilters.Checked = False
        gf_WriteSettings(Session("cnGlobal"), "FILTER_SWITCH_REVIEWER", chkFilters.Checked.ToString, True, Session("gs_UserID").ToString)
        chkApprovedOnly.Checked = False
        chkUnApprovedOnly.Checked = False
        chkBilledOnly.Checked = False
        chkUnBilledOnly.Checked = False
        chkSubmittedOnly.Checked = False
        chkUnSubmittedOnly.Checked = False
        chkRejectedOnly.Checked = False
        Chck_ShowVendorBills.Checked = False
        Chck_ShowBillableOnly.Checked = False
        Chck_ShowNonBillableOnly.Checked = False
        Chck_ShowTEntryOnly.Checked = False
        Chck_ShowExpenseEntryOnly.Checked = False
        fp_FillFromToCombos()
        fp_setListAttributes()
    End Sub


    Private Sub cmbPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriod.SelectedIndexChanged
        ' The selected period's text and both date boxes are handed to gp_selStaticDate, which
        ' works out the date range for that period.
        gp_selStaticDate(cmbPeriod.SelectedItem.Text, txtDateFrom.Text, txtDateTo.Text)
    End Sub
#End Region
End Class
