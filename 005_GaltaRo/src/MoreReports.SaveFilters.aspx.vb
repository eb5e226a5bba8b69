' Saves the report page's filter panel as the current user's last-used filter row in the Query
' table. The save runs only when the panel state flag is 1 and ViewState holds a report file name.
' It looks up that report's ID. If the user already has a row for that report and filter kind, the
' work is handed to fp_UpdateMemorizedReport. Otherwise a new row is built from every filter
' control and inserted through an OleDb data adapter. The connection string, user ID and data
' provider all come from Session, and after the insert the user's oldest row of the same filter
' kind is removed once they own more than 100.
Imports System.Data.OleDb

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the filter controls directly, so it must run while they still hold the user's current
    ''' entries.
    ''' </summary>
    Public Sub fp_SaveReportFilters()

        ' An empty FiltersState leaves before any database work, and only the value 1 leads into
        ' the save below.
        If FiltersState.Value = "" Then Exit Sub

        If FiltersState.Value = 1 Then

            ' Only save filter settings for reports that opened the FS window
            If Me.ViewState("FilterSettingReportName") Is Nothing Then Exit Sub

            ' Filters Change
            Dim lsSQL As String = ""
            Dim lsReportID As String = ""
            Dim lsUpdatedFilterID As String = ""
            ' Declared Integer but given a Boolean, so it holds 0 for custom reports and -1
            ' otherwise. That number is written into every SQL string below as IsSystemFilter=0 or
            ' IsSystemFilter=-1, and it is stored in the new row as well.
            Dim lnIsSystemFilter As Integer

            ' Get ReportID
            lsSQL = "SELECT ReportID FROM ReportList WHERE ReportFileName='" & Replace(CStr(Me.ViewState("FilterSettingReportName")), "'", "''") & "';"
            ' Single quotes in the file name are doubled so the value stays inside its SQL string
            ' literal; the user ID is quoted the same way in later queries.
            lsReportID = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            ' A result of "0" or "" is treated as no matching report, and nothing is saved.
            If lsReportID = "0" Or lsReportID = "" Then Exit Sub

            ' Get IsSystemFilter flag
            If Me.ViewState("IsCustomReport") = True Then
                lnIsSystemFilter = False
            Else
                lnIsSystemFilter = True
            End If

            ' Get filter ID
            lsSQL = "SELECT COUNT(*) FROM Query WHERE IsSystemFilter=" & lnIsSystemFilter & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & " AND ReportID=" & gf_AppendSQLInsertString(lsReportID, "guid", Session("gs_DataProvider")) & ";"
            ' Any count above zero means a row for this user, report and filter kind already
            ' exists. That row is updated in place instead of a second one being inserted.
            If gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"), "") > 0 Then
                ' Grab the filters saved on the last run report (system default)
                lsSQL = "SELECT QueryID FROM Query WHERE IsSystemFilter=" & lnIsSystemFilter & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & " AND ReportID=" & gf_AppendSQLInsertString(lsReportID, "guid", Session("gs_DataProvider")) & ";"
                lsUpdatedFilterID = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                fp_UpdateMemorizedReport(lsUpdatedFilterID)
                Exit Sub
            End If

            ' Memorizing updated filter

            Dim lsQueryString As String = ""
            Dim lsCommandText As String
            Dim lotmpRecordset As New DataSet
            Dim lotmpCommandBuilder As OleDbCommandBuilder
            Dim lotmpAdapter As OleDbDataAdapter
            Dim lrRow As DataRow

            lsCommandText = ""


            ' The WHERE condition is never true, so Fill loads no rows but does bring in the Query
            ' table's columns. That gives NewRow its column set and gives the command builder a
            ' SELECT from which to derive the INSERT.
            lsCommandText = "SELECT * FROM Query WHERE 1 = 2 ;"

            lotmpAdapter = New OleDbDataAdapter(lsCommandText, CStr(Session("cnGlobal")))
            ' The builder attaches itself to the adapter, which is what lets Update further down
            ' produce an INSERT for the added row.
            lotmpCommandBuilder = New OleDbCommandBuilder(lotmpAdapter)


            lotmpAdapter.Fill(lotmpRecordset, "Qry")
            lrRow = lotmpRecordset.Tables("Qry").NewRow

            lrRow("QueryID") = System.Guid.NewGuid
            lrRow("QueryString") = Trim(txtQuery.Text) & ""
            ' CInt of a Boolean gives -1 when checked and 0 when not; every On, And and Not flag
            ' below is stored the same way.
            lrRow("QueryAppend") = CInt(chkAppend.Checked)
            lrRow("Q1On") = CInt(chk1.Checked)
            lrRow("Q1And") = CInt(opt1a.Checked)
            ' The "None" entry in a field list is stored as an empty string, not as the text
            ' "None".
            lrRow("Q1Field") = IIf(cmbField1.SelectedValue = "None", "", cmbField1.SelectedValue)
            ' A date box whose text is empty or not a valid date is stored as an empty string.
            If IsDate(txtDateFrom1.Text) Then lrRow("Q1From") = gf_ConvertDateToString(CDate(txtDateFrom1.Text).Day, CDate(txtDateFrom1.Text).Month, CDate(txtDateFrom1.Text).Year) Else lrRow("Q1From") = ""
            If IsDate(txtDateTo1.Text) Then lrRow("Q1To") = gf_ConvertDateToString(CDate(txtDateTo1.Text).Day, CDate(txtDateTo1.Text).Month, CDate(txtDateTo1.Text).Year) Else lrRow("Q1To") = ""
            lrRow("Q2On") = CInt(chk2.Checked)
            lrRow("Q2And") = CInt(opt2a.Checked)
            lrRow("Q2Field") = IIf(cmbField2.SelectedValue = "None", "", cmbField2.SelectedValue)
            If IsDate(txtDateFrom2.Text) Then lrRow("Q2From") = gf_ConvertDateToString(CDate(txtDateFrom2.Text).Day, CDate(txtDateFrom2.Text).Month, CDate(txtDateFrom2.Text).Year) Else lrRow("Q2From") = ""
            If IsDate(txtDateTo2.Text) Then lrRow("Q2To") = gf_ConvertDateToString(CDate(txtDateTo2.Text).Day, CDate(txtDateTo2.Text).Month, CDate(txtDateTo2.Text).Year) Else lrRow("Q2To") = ""
            lrRow("Q3On") = CInt(chk3.Checked)
            lrRow("Q4On") = CInt(chk4.Checked)
            lrRow("Q5On") = CInt(chk5.Checked)
            lrRow("Q6On") = CInt(chk6.Checked)
            lrRow("Q7On") = CInt(chk7.Checked)
            lrRow("Q8On") = CInt(chk8.Checked)
            lrRow("Q3And") = CInt(Opt3a.Checked)
            lrRow("Q4And") = CInt(Opt4a.Checked)
            lrRow("Q5And") = CInt(Opt5a.Checked)
            lrRow("Q6And") = CInt(Opt6a.Checked)
            lrRow("Q7And") = CInt(Opt7a.Checked)
            lrRow("Q8And") = CInt(Opt8a.Checked)
            lrRow("Q1Not") = CInt(chkNOT1.Checked)
            lrRow("Q2Not") = CInt(chkNOT2.Checked)
            lrRow("Q3Not") = CInt(chkNOT3.Checked)
            lrRow("Q4Not") = CInt(chkNOT4.Checked)
            lrRow("Q5Not") = CInt(chkNOT5.Checked)
            lrRow("Q6Not") = CInt(chkNOT6.Checked)
            lrRow("Q7Not") = CInt(chkNOT7.Checked)
            lrRow("Q8Not") = CInt(chkNOT8.Checked)
            lrRow("Q3Field") = IIf(cmbField3.SelectedValue = "None", "", cmbField3.SelectedValue)
            lrRow("Q4Field") = IIf(cmbField4.SelectedValue = "None", "", cmbField4.SelectedValue)
            lrRow("Q5Field") = IIf(cmbField5.SelectedValue = "None", "", cmbField5.SelectedValue)
            lrRow("Q6Field") = IIf(cmbField6.SelectedValue = "None", "", cmbField6.SelectedValue)
            Dim lsFieldName As String = ""
            Dim lsReportName() As String
            If cmbField7.SelectedValue <> "None" Then
                ' Values without a caret are stored as empty. For "A^B" the second segment is
                ' swapped for gf_GetReportFieldName("B"); the other segments are kept as they are.
                If cmbField7.SelectedValue.Contains("^") Then
                    lsReportName = cmbField7.SelectedValue.Split("^")
                    lsReportName(1) = gf_GetReportFieldName(lsReportName(1), "")
                    lsFieldName = String.Join("^", lsReportName)
                    lrRow("Q7Field") = lsFieldName
                Else
                    lrRow("Q7Field") = ""
                End If
            Else
                lrRow("Q7Field") = ""
            End If
            If cmbField8.SelectedValue <> "None" Then
                If cmbField8.SelectedValue.Contains("^") Then
                    lsReportName = cmbField8.SelectedValue.Split("^")
                    lsReportName(1) = gf_GetReportFieldName(lsReportName(1), "")
                    lsFieldName = String.Join("^", lsReportName)
                    lrRow("Q8Field") = lsFieldName
                Else
                    lrRow("Q8Field") = ""
                End If
            Else
                lrRow("Q8Field") = ""
            End If
            ' Slots 3 to 6 take their From value from the dropdown's displayed text, not its
            ' value, when the dropdown is visible, and from a text box otherwise. The text boxes
            ' are numbered two lower than the slots, so TxtFrom1 feeds Q3 and TxtFrom6 feeds Q8.
            If cmbFrom3.Visible Then
                lrRow("Q3From") = cmbFrom3.SelectedItem.Text
            Else
                lrRow("Q3From") = Trim(TxtFrom1.Text) & ""
            End If
            If cmbFrom4.Visible Then
                lrRow("Q4From") = cmbFrom4.SelectedItem.Text
            Else
                lrRow("Q4From") = Trim(TxtFrom2.Text) & ""
            End If
            If cmbFrom5.Visible Then
                lrRow("Q5From") = cmbFrom5.SelectedItem.Text
            Else
                lrRow("Q5From") = Trim(TxtFrom3.Text) & ""
            End If
            If cmbFrom6.Visible Then
                lrRow("Q6From") = cmbFrom6.SelectedItem.Text
            Else
                lrRow("Q6From") = Trim(TxtFrom4.Text) & ""
            End If
            ' Slots 7 and 8 have no dropdown and always take the trimmed text box contents.
            lrRow("Q7From") = Trim(TxtFrom5.Text) & ""
            lrRow("Q8From") = Trim(TxtFrom6.Text) & ""


            ' To values follow the same dropdown-or-text-box choice as the From values. Unlike
            ' From, they receive no RANGE or DISCRETE prefix later.
            If cmbTo3.Visible Then
                lrRow("Q3To") = cmbTo3.SelectedItem.Text
            Else
                lrRow("Q3To") = Trim(TxtTo1.Text) & ""
            End If
            If cmbTo4.Visible Then
                lrRow("Q4To") = cmbTo4.SelectedItem.Text
            Else
                lrRow("Q4To") = Trim(TxtTo2.Text) & ""
            End If
            If cmbTo5.Visible Then
                lrRow("Q5To") = cmbTo5.SelectedItem.Text
            Else
                lrRow("Q5To") = Trim(TxtTo3.Text) & ""
            End If
            If cmbTo6.Visible Then
                lrRow("Q6To") = cmbTo6.SelectedItem.Text
            Else
                lrRow("Q6To") = Trim(TxtTo4.Text) & ""
            End If
            lrRow("Q7To") = Trim(TxtTo5.Text) & ""
            lrRow("Q8To") = Trim(TxtTo6.Text) & ""

            ' A slot counts as filled when it has a From value or its discrete box no longer shows
            ' the placeholder, compared case-insensitively. Range mode keeps the From value behind
            ' the prefix, so "100" becomes "BRINOMEX_RANGE^100". Discrete mode replaces it with
            ' the built list. Empty slots stay empty with no prefix.
            If lrRow("Q3From") <> "" Or txtDiscrete1.Text.ToUpper <> "SELECT ITEMS" Then
                ' contains data
                If OptRange1.Checked Then
                    lrRow("Q3From") = "BRINOMEX_RANGE^" & lrRow("Q3From")
                Else
                    ' The number passed is the discrete box number, two below the slot, so Q3 uses
                    ' 1 and Q8 uses 6. In discrete mode any From text typed for the slot is
                    ' discarded.
                    lrRow("Q3From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(1)
                End If
            End If

            If lrRow("Q4From") <> "" Or txtDiscrete2.Text.ToUpper <> "SELECT ITEMS" Then
                ' contains data
                If OptRange2.Checked Then
                    lrRow("Q4From") = "BRINOMEX_RANGE^" & lrRow("Q4From")
                Else
                    lrRow("Q4From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(2)
                End If
            End If
            If lrRow("Q5From") <> "" Or txtDiscrete3.Text.ToUpper <> "SELECT ITEMS" Then
                ' contains data
                If OptRange3.Checked Then
                    lrRow("Q5From") = "BRINOMEX_RANGE^" & lrRow("Q5From")
                Else
                    lrRow("Q5From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(3)
                End If
            End If
            If lrRow("Q6From") <> "" Or txtDiscrete4.Text.ToUpper <> "SELECT ITEMS" Then
                ' contains data
                If OptRange4.Checked Then
                    lrRow("Q6From") = "BRINOMEX_RANGE^" & lrRow("Q6From")
                Else
                    lrRow("Q6From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(4)
                End If
            End If

            If lrRow("Q7From") <> "" Or txtDiscrete5.Text.ToUpper <> "SELECT ITEMS" Then
                ' contains data
                If OptRange5.Checked Then
                    lrRow("Q7From") = "BRINOMEX_RANGE^" & lrRow("Q7From")
                Else
                    lrRow("Q7From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(5)
                End If
            End If

            If lrRow("Q8From") <> "" Or txtDiscrete6.Text.ToUpper <> "SELECT ITEMS" Then
                ' contains data
                If OptRange6.Checked Then
                    lrRow("Q8From") = "BRINOMEX_RANGE^" & lrRow("Q8From")
                Else
                    lrRow("Q8From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(6)
                End If
            End If

            ' Both values come from option buttons and are stored as -1 or 0, like the other
            ' flags.
            lrRow("QSand") = CInt(OptQSa.Checked)
            lrRow("QSOn") = CInt(OptQSo.Checked)
            ' Now is read separately here and for CreatedOn, so the two UTC stamps can differ by
            ' the time between the two calls.
            lrRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            lrRow("Q1DateRange") = cmbDate1.SelectedValue
            lrRow("Q2DateRange") = cmbDate2.SelectedValue

            ' Last report filter settings and Report memory
            lrRow("IsLegacy") = 0
            lrRow("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' This is the same 0 or -1 used in the lookups above, so the next save for this report
            ' finds this row and takes the update path.
            lrRow("IsSystemFilter") = lnIsSystemFilter
            lrRow("EmployeeID") = Session("gs_UserID")
            lrRow("ReportID") = lsReportID
            ' QueryName is filled with the report ID text, not a user-chosen name, so it matches
            ' ReportID for every row written here.
            lrRow("QueryName") = lsReportID
            lrRow("QueryReport") = Me.ViewState("FilterSettingReportName")

            lotmpRecordset.Tables("Qry").Rows.Add(lrRow)


            ' This is executed only if we have to add the query info to the database
            Try
                ' The row was just added, so the Added check passes and Update sends the generated
                ' INSERT. Any exception it raises is caught and dropped, and the pruning step
                ' still runs.
                If lotmpRecordset.HasChanges(DataRowState.Added) Then lotmpAdapter.Update(lotmpRecordset.Tables("Qry"))

            Catch ex As Exception

            End Try

            Dim lsQuery As String

            ' Clear out reports filter table for standard reports, if the employee has more than 100 rows in Query table
            ' Currently, this table is mainly used to store last filter settings
            If gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Query WHERE IsSystemFilter=" & lnIsSystemFilter & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"), "") > 100 Then
                ' One pass runs per save and removes this user's oldest row of this filter kind by
                ' CreatedOn.
                lsQuery = "DELETE T FROM Query T WHERE QueryID IN ( SELECT TOP 1 QueryID FROM Query WHERE IsSystemFilter=" & lnIsSystemFilter & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' ORDER BY CreatedOn );"
                ' For example, a user with 100 rows of this kind saves a first filter for a new
                ' report. The count becomes 101, which is above 100, and the oldest row is
                ' deleted, leaving 100. The delete is not limited to the current report, so the
                ' removed row can belong to any report of the same kind.
                gf_ExecuteQuery(Session("cnGlobal"), lsQuery)
            End If

        End If

    End Sub

End Class
