' Support code for a weekly time-entry grid page. It relabels the seven day columns, applies
' security flags from Session to the toolbar controls, and removes blank grid rows. It also prints
' reports for the selected week or two-week period and employee, and checks typed activity and
' project IDs by prefix against lookup tables held in Session. Most methods share page state
' through Session, ViewState, the grid's backing table f_dtNew and the sort field fs_SortField,
' and many of them end by calling fp_Refresh or fp_bindGrid to redraw the grid.
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.HttpContext
Imports System.Web


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region "Page Variables"

#End Region

#Region "Proc"


    ''' <summary>
    ''' Relabels grid columns 4 through 10 as seven consecutive days, starting from the date that
    ''' GetDateFilter returns for the period date. For example, if that date is a Monday, column 4
    ''' reads "Mon&lt;BR&gt;" plus the day number, column 9 is Saturday, so
    ''' ViewState("tempSaturday") becomes 9, and column 10 is Sunday.
    ''' </summary>
    Private Sub fp_FloodDateInGrid()
        Dim li_index As Int16
        Dim ls_date As String
        Dim ls_dateFilter As String
        Dim ls_queryDate As String
        Dim ldt_DateTime As Date
        Dim ldt_Date As Date
        Dim colHeaderForeColor As Drawing.Color

        ldt_DateTime = CDate(txtPeriodDate.Text)
        ls_date = gf_ConvertDateToString(ldt_DateTime.Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year)

        ls_queryDate = ""
        ls_dateFilter = GetDateFilter("", CDate(ls_date), False, ls_queryDate)

        Try
            ' The headers are changed only when GetDateFilter has filled ls_queryDate; if it is
            ' left empty, the headers keep their previous text and colours.
            If ls_queryDate <> "" Then
                ldt_Date = CDate(ls_queryDate)

                ' The day columns begin at index 4, so every grid index here is the loop counter
                ' plus 4.
                For li_index = 0 To 6
                    Dim ldt As Date = DateAdd(DateInterval.Day, li_index, ldt_Date)
                    gridTESimple.Columns(li_index + 4).HeaderText = Format(ldt, "ddd") + "<BR>" + DateAdd(DateInterval.Day, li_index, ldt_Date).Day.ToString
                    If ldt.DayOfWeek = DayOfWeek.Saturday Or ldt.DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(li_index + 4).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                        If ldt.DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = li_index + 4
                        Else
                            ViewState("tempSunday") = li_index + 4
                        End If
                    Else
                        ' colHeaderForeColor is never assigned, so weekday headers get the default
                        ' Color value rather than the weekend red.
                        gridTESimple.Columns(li_index + 4).HeaderStyle.ForeColor = colHeaderForeColor
                    End If
                Next
            End If
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The Session data used by the AJAX lookups is rebuilt before the refresh, so the refreshed
    ''' grid reflects the new filter state.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged

        fp_FillSessionsForAjax()
        fp_Refresh(False)
    End Sub
    ''' <summary>
    ''' Records which grid row should take focus after the postback. For a client ID such as
    ''' "gridTESimple_ctl05_txtActivityID", the first 19 characters are "gridTESimple_ctl05_", and
    ''' appending "H0" gives "gridTESimple_ctl05_H0". A control outside the grid stores an empty
    ''' string.
    ''' </summary>
    Protected Sub txtActivityID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim ls_focusID As String

        Dim oText As TextBox
        Dim ls_SID As String

        oText = sender
        ls_SID = oText.ClientID
        ls_focusID = ""

        If ls_SID.StartsWith("gridTESimple_ctl") = True Then
            ls_focusID = ls_SID.Substring(0, 19)
            ls_focusID = ls_focusID.Insert(19, "H0")
        End If
        Session("gs_STFocusID") = ls_focusID.ToString

    End Sub

    ''' <summary>
    ''' When security is on, the billable and overtime checkboxes follow the Session flags. The
    ''' position of the extra-hours checkbox and the hours label and textbox then depends on a
    ''' global setting.
    ''' </summary>
    Private Sub fp_SetTimeCardUserSecurity()
        If Session("gb_SecurityOn") = True Then
            'Managerial security
            'Billable Security
            If Session("giAllowBN_NB") = True Then
                chkBillable.Enabled = True
            Else
                chkBillable.Enabled = False
            End If

            If Session("gi_TEAllow_OT") = True Then
                chkOT.Enabled = True
            Else
                chkOT.Enabled = False
            End If

            ' The four permission flags are joined with "|" in a fixed order (memo, billable,
            ' overtime, billed edit), so any reader of this hidden field must split it in that
            ' same order.
            hdnSTCOPtionalPanelSecurity.Value = Session("giTEAllowMemo") & "|" & Session("giAllowBN_NB") & "|" & Session("gi_TEAllow_OT") & "|" & Session("gi_TEAllowBilledEdit")
        End If

        Dim lcn_Global As OleDbConnection = Session("cnGlobal")

        ' When the extra checkbox is shown, the hours label and textbox move right from
        ' 135px/180px to 175px/215px to leave room for it.
        If gf_GetSettings(lcn_Global, "FRMTIMECARD_SHOW_XTRA", "0", False, "") Then
            chkXtra.Style.Add("display", "block")
            lblBHrs.Style.Add("left", "175px")
            txtBHrs.Style.Add("left", "215px")
        Else
            chkXtra.Style.Add("display", "none")
            lblBHrs.Style.Add("left", "135px")
            txtBHrs.Style.Add("left", "180px")
        End If
    End Sub

    Protected Sub lnkClearBlankRows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClearBlankRows.Click
        fp_ClearBlankRows()
    End Sub

    '****************************************************
    'Purpose: Remove rows with no entries                               
    'Inputs:  none                                            
    '****************************************************
    Private Sub fp_ClearBlankRows()
        Dim ldr As DataRow = Nothing
        Dim li_loopctr As Integer
        ' The zero literal is built with the configured decimal separator so that it matches how
        ' RowTotal values compare in the filter expression.
        Dim strZero As String = "'0" + gs_DecimalSeperator + "00'" '"'0.00'"

        'Delete blank rows from datatable
        Dim ldr_Blank As DataRow() = f_dtNew.Select("NOT (ISNULL(RowTotal, " & strZero & ") > " & strZero & ")")

        For li_loopctr = 0 To ldr_Blank.Length - 1
            ' Each pass removes one row whose total is not above zero, wherever it sits, and adds
            ' a new empty row at the end, so the row count stays the same. With 10 rows and 3
            ' non-blank, the 7 blank rows are removed, leaving the 3 kept rows plus 7 new ones.
            f_dtNew.Rows.Remove(ldr_Blank(li_loopctr))
            ldr = f_dtNew.NewRow
            f_dtNew.Rows.Add(ldr)
        Next

        ' Rebinding shows the kept rows first, followed by the fresh empty rows.
        fp_bindGrid(f_dtNew)

    End Sub

    ''' <summary>
    ''' Each print link passes a report path relative to Session("ReportsPath"), and fp_PrintReport
    ''' supplies the date range and the employee.
    ''' </summary>
    Protected Sub lnkPrintSV1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV1.Click
        fp_PrintReport("TimeExpense\Weekview Timecard.rpt")
    End Sub
    Protected Sub lnkPrintSV3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV3.Click
        fp_PrintReport("Employee\Employee Time Card(bi-weekly).rpt")
    End Sub
    Protected Sub lnkPrintSV4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV4.Click
        fp_PrintReport("Employee\Employee Time Card(daily).rpt")
    End Sub
    Protected Sub lnkPrintSV5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV5.Click
        fp_PrintReport("Employee\Employee Time Records with Start and Stop Time.rpt")
    End Sub
    Protected Sub lnkPrintSV6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV6.Click
        fp_PrintReport("TimeExpense\Time Verification.rpt")
    End Sub
    Protected Sub lnkPrintSV7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV7.Click
        fp_PrintReport("TimeExpense\Time Verification(with memo).rpt")
    End Sub
    Protected Sub lnkPrintSV8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV8.Click
        ' Users without permission to show rates, or with cost rates hidden, are refused, unless
        ' their user ID equals "SUPERVISOR" (case-insensitive), in which case the report always
        ' prints.
        If (Session("gi_TEShowBill_CostRates") = False Or Session("gi_TEHideCostRate") <> False) And CStr(Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            Alert.Show("Your security settings does not allow you to view this report.", "", False, "", Me.Page.Title)
        Else
            fp_PrintReport("Project\project time records.rpt")
        End If
    End Sub
    Protected Sub lnkPrintSV9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV9.Click
        If (Session("gi_TEShowBill_CostRates") = False Or Session("gi_TEHideCostRate") <> False) And CStr(Session("gs_UserID") & "").ToUpper <> "SUPERVISOR" Then
            Alert.Show("Your security settings does not allow you to view this report.", "", False, "", Me.Page.Title)
        Else
            fp_PrintReport("Project\Project Time Records(by emp-activity).rpt")
        End If
    End Sub
    Protected Sub lnkPrintSV10_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV10.Click
        fp_PrintReport("Project\Project Control Hours Comparison.rpt")
    End Sub

    ''' <summary>
    ''' Does nothing when ls_report is empty. Otherwise it works out the period range, builds the
    ''' selection formula, stores it in Session and prints the report.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_startdate1 As String
        Dim ls_startdate As String
        Dim ls_enddate As String
        Dim li_crtotalcount As Int16
        Dim ls_SelFormula As String
        Dim lsa_FormulaFields() As String
        Dim lsa_FormulaValue() As String
        Dim ls_ReportName As String

        ls_SelFormula = ""

        ls_startdate1 = gf_ConvertDateToString(CDate(txtPeriodDate.Text).Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year)
        ls_startdate = ""
        ls_enddate = ""

        li_crtotalcount = 0
        lsa_FormulaFields = Nothing
        lsa_FormulaValue = Nothing
        ls_ReportName = ""
        Dim ls_Title As String = "{?PARAM"

        Dim ls_Value As String = ""
        Dim myException As Exception

        If ls_report <> "" Then
            ' Only the bi-weekly time card report asks GetDateFilter for a bi-weekly range; every
            ' other report uses the week that contains the period date.
            If (Path.GetFileName(Session("ReportsPath") & "\" & ls_report)).ToUpper = "EMPLOYEE TIME CARD(BI-WEEKLY).RPT" Then
                GetDateFilter("BI-WEEKLY", CDate(ls_startdate1), True, ls_startdate, ls_enddate)

            Else
                GetDateFilter("WEEK", CDate(ls_startdate1), True, ls_startdate, ls_enddate)
            End If

            ' The formula keeps entries dated within the inclusive range and whose EmployeeID
            ' equals the trimmed employee text, used as both the lower and upper bound. Single
            ' quotes are doubled so that the value stays inside its quoted literal.
            ls_SelFormula = "(({TimeEntry.TEDate} >= Date(" & CDate(ls_startdate).Year & ", " & CDate(ls_startdate).Month & ", " & CDate(ls_startdate).Day & ")"
            ls_SelFormula = ls_SelFormula & " AND {TimeEntry.TEDate} <= Date(" & CDate(ls_enddate).Year & ", " & CDate(ls_enddate).Month & ", " & CDate(ls_enddate).Day & "))"
            ls_SelFormula = ls_SelFormula & " AND ({TimeEntry.EmployeeID} >= '" & Me.txtEmpProj.Text.Trim.Replace("'", "''") & "' AND {TimeEntry.EmployeeID} <= '" & Me.txtEmpProj.Text.Trim.Replace("'", "''") & "'))"

            If ls_SelFormula <> "" Then
                Session("ls_SelFormula") = ls_SelFormula
            End If

            Try

                ls_ReportName = Session("ReportsPath") & "\" & ls_report

                gp_PrintReportNET("PV", ls_ReportName, ls_SelFormula, li_crtotalcount, lsa_FormulaFields, lsa_FormulaValue, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")


            Catch myException

                ' Print failures are passed to the shared exception handler instead of surfacing
                ' to the page.
                gp_ExceptionHandler(myException, False, "")

            Finally

            End Try
            ' Focus is set to "DoNotFocus" after a print request so that the page does not move
            ' focus into the grid.
            Session("gs_STFocusID") = "DoNotFocus"
        End If
    End Sub
    ''' <summary>
    ''' Returns True when any activity ID starts with pActID, so "AB" matches "ABC1", and an empty
    ''' input matches any non-empty table. Any exception, such as a missing Session table, also
    ''' returns True, so the input is accepted rather than rejected.
    ''' </summary>
    Protected Function IsActivityIDValid(ByVal pActID As String) As Boolean
        Dim lr_SearchResult As DataRow()
        Try

            lr_SearchResult = CType(Session("TcSTActivityTableAJAX"), DataTable).Select("ID LIKE '" & fp_EscapeLikeValue(pActID) & "%'")

            If Not lr_SearchResult Is Nothing AndAlso lr_SearchResult.Length > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return True

        Finally
            lr_SearchResult = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Works the same way as IsActivityIDValid, but against the project table: a prefix match or
    ''' any exception returns True.
    ''' </summary>
    Protected Function IsProjectIDValid(ByVal pProjID As String) As Boolean
        Dim lr_SearchResult As DataRow()
        Try

            lr_SearchResult = CType(Session("TcSTProjectTableAJAX"), DataTable).Select("ID LIKE '" & fp_EscapeLikeValue(pProjID) & "%'")

            If Not lr_SearchResult Is Nothing AndAlso lr_SearchResult.Length > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return True

        Finally
            lr_SearchResult = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Makes a value safe to use inside a quoted DataTable LIKE pattern. Brackets, "*" and "%" are
    ''' wrapped in brackets so that they match literally, and single quotes are doubled. For
    ''' example, "50%" becomes "50[%]" and "O'Neil" becomes "O''Neil". A Nothing input yields an
    ''' empty string.
    ''' </summary>
    Private Function fp_EscapeLikeValue(ByVal ps_Value As String) As String
        Dim lsb_Value As New System.Text.StringBuilder
        For Each lc_Char As Char In ps_Value & ""
            Select Case lc_Char
                Case "["c, "]"c, "*"c, "%"c
                    lsb_Value.Append("[").Append(lc_Char).Append("]")
                Case "'"c
                    lsb_Value.Append("''")
                Case Else
                    lsb_Value.Append(lc_Char)
            End Select
        Next
        Return lsb_Value.ToString
    End Function

    ''' <summary>
    ''' Saves the weekend choice as a per-user setting under the upper-cased user ID, mirrors it in
    ''' Session("ShowWeekends"), and then redraws the grid.
    ''' </summary>
    Private Sub chkShowWeekends_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowWeekends.CheckedChanged
        Dim lcn_Global As OleDbConnection

        If chkShowWeekends.Checked Then
            lcn_Global = Session("cnGlobal")
            gf_WriteSettings(lcn_Global, "SHOW_WEEKENDS", "1", True, UCase(Session("gs_UserID")))
            Session("ShowWeekends") = True
        Else
            lcn_Global = Session("cnGlobal")
            gf_WriteSettings(lcn_Global, "SHOW_WEEKENDS", "0", True, UCase(Session("gs_UserID")))
            Session("ShowWeekends") = False
        End If

        fp_Refresh(False)
    End Sub

    ''' <summary>
    ''' Pastes copied time only when the copy permission in ViewState allows it. If DCAA compliance
    ''' or self-editing-only is in force, pasting onto another employee's card stops: with DCAA a
    ''' message is shown, otherwise it stops silently. An empty employee field does not count as
    ''' another employee.
    ''' </summary>
    Private Sub lnkPasteWeekTimeEntries_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPasteWeekTimeEntries.Click

        'check giTE_AllowCopyPaste

        If ViewState("giTE_AllowCopyPaste") = False Then
            Alert.Show("You do not have permission to copy time.", "", False, "", Me.Page.Title)
            fp_Refresh(False)
            Exit Sub
        End If


        If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then

            If Session("gs_UserID").ToString.ToUpper <> txtEmpProj.Text.Trim.ToUpper And txtEmpProj.Text.Trim.ToUpper <> "" Then

                If ViewState("DCAA_Compliant") = True Then
                    Alert.Show("You cannot copy other's time due to DCAA settings.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
                Exit Sub
            End If
        End If

        fp_Refresh(True)
        ' txtBufferState is set to "-1" only after a successful paste refresh.
        txtBufferState.Value = "-1"
    End Sub
    ''' <summary>
    ''' The sort expression is stored before rebinding so that fp_bindGrid can order f_dtNew by it.
    ''' </summary>
    Private Sub gridTESimple_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles gridTESimple.Sorting
        fs_SortField = e.SortExpression
        fp_bindGrid(f_dtNew)
    End Sub
#End Region

End Class
