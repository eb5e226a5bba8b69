' Supplies part of the allocation page's behaviour: quoting helpers for row keys and report
' formulas, resetting the entry form, choosing and printing a report, and saving a new allocation.
' fp_PrintReport picks a report file from the page's view controls, builds an optional
' record-selection formula with fp_FormulaString, passes both to mdlReports.gp_PrintReportNET and
' then refreshes the calendar view. fp_SaveAllocation checks the dates, copies the form fields
' onto the shared Obj_ProjCtrl2 object and inserts it. On success it checks for conflicts, sends
' notifications and calls fp_New so the form is ready for another entry. The session values for
' data provider, custom labels, reports path and user ID must already be set.
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports BQA = MeldaZa
Imports System.Web.DataVisualization.Charting

Namespace AllocateHrsUnits

    Partial Class Project_AllocateHrsUnits
        Inherits System.Web.UI.Page

        ''' <summary>
        ''' Gets the Data Column name for Datagrid cells.
        ''' </summary>
        Public Function GetDataColumn(ByVal dr As DataRow) As String

            ' The provider name is upper-cased before comparing, so "sql" and "Sql" also take the
            ' SQL branch.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ' For SQL the LineID is wrapped in single quotes as a plain string literal.
                Return "'" + dr("LineID").ToString + "'"
            Else
                ' Any other provider gets the LineID in a {guid {...}} literal instead, e.g. an ID
                ' X becomes {guid {X}}.
                Return "{guid {" + dr("LineID").ToString + "}}"
            End If

        End Function

        ''' <summary>
        ''' Returns a Crystal formula string literal for the given text.
        ''' </summary>
        Private Shared Function fp_FormulaString(ByVal pValue As String) As String
            ' Each embedded single quote is doubled and the whole value wrapped in single quotes,
            ' so O'Brien becomes 'O''Brien' and cannot end the literal early.
            Return "'" & pValue.Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' Prepare for adding new Allocation
        ''' </summary>
        Private Sub fp_New()

            ' Update and Delete are disabled and hidden in favour of Save, so the form can only
            ' insert a new row from this state.
            lnkUpdate.Enabled = False
            txtActivity.ReadOnly = False
            txtControlUnits.ReadOnly = False
            lnkDelete.Enabled = False
            txtActivity.Text = String.Empty
            txtControlUnits.Text = String.Empty

            lnkUpdate.Visible = False
            lnkSave.Visible = True
            lnkSave.Enabled = True
            ImgNotifications.Visible = False
            ' The integer 0 is converted to the text "0", which fp_SaveAllocation later reads back
            ' with CInt.
            txtDelay.Text = 0
            txtPercentComplete.Text = 0
            ddPriority.SelectedIndex = 0
            ddPredecessorTask.SelectedIndex = 0
            ' An index of -1 clears the grid selection, so no existing row stays highlighted while
            ' a new one is entered.
            gridEmpControlData.SelectedIndex = -1
            txtAllocateMemo.Text = ""

            ' The mode is kept in ViewState so that later postbacks can tell the form is in New
            ' mode.
            Me.ViewState("AllocationViewMode") = "New"
            ' When the view-by selection matches the project label, predecessors are loaded for
            ' the project; otherwise they are loaded for the employee.
            If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then

                fp_fillPredecessorCombo(txtProject.Text.Trim, True)
            Else
                ' If no employee is entered, the predecessor list is not reloaded and keeps its
                ' current items.
                If txtEmployee.Text <> "" Then
                    fp_fillPredecessorCombo(txtEmployee.Text.Trim, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Print various Project Control Reports
        ''' </summary>
        Private Sub fp_PrintReport(Optional ByVal pReportName As String = "")
            ' The formula stays empty unless a branch below sets it, and an empty formula applies
            ' no record selection.
            Dim ls_Formula As String = ""
            ' The count is 2 for every report, but only the two calendar report names fill the
            ' parameter arrays.
            Dim li_noOfParameters As Short = 2
            Dim lsa_Parameters(1), lsa_CurValues(1) As String
            Dim ls_Report As String = ""
            Dim ls_Parameter As String = "{?PARAM"
            Dim ls_Str As String = ""

            ' For the summary report, the grid layout (calendar hidden) filters by the entered
            ' project or employee, while the calendar layout leaves the formula empty.
            If pReportName = "AllocationUnitsSummary" Then

                If DivCalendarView.Visible = False Then
                    If ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0") Then
                        ls_Report = "Project\Project Allocation Units Summary.rpt"
                        If txtProject.Text <> "" Then
                            ' The project ID passes through fp_FormulaString so that quotes in the
                            ' ID stay inside the literal.
                            ls_Formula = "{EmployeeProjectData.ProjectID}=" & fp_FormulaString(txtProject.Text)
                        End If
                    Else
                        ls_Report = "Employee\Employee Allocation Units Summary.rpt"
                        If txtEmployee.Text <> "" Then
                            ls_Formula = "{EmployeeProjectData.EmployeeID}=" & fp_FormulaString(txtEmployee.Text)
                        End If
                    End If
                Else
                    If ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0") Then
                        ls_Report = "Project\Project Allocation Units Summary.rpt"
                        If txtProject.Text <> "" Then
                            ' In calendar layout the formula is left empty even when a project is
                            ' entered.
                            ls_Formula = ""

                        End If
                    Else
                        ls_Report = "Employee\Employee Allocation Units Summary.rpt"
                        If txtEmployee.Text <> "" Then
                            ls_Formula = ""
                        End If
                    End If
                End If
            End If

            ' Both calendar reports receive a start date and an interval selector as quoted
            ' parameter values.
            If pReportName = "AllocationCalendar" Then
                lsa_Parameters(0) = "Calender_StartDate"
                ' The values are wrapped in double quotes, so a period text X is sent as "X".
                lsa_CurValues(0) = """" & txtPeriodIncluding.Text.ToString & """"
                lsa_Parameters(1) = "MonthWeekSelector"
                ' The interval value is upper-cased before quoting.
                lsa_CurValues(1) = """" & ddInterval.SelectedValue.ToUpper & """"

                ' In calendar layout the report depends on three settings: the mode (Start Week
                ' View, Smart View, anything else), the interval (Week or not) and the view-by
                ' option.
                If DivCalendarView.Visible = True Then
                    If ddMode.SelectedItem.Text = "Start Week View" Then

                        ' View-by options are matched as the project or employee label followed by
                        ' ", Hours" or ", Amounts"; for a label L the text must be exactly "L,
                        ' Hours".
                        If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                            ls_Report = "\Project\Project Allocation Calendar.rpl"
                            ls_Formula = ""
                        ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                            ls_Report = "\Project\Project Allocation Calendar - Amount.rpl"
                            ls_Formula = ""

                        ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then

                            ls_Report = "\Employee\Employee Allocation Calendar.rpl"
                            ls_Formula = ""

                        Else
                            ' Any view-by text that matches none of the three options above falls
                            ' through to the employee amount report.
                            ls_Report = "\Employee\Employee Allocation Calendar - Amount.rpl"
                            ls_Formula = ""

                        End If
                    ElseIf ddMode.SelectedItem.Text = "Smart View" Then

                        If ddInterval.SelectedItem.Text = "Week" Then
                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Weekly Smart View.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Weekly Smart View - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Employee\Employee Allocation Weekly Smart View.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Weekly Smart View - Amount.rpl"
                                ls_Formula = ""
                            End If
                        Else
                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Monthly Smart View.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Monthly Smart View - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Employee\Employee Allocation Monthly Smart View.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Monthly Smart View - Amount.rpl"
                                ls_Formula = ""
                            End If
                        End If
                    Else
                        ' Any mode other than the two named above selects the Distributive report
                        ' family.
                        If ddInterval.SelectedItem.Text = "Week" Then
                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Weekly Distributive.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Weekly Distributive - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Employee\Employee Allocation Weekly Distributive.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Weekly Distributive - Amount.rpl"
                                ls_Formula = ""
                            End If
                        Else
                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Monthly Distributive.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Monthly Distributive - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Employee\Employee Allocation Monthly Distributive.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Monthly Distributive - Amount.rpl"
                                ls_Formula = ""
                            End If
                        End If
                    End If
                Else
                    ' In grid layout the calendar report is filtered to the entered project or
                    ' employee, as in the summary branch.
                    If ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0") Then
                        ls_Report = "Project\Project Allocation Calendar.rpl"
                        If txtProject.Text <> "" Then
                            ls_Formula = "{EmployeeProjectData.ProjectID}=" & fp_FormulaString(txtProject.Text)
                        End If
                    Else
                        ls_Report = "Employee\Employee Allocation Calendar.rpl"
                        If txtEmployee.Text <> "" Then
                            ls_Formula = "{EmployeeProjectData.EmployeeID}=" & fp_FormulaString(txtEmployee.Text)
                        End If
                    End If
                End If
            End If

            ' The summarized calendar uses the same two parameters and the same mode and interval
            ' choice as the calendar report above.
            If pReportName = "AllocationCalSummarized" Then
                lsa_Parameters(0) = "Calender_StartDate"
                lsa_CurValues(0) = """" & txtPeriodIncluding.Text.ToString & """"
                lsa_Parameters(1) = "MonthWeekSelector"
                lsa_CurValues(1) = """" & ddInterval.SelectedValue.ToUpper & """"
                If DivCalendarView.Visible = True Then
                    If ddMode.SelectedItem.Text = "Start Week View" Then
                        If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                            ls_Report = "\Project\Project Allocation Calendar Summarized.rpl"
                            ls_Formula = ""
                        ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                            ls_Report = "\Project\Project Allocation Calendar Summarized - Amount.rpl"
                            ls_Formula = ""
                        ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then

                            ls_Report = "\Employee\Employee Allocation Calendar Summarized - Amount.rpl"
                            ls_Formula = ""
                        Else
                            ls_Report = "\Employee\Employee Allocation Calendar Summarized.rpl"
                            ls_Formula = ""
                        End If
                    ElseIf ddMode.SelectedItem.Text = "Smart View" Then
                        If ddInterval.SelectedItem.Text = "Week" Then

                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Weekly Smart View - Summarized.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Weekly Smart View - Summarized - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Employee\Employee Allocation Weekly Smart View - Summarized - Amount.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Weekly Smart View Summarized.rpl"
                                ls_Formula = ""
                            End If
                        Else

                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Monthly Smart View - Summarized.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Monthly Smart View - Summarized - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Employee\Employee Allocation Monthly Smart View - Summarized - Amount.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Monthly Smart View Summarized.rpl"
                                ls_Formula = ""
                            End If
                        End If
                    Else
                        If ddInterval.SelectedItem.Text = "Week" Then
                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Weekly Distributive - Summarized.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Weekly Distributive - Summarized - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Employee\Employee Allocation Weekly Distributive - Summarized - Amount.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Weekly Distributive Summarized.rpl"
                                ls_Formula = ""
                            End If
                        Else

                            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" Then

                                ls_Report = "\Project\Project Allocation Monthly Distributive - Summarized.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Project\Project Allocation Monthly Distributive - Summarized - Amount.rpl"
                                ls_Formula = ""
                            ElseIf ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then

                                ls_Report = "\Employee\Employee Allocation Monthly Distributive - Summarized - Amount.rpl"
                                ls_Formula = ""
                            Else
                                ls_Report = "\Employee\Employee Allocation Monthly Distributive Summarized.rpl"
                                ls_Formula = ""
                            End If
                        End If
                    End If
                Else
                    If ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0") Then
                        ls_Report = "Project\Project Allocation Calendar Summarized.rpl"
                        If txtProject.Text <> "" Then
                            ls_Formula = "{EmployeeProjectData.ProjectID}=" & fp_FormulaString(txtProject.Text)
                        End If
                    Else
                        ls_Report = "Employee\Employee Allocation Calendar Summarized.rpl"
                        If txtEmployee.Text <> "" Then
                            ls_Formula = "{EmployeeProjectData.EmployeeID}=" & fp_FormulaString(txtEmployee.Text)
                        End If
                    End If
                End If
            End If

            ' The session formula is written only when one was built, so an empty formula leaves
            ' any earlier session value in place.
            If ls_Formula <> "" Then Session("ls_SelFormula") = ls_Formula

            Try
                ' The reports path from the session is put in front of the chosen file. For any
                ' other report name ls_Report is empty and only the folder is passed.
                ls_Report = Session("ReportsPath") & "\" & ls_Report
                ' The report is sent with the "PV" mode, the selection formula and both parameter
                ' arrays.
                Call mdlReports.gp_PrintReportNET("PV", ls_Report, ls_Formula, li_noOfParameters, lsa_Parameters, lsa_CurValues, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
                ' The calendar view is refilled after printing.
                fp_fillCalView()
            Catch ex As Exception
                ' A print failure goes to gp_ExceptionHandler, and in that case the calendar
                ' refill above is skipped.
                gp_ExceptionHandler(ex, False, "")
            Finally
            End Try
        End Sub


        ''' <summary>
        ''' Adding new Allocation information
        ''' </summary>
        Private Sub fp_SaveAllocation()

            ' Without both an employee and a project the method returns silently, with no message
            ' and no event log entry.
            If txtEmployee.Text = "" Or txtProject.Text = "" Then
                Exit Sub
            End If
            Dim lsapplyDate As String = txtStartDate.Text
            Dim lseffectiveDate As String = txtEndDate.Text
            'CASE 1468
            If lsapplyDate <> "" Then
                If lseffectiveDate <> "" Then
                    If lsapplyDate <> lseffectiveDate Then
                        ' IsDate is checked first so that the CDate comparisons below never
                        ' receive text that cannot be converted.
                        If Not IsDate(lsapplyDate) OrElse Not IsDate(lseffectiveDate) Then
                            Alert.Show("Start Date and End Date of the Task must be valid dates", "", False, "", Me.Page.Title)
                            Exit Sub
                        End If
                        If CDate(lsapplyDate) > CDate(lseffectiveDate) Then
                            Alert.Show("Start Date of the Task cannot be after End Date", "", False, "", Me.Page.Title)
                            Exit Sub
                        End If
                    End If
                    If lsapplyDate <> lseffectiveDate Then
                        ' Dates already rejected by the check above cannot reach this point, so
                        ' this message is shown only if the first comparison let them through.
                        If CDate(lseffectiveDate) < CDate(lsapplyDate) Then
                            Alert.Show("End Date of the Task cannot be before Start Date", "", False, "", Me.Page.Title)
                            Exit Sub
                        End If
                    End If
                End If
            End If
            'Call Method
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            ' With no activity entered, the activity, expense and group properties are not
            ' assigned here and keep whatever Obj_ProjCtrl2 already holds.
            If txtActivity.Text <> "" Then
                ' The hidden field marks the selection's kind: Expense and ExpenseGroup fill
                ' ExpenseID and clear ActivityID, while anything else is treated as an activity.
                If hdnActivity.Value.Trim = "Expense" OrElse hdnActivity.Value.Trim = "ExpenseGroup" Then
                    Obj_ProjCtrl2.ExpenseID = txtActivity.Text
                    Obj_ProjCtrl2.ActivityID = ""
                    Obj_ProjCtrl2.IsExpense = True
                Else
                    Obj_ProjCtrl2.ActivityID = txtActivity.Text
                    Obj_ProjCtrl2.ExpenseID = ""
                    Obj_ProjCtrl2.IsExpense = False
                End If
            End If
            Obj_ProjCtrl2.StartDate = lsapplyDate
            Obj_ProjCtrl2.EndDate = lseffectiveDate
            If txtEmployee.Text <> "" Then
                If hdnEmployee.Value.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsEmpGroup = True
                Else
                    Obj_ProjCtrl2.IsEmpGroup = False
                End If
            End If
            If txtActivity.Text <> "" Then
                ' Both group flags are set together for either group kind, so an activity group
                ' also sets IsExpGroup.
                If hdnActivity.Value.Trim = "ExpenseGroup" OrElse hdnActivity.Value.Trim = "ActivityGroup" Then
                    Obj_ProjCtrl2.IsGroup = True
                    Obj_ProjCtrl2.IsExpGroup = True
                Else
                    Obj_ProjCtrl2.IsGroup = False
                    Obj_ProjCtrl2.IsExpGroup = False
                End If
            End If
            If txtControlUnits.Text <> "" Then
                ' The same control-units text is stored in both ControlHours and ControlUnits.
                Obj_ProjCtrl2.ControlHours = txtControlUnits.Text
            End If
            If txtControlUnits.Text <> "" Then
                Obj_ProjCtrl2.ControlUnits = txtControlUnits.Text
            End If

            ' A selected priority with an empty value leaves Priority unchanged. Otherwise the
            ' value must be numeric text for CInt.
            If ddPriority.SelectedItem.Value <> "" Then
                Obj_ProjCtrl2.Priority = CInt(ddPriority.SelectedItem.Value)
            End If

            ' Blank delay or percent text leaves those properties unchanged. fp_New puts "0" in
            ' both fields so a fresh form sends zeros.
            If txtDelay.Text.Trim <> "" Then
                Obj_ProjCtrl2.Delay = CInt(txtDelay.Text.Trim)
            End If
            If txtPercentComplete.Text.Trim <> "" Then
                Obj_ProjCtrl2.PercentComplete = CInt(txtPercentComplete.Text.Trim)
            End If

            ' The SelectedItem check guards against an empty predecessor list, where there is no
            ' item to read.
            If ddPredecessorTask.SelectedItem IsNot Nothing Then
                If ddPredecessorTask.SelectedItem.Value <> "" Then
                    Obj_ProjCtrl2.PredecessorTask = ddPredecessorTask.SelectedItem.Value
                End If
            End If
            If txtAllocateMemo.Text <> "" Then
                Obj_ProjCtrl2.AllocateMemo = txtAllocateMemo.Text
            End If

            ' A failed insert shows the object's own confirmation message and leaves the form as
            ' entered.
            If Obj_ProjCtrl2.InsertRecord = False Then
                Alert.Show(Obj_ProjCtrl2.ConfirmationMessage, "", False, "", Me.Page.Title)
            Else
                If Obj_ProjCtrl2.StartDate <> "" Then
                    If Obj_ProjCtrl2.StartDate <> "" Then
                        ' The conflict check runs only for allocations with a start date, using
                        ' the employee and the LineID the object holds after the insert.
                        fp_InformAboutConflicts(Obj_ProjCtrl2.StartDate, Obj_ProjCtrl2.EmployeeID, Obj_ProjCtrl2.LineID.ToString)
                    End If
                End If
                ' A fixed script key is used, so the success message is registered at most once
                ' per response.
                Page.ClientScript.RegisterClientScriptBlock(Me.Page.GetType, "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")

                lnkSave.Enabled = False
                ' The notifications are sent after the insert succeeds and before the form is
                ' reset.
                Call fp_SendNotificationsAndEmails("ALLOCATION", "", "", "", 0, "", 0.0, "")
                ' fp_New runs while txtProject and txtEmployee still hold the saved values, so the
                ' predecessor list it reloads belongs to that project or employee.
                fp_New()
                ' This cleanup runs only after a successful insert. After a failed insert all
                ' fields keep what the user entered.
                txtActivity.Text = String.Empty
                txtControlUnits.Text = String.Empty
                ' The hidden kind markers are cleared so the next save does not reuse the previous
                ' activity, expense or employee-group classification.
                hdnActivity.Value = String.Empty
                hdnExpense.Value = String.Empty
                hdnEmployee.Value = String.Empty
            End If
            ' The event log entry is written after both a successful and a failed insert, but not
            ' after the early returns above.
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Control", "New", txtProject.Text)
        End Sub

    End Class

End Namespace
