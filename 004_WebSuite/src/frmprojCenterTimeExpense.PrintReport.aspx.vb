Imports System.Data.OleDb
Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage

    ''' <summary>
    ''' Reads the user's saved reviewer filters from the setting "TEREV_Setting", keyed by the
    ''' upper-cased user ID, as one comma-separated string, and copies them into session values and
    ''' filter controls. Page_Load calls it after the date boxes get today's date, so a saved date
    ''' replaces today's. Page_Load then overwrites txtFrom and txtTo with the current project ID,
    ''' so restored From/To text does not survive the first load.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''Function added for getting and if exist then fill the last user info/values   ''''''
        '''''saved on db level for the Time Expense review filters   ''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error Resume Next
        Dim lsTemp As String = ""
        Dim sUserSettings() As String
        Dim ldTemp As Date
        Dim ls_User_Sett_Name As String


        'Check if setting already saved
        ls_User_Sett_Name = UCase(Session("gs_UserID"))

        ' The default "0" covers a user with nothing saved. Split then gives one item, UBound is
        ' 0, and nothing is restored.
        lsTemp = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TEREV_Setting", "0", True, ls_User_Sett_Name)

        sUserSettings = Split(lsTemp, ",")
        ' Requires at least three fields (UBound 2 or more) before anything is applied. Shorter
        ' strings leave every control untouched.
        If UBound(sUserSettings) > 1 Then
            Session("TERevViewByPC") = sUserSettings(0)
            cmbViewBy.SelectedIndex = Session("TERevViewByPC")
            Session("TERevEmpFromPC") = sUserSettings(1)
            txtFrom.Text = Session("TERevEmpFromPC")
            Session("TERevEmpToPC") = sUserSettings(2)
            txtTo.Text = Session("TERevEmpToPC")
            Session("TERevDateFromPC") = sUserSettings(3)
            ' Passing the stored text through a Date converts it with the current culture and
            ' writes it back in that culture's form. Text that cannot convert raises an error that
            ' is skipped, so the box keeps today's date.
            ldTemp = Session("TERevDateFromPC")
            txtDateFrom.Text = ldTemp
            Session("TERevDateToPC") = sUserSettings(4)
            ldTemp = Session("TERevDateToPC")
            txtDateTo.Text = ldTemp
            ' Index 5 is never read. Slots 6 to 15 are flags turned into check states by CBool, so
            ' "True" or "1" checks the box and "False" or "0" clears it.
            chkApprovedOnly.Checked = CBool(sUserSettings(6))
            chkUnApprovedOnly.Checked = CBool(sUserSettings(7))
            chkSubmittedOnly.Checked = CBool(sUserSettings(8))
            chkUnSubmittedOnly.Checked = CBool(sUserSettings(9))
            chkBilledOnly.Checked = CBool(sUserSettings(10))
            chkUnBilledOnly.Checked = CBool(sUserSettings(11))
            Chck_ShowBillableOnly.Checked = CBool(sUserSettings(12))
            Chck_ShowNonBillableOnly.Checked = CBool(sUserSettings(13))
            Chck_ShowTEntryOnly.Checked = CBool(sUserSettings(14))
            Chck_ShowExpenseEntryOnly.Checked = CBool(sUserSettings(15))

            ' Slots 16 to 21 hold cmbFrom/cmbTo positions in pairs, one pair per view index 3, 4
            ' or 6. Only the pair matching the restored view is applied.
            If cmbViewBy.SelectedIndex = 3 Then
                cmbFrom.SelectedIndex = sUserSettings(16)
                cmbTo.SelectedIndex = sUserSettings(17)
            End If
            If cmbViewBy.SelectedIndex = 4 Then
                cmbFrom.SelectedIndex = sUserSettings(18)
                cmbTo.SelectedIndex = sUserSettings(19)
            End If
            If cmbViewBy.SelectedIndex = 6 Then
                cmbFrom.SelectedIndex = sUserSettings(20)
                cmbTo.SelectedIndex = sUserSettings(21)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds a report selection formula from the filter controls and the user's rights, then hands
    ''' it to gp_PrintReportNET together with the report file named by ls_report.
    ''' </summary>
    Public Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_ReportName As String = ""
        Dim ls_EmplFrom As String
        Dim ls_EmplTo As String
        ls_EmplFrom = ""
        ls_EmplTo = ""

        ' In views 3, 4 and 6 the range comes from the combos, whose item text puts the ID before
        ' " |. ". For example, "E100 |. Label" gives "E100".
        If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
            ls_EmplFrom = Split(cmbFrom.Text, " |. ")(0)
            ls_EmplTo = Split(cmbTo.Text, " |. ")(0)
        Else
            ls_EmplFrom = txtFrom.Text.Trim
            ls_EmplTo = txtTo.Text.Trim
        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


        Dim lds_TEAllowPrnt As DataSet

        Try

            ' Stops silently when both ends of the range are empty, or when the user has neither
            ' the time nor the expense print right. Past this point at least one end holds text.
            If (ls_EmplFrom = "" And ls_EmplTo = "") Or (Session("giTEAllowPrintPC") = False And Session("giELAllowPrintPC") = False) Then
                Exit Sub
            End If

            Dim ls_date1, ls_date2 As String
            Dim lsSelectionFormula As String = ""
            Dim lsCaption As String
            Dim gsFormula() As String = New String(0) {}
            Dim gsValue() As String = New String(0) {}
            Dim EmpViewAllowed As Boolean
            Dim ls_From, ls_TO, ls_Day_From, ls_Day_To As String
            Dim ls_DataTbl As String
            Dim li_formulas As Short
            Dim ls_temp As String

            ls_temp = ""

            ' Holds the year, month and day of the start date in ls_From, ls_Day_From and ls_TO.
            ' The end date's parts go to ls_date1, ls_date2 and ls_Day_To. They feed Date(year,
            ' month, day), so day 5 of month 3 gives Date(Y, 3, 5). CDate parses the text with the
            ' current culture.
            ls_From = CDate(txtDateFrom.Text).Year
            ls_Day_From = CDate(txtDateFrom.Text).Month
            ls_TO = CDate(txtDateFrom.Text).Day

            ls_date1 = CDate(txtDateTo.Text).Year
            ls_date2 = CDate(txtDateTo.Text).Month
            ls_Day_To = CDate(txtDateTo.Text).Day


            ''''formulas 
            lsCaption = ""
            li_formulas = 0
            ' Combined below with "1" and "}" to make "{?PARAM1}", the list the IN filters test
            ' against. The same 1 is passed to gp_MakeGroupDiscreteDataTable.
            ls_DataTbl = "{?PARAM"


            lds_TEAllowPrnt = Nothing

            If cmbViewBy.SelectedIndex <> 3 AndAlso cmbViewBy.SelectedIndex <> 4 AndAlso cmbViewBy.SelectedIndex <> 6 Then
                EmpViewAllowed = False

                ' Only one end can be empty here, because the case of both being empty already
                ' left the method. A half-filled range drops the ID condition and filters by date
                ' alone.
                If ls_EmplFrom = "" Or ls_EmplTo = "" Then 'If Empl From and Empl To nothing selected then default select all employee as per view permission as earlier
                    EmpViewAllowed = True
                End If

                ' The project-label views filter on ProjectID; every other non-group view filters
                ' on EmployeeID. Single quotes are doubled so a quote inside an ID stays inside
                ' the formula's string literal.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then  'if group selected then dont mention the emp as per view permission and use the employees of prjs in groups
                    If EmpViewAllowed = False Then
                        ls_temp = "({TimeExpense.ProjectID} >= '" & Replace(ls_EmplFrom, "'", "''") & "' AND {TimeExpense.ProjectID} <= '" & Replace(ls_EmplTo, "'", "''") & "') " '<Group>
                        ls_temp = ls_temp & "AND ({TimeExpense.TEDate} >= Date(" & ls_From & ", " & ls_Day_From & ", " & ls_TO & ") AND {TimeExpense.TEDate} <= Date(" & ls_date1 & ", " & ls_date2 & ", " & ls_Day_To & ")) "
                    Else
                        ' ls_temp is still empty here, so the formula starts with the date range.
                        ls_temp = ls_temp & " ({TimeExpense.TEDate} >= Date(" & ls_From & ", " & ls_Day_From & ", " & ls_TO & ") AND {TimeExpense.TEDate} <= Date(" & ls_date1 & ", " & ls_date2 & ", " & ls_Day_To & ")) "
                    End If
                Else
                    If EmpViewAllowed = False Then
                        ls_temp = "({TimeExpense.EmployeeID} >= '" & Replace(ls_EmplFrom, "'", "''") & "' AND {TimeExpense.EmployeeID} <= '" & Replace(ls_EmplTo, "'", "''") & "') "
                        ls_temp = ls_temp & "AND ({TimeExpense.TEDate} >= Date(" & ls_From & ", " & ls_Day_From & ", " & ls_TO & ") AND {TimeExpense.TEDate} <= Date(" & ls_date1 & ", " & ls_date2 & ", " & ls_Day_To & ")) "
                    Else
                        ls_temp = ls_temp & " ({TimeExpense.TEDate} >= Date(" & ls_From & ", " & ls_Day_From & ", " & ls_TO & ") AND {TimeExpense.TEDate} <= Date(" & ls_date1 & ", " & ls_date2 & ", " & ls_Day_To & ")) "
                    End If
                End If

            Else 'if view by is Group or employee or Group & Emp Then
                ' Views 3 and 4 match EmployeeID against the parameter list, and view 6 matches
                ' ProjectID against it. Each case still adds the same date range.
                Select Case cmbViewBy.SelectedIndex

                    Case 3, 4
                        ls_temp = "({TimeExpense.EmployeeID} IN " & ls_DataTbl & "" & 1 & "}) "
                        ls_temp = ls_temp & "AND ({TimeExpense.TEDate} >= Date(" & ls_From & ", " & ls_Day_From & ", " & ls_TO & ") AND {TimeExpense.TEDate} <= Date(" & ls_date1 & ", " & ls_date2 & ", " & ls_Day_To & ")) "

                    Case 6 'if emp as per Group View
                        'need dataset for this now
                        ls_temp = "({TimeExpense.ProjectID} IN " & ls_DataTbl & "" & 1 & "}) "
                        ls_temp = ls_temp & "AND ({TimeExpense.TEDate} >= Date(" & ls_From & ", " & ls_Day_From & ", " & ls_TO & ") AND {TimeExpense.TEDate} <= Date(" & ls_date1 & ", " & ls_date2 & ", " & ls_Day_To & ")) "


                End Select
                ' Only these group views build the dataset. That is how the print call below
                ' chooses whether to pass it.
                lds_TEAllowPrnt = New DataSet
                gp_MakeGroupDiscreteDataTable(cmbViewBy.Text, "Range", 1, lds_TEAllowPrnt, ls_EmplFrom, ls_EmplTo, "")

            End If


            ' Every path above ends with the date range, so ls_temp is never empty here. The
            ' leading AND of each added condition always has something to follow. The paired >=
            ' and <= on 'TE' match exactly 'TE'.
            If Session("giTEAllowPrintPC") = True Then
                If Chck_ShowTEntryOnly.Checked Then
                    ls_temp = ls_temp & "AND ({TimeExpense.DataTbl} >= 'TE' AND {TimeExpense.DataTbl} <= 'TE') "
                End If
            End If

            If Session("giELAllowPrintPC") = True Then
                If Chck_ShowExpenseEntryOnly.Checked Then
                    ls_temp = ls_temp & "AND ({TimeExpense.DataTbl} >= 'EL' AND {TimeExpense.DataTbl} <= 'EL') "
                End If
            End If


            ' Billed means bill status 'P'. Unbilled means null, empty or any other status. All
            ' checked filters are ANDed, so checking both billed boxes matches no row.
            If chkBilledOnly.Checked = True Then
                ls_temp = ls_temp & " AND ({TimeExpense.TEBillStatus} = 'P') "
            End If

            If chkUnBilledOnly.Checked = True Then
                ls_temp = ls_temp & " AND ((ISNULL({TimeExpense.TEBillStatus})) OR ({TimeExpense.TEBillStatus}='') OR ({TimeExpense.TEBillStatus} <> 'P' ))"
            End If


            ' Approved entries have TEPosted equal to -1, the stored true value. Unapproved ones
            ' have anything else.
            If chkApprovedOnly.Checked = True Then
                ls_temp = ls_temp & " AND ({TimeExpense.TEPosted} = -1) "
            End If

            If chkUnApprovedOnly.Checked = True Then
                ls_temp = ls_temp & " AND ({TimeExpense.TEPosted} <> -1) "
            End If

            ' ApprovalStatus 1 counts as submitted, null or 0 as unsubmitted, and 4 as rejected.
            If chkSubmittedOnly.Checked = True Then
                ls_temp = ls_temp & " AND ({TimeExpense.ApprovalStatus} = 1) "
            End If

            If chkUnSubmittedOnly.Checked = True Then
                ls_temp = ls_temp & " AND (IsNull({TimeExpense.ApprovalStatus}) OR ({TimeExpense.ApprovalStatus} = 0)) "
            End If

            If chkRejectedOnly.Checked = True Then 'if rejected
                ls_temp = ls_temp & " AND ({TimeExpense.ApprovalStatus} = 4) "
            End If


            ' TEBill of -1 is billable and 0 is non-billable. As with the other pairs, checking
            ' both selects nothing.
            If Chck_ShowBillableOnly.Checked = True Then
                ls_temp = ls_temp & " AND ({TimeExpense.TEBill} >= -1 AND {TimeExpense.TEBill} <= -1)"
            End If
            If Chck_ShowNonBillableOnly.Checked = True Then
                ls_temp = ls_temp & " AND ({TimeExpense.TEBill} >= 0 AND {TimeExpense.TEBill} <= 0)"
            End If

            ' This right limits output to projects whose Project.EmployeeID is the current user.
            If ViewState("giViewTEndExpForProjsImanage") = True Then

                ls_temp = ls_temp & " AND ({Project.EmployeeID} >= '" & Session("gs_UserID").ToString() & "' AND {Project.EmployeeID} <= '" & Session("gs_UserID").ToString() & "')"

            End If


            ' Without this right the output is limited to the user's own entries. With the manager
            ' right, the entries of employees the user manages are included as well.
            If Session("giTERUDNUrTEs") = False Then

                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then

                    Dim ls_TEID As String = ""

                    Dim dt As DataTable

                    ' Finds employees whose EmpManager is the current user. The loop joins their
                    ' IDs as a quoted list with Chr(44), a comma, for example 'E1','E2'.
                    dt = gf_GetDataTable2(Session("cnGlobal"), "SELECT EmployeeID FROM Employee WHERE EmpManager = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", True)

                    If dt IsNot Nothing Then

                        Dim itm As Integer

                        For itm = 0 To dt.Rows.Count - 1 'loop for rows

                            If ls_TEID = "" Then
                                ls_TEID = "'" & dt.Rows(itm).Item("EmployeeID") & "'"
                            Else
                                ls_TEID += Chr(44) & "'" & dt.Rows(itm).Item("EmployeeID") & "'"
                            End If

                        Next
                    End If
                    dt = Nothing

                    If ls_TEID <> "" Then
                        ' The list syntax puts the user first, for example ['ME','E1','E2']. When
                        ' the user manages nobody, the filter falls back to the user alone.
                        ls_temp += "AND ({TimeExpense.EmployeeID} IN ['" & Session("gs_UserID") & "'," & ls_TEID & "]) "
                    Else
                        ls_temp += " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                    End If

                Else
                    ls_temp += " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                End If
            Else
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                End If
            End If

            ' Keeps the last non-empty formula in session for use elsewhere on the page.
            If ls_temp <> "" Then
                Session("ls_SelFormulaPC") = ls_temp
            End If

            Try
                ' The report path is the session ReportsPath, a backslash, and ls_report.
                ls_ReportName = Session("ReportsPath") & "\" & ls_report

                ' The dataset is passed only for views 3, 4 and 6. The other views get Nothing in
                ' that argument.
                If lds_TEAllowPrnt Is Nothing Then
                    gp_PrintReportNET("PV", ls_ReportName, ls_temp, li_formulas, gsFormula, gsValue, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
                Else
                    gp_PrintReportNET("PV", ls_ReportName, ls_temp, li_formulas, gsFormula, gsValue, "", True, "", False, lds_TEAllowPrnt, "", False, False, "", Nothing, "", "")
                End If

            Catch Excep As Exception
                ' Catches failures in the print call. The outer handler catches errors while the
                ' formula is built, such as CDate failing on date text that does not parse.
                gp_ExceptionHandler(Excep, False, "")
            End Try
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    ''' <summary>
    ''' Checks only that both range boxes hold text. If either is blank, it shows an alert titled
    ''' with the project label plus " Center".
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

        If txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "" Then

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmprojCenterTimeExpense), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please fill From and To fields.'); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Saves the memo of the grid entry whose ID is in hdnTEELID. hdnType picks the table: "Time"
    ''' for TimeEntry and "Expense" for ExpenseLog. A blank memo clears the text and sets the flag
    ''' to 0; any other memo is stored through gf_CleanString with the flag -1. The grid is then
    ''' reloaded.
    ''' </summary>
    Protected Sub lnkSaveMemo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveMemo.Click
        Dim lsTemp As String = String.Empty
        Dim lsTempMemo As String
        Dim liRequired As Integer = 0
        Dim lValue As Integer
        Dim lsGrouping As String
        Dim lsEmpFrom As String
        Dim lsEmpTo As String

        lValue = 0
        lsGrouping = ""
        lsEmpFrom = ""
        lsEmpTo = ""
        lsTemp = ""
        lsTempMemo = ""
        Dim sType As String
        sType = hdnType.Value
        If sType = "Time" Then
            If txtMemo.Text.Trim = "" Then
                lsTempMemo = "UPDATE TimeEntry SET TEMemoExists = 0,TEMemo = NULL WHERE TEID ="
                lValue = 0
            Else
                lsTempMemo = "UPDATE TimeEntry  SET TEMemoExists = -1, TEMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE TEID ="
                lValue = -1
            End If
            ' 1. Check for Required
            If gf_ExecuteQueryScalar("Select TEMemoRequired from Project where ProjectId='" & Replace(HiddenFieldProjectID.Value.Trim, "'", "''") & "'", Session("cnGlobal")) Then
                ' When the project marks memos as required, a blank memo raises an alert and
                ' returns before any update runs.
                If txtMemo.Text.Trim = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
            End If
        ElseIf sType = "Expense" Then
            If txtMemo.Text.Trim = "" Then
                lsTempMemo = "UPDATE ExpenseLog  SET ELMemoFlag = 0, ELMemo = NULL WHERE ELID ="
                lValue = 0
            Else
                lsTempMemo = "UPDATE ExpenseLog  SET ELMemoFlag = -1, ELMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE ELID ="
                lValue = -1
            End If

            ' 1. Check for Required
            If gf_ExecuteQueryScalar("Select ELMemoRequired from Project where ProjectId='" & Replace(HiddenFieldProjectID.Value.Trim, "'", "''") & "'", Session("cnGlobal")) Then
                If txtMemo.Text.Trim = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
            End If
        End If

        Dim lgEntryID As Guid
        ' An empty or malformed ID returns here, so the database is never touched without a valid
        ' GUID.
        If Not Guid.TryParse(hdnTEELID.Value, lgEntryID) Then
            Exit Sub
        End If

        ' The SQL provider takes the GUID as a quoted '{...}' string. Other providers get the
        ' {guid {...}} escape form. Either way the statement ends with a semicolon.
        If CStr(Session("gs_DataProvider").ToString.ToUpper) = "SQL" Then
            lsTempMemo = lsTempMemo & "'{" & lgEntryID.ToString() & "}';"
        Else
            lsTempMemo = lsTempMemo & " {guid {" & lgEntryID.ToString() & "}};"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), lsTempMemo)

        ' Reloads the current grid page so the memo flag and text show the saved values.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)

    End Sub

    ''' <summary>
    ''' The link's own text records the panel state. Changing either label string breaks the toggle,
    ''' because the comparison would never match again.
    ''' </summary>
    Protected Sub lnkShowFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkShowFilters.Click

        If lnkShowFilters.Text = "Show More Filters" Then
            PanelMoreFilters.Visible = True
            lnkShowFilters.Text = "Hide More Filters"
        Else
            PanelMoreFilters.Visible = False
            lnkShowFilters.Text = "Show More Filters"

        End If

    End Sub

    ''' <summary>
    ''' Builds pipe-terminated lists of column headers and passes them to gp_OpenColumnChooser.
    ''' Columns 15 and 16 form the visible list, and columns 1, 3, 4, 5 and 17 always go into the
    ''' chooser list. For example, headers "A" and "B" give "A|B|".
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        Dim sChooserColumns As String
        Dim sVisibleColumns As String = ""


        sVisibleColumns = grdReviewer.Columns(15).HeaderText & "|"
        sVisibleColumns = sVisibleColumns & grdReviewer.Columns(16).HeaderText & "|"
        sChooserColumns = ""
        sChooserColumns = grdReviewer.Columns(1).HeaderText & "|"
        sChooserColumns = sChooserColumns & grdReviewer.Columns(3).HeaderText & "|"
        sChooserColumns = sChooserColumns & grdReviewer.Columns(4).HeaderText & "|"
        sChooserColumns = sChooserColumns & grdReviewer.Columns(5).HeaderText & "|"
        sChooserColumns = sChooserColumns & grdReviewer.Columns(17).HeaderText & "|"

        ' When bill and cost rates are not shown, columns 7 and 8 join the chooser list. When only
        ' cost rates are hidden, column 7 joins it. Otherwise the list keeps its base columns.
        If Session("gi_TEShowBill_CostRatesPC") = False Then
            sChooserColumns = sChooserColumns & grdReviewer.Columns(7).HeaderText & "|"
            sChooserColumns = sChooserColumns & grdReviewer.Columns(8).HeaderText & "|"
            gp_OpenColumnChooser(grdReviewer, Session, Me.Page, "Reviewer", sChooserColumns, sVisibleColumns, 300)


        ElseIf ViewState("gi_TEHideCostRates") = True Then
            sChooserColumns = sChooserColumns & grdReviewer.Columns(7).HeaderText & "|"
            gp_OpenColumnChooser(grdReviewer, Session, Me.Page, "Reviewer", sChooserColumns, sVisibleColumns, 300)


        Else
            gp_OpenColumnChooser(grdReviewer, Session, Me.Page, "Reviewer", sChooserColumns, sVisibleColumns, 300)


        End If
    End Sub
End Class
