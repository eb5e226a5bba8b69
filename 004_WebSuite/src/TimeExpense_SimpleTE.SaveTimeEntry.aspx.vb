Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports WebSuite.BQENUMS
Imports BQClient
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports WebSuite.BQWS_TimeEntry


Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " Private Functions & Subs "

    ''' <summary>
    ''' Validates one time entry and, if it passes, fills a TimeEntry object and inserts it; the
    ''' result is the insert outcome and any reason goes back through the ByRef rtnMessage. The
    ''' checks run in a fixed order: zero hours, closing date, negative hours, project/activity
    ''' state, then a message the caller already set. The first failure returns False before any
    ''' object or lookup is built. Inserted GUIDs are appended to fs_InsertedGUIDArray, so repeated
    ''' calls on one page instance build up a comma-separated list.
    ''' </summary>
    Private Function saveTimeEntry(ByVal pDate As String, _
                                 ByVal pHours As String, _
                                 ByVal pActivity As String, _
                                 ByVal pEmployee As String, _
                                 ByVal pProject As String, _
                                 ByVal pTEDescription As String, _
                                 ByRef rtnMessage As String, _
                                 ByVal pMemo As String, _
                                 ByVal pBillable As Integer, _
                                 ByVal pTEOT As Integer, _
                                 ByVal pTEXtra As Integer, _
                                 ByVal pBHours As String, _
                                 Optional ByVal pCopyPasteOption As Boolean = False, _
                                 Optional pBillableFlagModified As Boolean = False _
                                 ) As Boolean

        'clear the date time
        Session("dtTemp") = Nothing
        ' The setting is read with "0" as its default and coerced to Boolean, so a zero setting
        ' keeps zero-hour entries blocked.
        Dim lb_AllowZeroHourTimeEntry As Boolean ' stores the value from the seetings table for whether or not to Allow Zero Hour Time Entry
        lb_AllowZeroHourTimeEntry = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")

        '/* TIME ENTRY SAVE v2.0 */

        Dim l_TE As BQWS_TimeEntry.TimeEntry

        ' Empty hours become "0" so the CDbl calls in the checks below never see an empty string.
        If pHours <> "" Then
            pHours = gf_ConvertUSNumToGlobalDecimal(pHours)
        Else
            pHours = "0"
        End If

        ' Billable hours fall back to the worked hours, after conversion. For example, pHours
        ' "2.5" with pBHours "" leaves both at the converted 2.5.
        If pBHours <> "" Then
            pBHours = gf_ConvertUSNumToGlobalDecimal(pBHours)
        Else
            pBHours = pHours
        End If

        'Allow Zero Hour Time Entry
        If Not lb_AllowZeroHourTimeEntry And CDbl(pHours) = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return False
        ElseIf Session("gs_ClosingDate") & "" <> "" AndAlso CDate(pDate) <= Session("gs_ClosingDate") Then
            rtnMessage = "Time Entries with date prior to the closing date are not permitted."
            Return False
        ElseIf (Session("AllowNegTE") = False And (CDbl(pHours) < 0 OrElse CDbl(pBHours) < 0)) Then
            rtnMessage = "Negative hours are not allowed."
            Return False
        ElseIf mdlTimeExpense.IsProjectOrItemID_Active(pProject, pActivity, True) <> "" Then
            rtnMessage = mdlTimeExpense.IsProjectOrItemID_Active(pProject, pActivity, True)
            Return False
        ElseIf rtnMessage <> "" Then
            Return False
        Else
            Dim l_sActivityID As String = pActivity
            ' These four codes are re-read from settings on every save and stored in session, with
            ' the shown literals passed as defaults.
            Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
            Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
            Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
            Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

            ' A "JET" provider selects the Access database type, and any other provider selects
            ' SQL; both use the same session connection.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                l_TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                l_TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If

            l_TE.AllowOverTime = Session("gi_TEAllow_OT")
            l_TE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
            ' Only the one matching activity row is loaded. Single quotes in the ID are doubled so
            ' the value stays inside the SQL literal.
            l_TE.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
                l_TE.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                l_TE.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
            Else
                l_TE.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                l_TE.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
            End If

            l_TE.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

            'Figure out if employee is "allowed" to record time against this Project.
            If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "1" Then
                Dim ls_BudgetID As String = ""
                Dim li_Use_EmpfromBudgetOnly As Int16 = 0
                Dim ls_SQL As String = ""
                Dim dr As IDataReader = Nothing

                ' BudgetID and Use_EmpfromBudgetOnly come from the first project row; if no row
                ' loads, both keep their empty or zero starting values and no restriction applies.
                If Not l_TE.ProjectTable Is Nothing And l_TE.ProjectTable.Rows.Count > 0 Then
                    ls_BudgetID = l_TE.ProjectTable.Rows(0)("BudgetID") & ""
                    If Not IsDBNull(l_TE.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly")) Then li_Use_EmpfromBudgetOnly = l_TE.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & ""
                End If

                ' The restriction applies only when the flag holds -1 (the True value) and the
                ' project has a budget.
                If (li_Use_EmpfromBudgetOnly = -1 And ls_BudgetID <> "") Then
                    'Build sql, run controls
                    ls_SQL = "SELECT EmployeeID FROM BudgetActivity WHERE "
                    ls_SQL = ls_SQL & "BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "' AND "
                    ls_SQL = ls_SQL & "EmployeeID = '" & Replace(l_TE.EmployeeID, "'", "''") & "';"
                    ' Membership is tried in two steps: first the employee listed directly on the
                    ' budget, then through any employee group on it. Exceptions are swallowed, so
                    ' a query failure lets the save continue.
                    Try
                        dr = gf_ExecuteReader(ls_SQL, Session("cnGlobal"))
                        ' Each reader is closed before the next query reuses the same variable.
                        If dr.Read Then
                            'Employeeid is listed on a budget.
                            gp_CloseReader(dr)
                        Else
                            'Close the first reader
                            gp_CloseReader(dr)
                            'Employeeid is NOT listed on a budget.  Does Employee belong to an EmployeeGroup that is listed?
                            ls_SQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                            ls_SQL += "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                            ls_SQL = ls_SQL & "((BudgetActivity.BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "') AND "
                            ls_SQL = ls_SQL & "(EmployeeGroupDetail.EmployeeID = '" & Replace(l_TE.EmployeeID, "'", "''") & "'));"

                            dr = gf_ExecuteReader(ls_SQL, Session("cnGlobal"))

                            If dr.Read Then
                                'Employeeid is part of an EmployeeGroup that is listed on a budget
                                'It's cool, let's move on.
                            Else
                                'Employeeid is not part of an EmployeeGroup that is listed on budget move on
                                rtnMessage = "You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. " _
                                    & "Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") _
                                    & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted."
                                ' Returning inside the Try still runs the Finally block, so the
                                ' second reader is closed on this path too.
                                Return False
                            End If
                            gp_CloseReader(dr)
                        End If
                    Catch ex As Exception
                        'Do Nothing
                    Finally
                        gp_CloseReader(dr)
                    End Try

                Else
                    'It's cool, proceed to finish processing.
                End If
            End If

            ' The description is only taken from the page when editing is allowed, and it is cut
            ' to its first 100 characters. For example, a 130-character text keeps characters 1 to
            ' 100.
            If Session("gi_TEAllowDescriptionEdit") = True Then
                If pTEDescription <> String.Empty Then
                    If pTEDescription.Length > 100 Then
                        pTEDescription = pTEDescription.Substring(0, 100)
                    End If
                End If
                l_TE.Description = pTEDescription
            End If

            ' Both helper objects share the session connection used for the lookups above.
            l_TE.GeneralTimeEntry = New BQWS_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))
            l_TE.GetCorrectRates = New RatesForTimeEntry(Session("cnGlobal"))

            ' Any non-zero overtime value marks the entry as overtime.
            l_TE.IsOverTime = IIf(pTEOT = 0, False, True)
            l_TE.ExtraWork = pTEXtra

            If Not Session("TcSTActivityTableAJAX") Is Nothing Then
                Dim l_ActivityTable As DataTable
                l_ActivityTable = CType(Session("TcSTActivityTableAJAX"), DataTable)
                If Not l_ActivityTable Is Nothing Then
                    ' The filter matches rows whose ID starts with the activity ID followed by the
                    ' " |. " separator.
                    Dim drArray() As DataRow = l_ActivityTable.Select("ID Like '" & mdlGProc.EscapeFilter(l_TE.ActivityID) & " |. %'")
                    If Not drArray Is Nothing AndAlso drArray.Length > 0 Then
                        Dim lArr As Array
                        ' Two-column rows carry the packed text in their second column; otherwise
                        ' the first column is split.
                        If drArray(0).ItemArray.Length = 2 Then
                            lArr = Split(drArray(0)(1), " |. ")
                        Else
                            lArr = Split(drArray(0)(0), " |. ")
                        End If

                        If lArr.Length > 0 Then
                            ' The third piece of the split text sets the default. For example, "A
                            ' |. B |. NB" gives "NB", so Billable becomes 0; any other third piece
                            ' gives -1.
                            If lArr(2).ToString.Trim = "NB" Then
                                l_TE.Billable = 0
                            Else
                                l_TE.Billable = -1
                            End If
                        End If
                    End If
                End If
            End If

            ' A zero pBillable makes the activity's own default and the control objects decide the
            ' flag; any other value is used as given.
            If pBillable = 0 Then
                ' Being set from the Time Entry Page
                ' Check for Default Billable Flag from the Controls Object
                'Default billable flag from Activity table
                If Not l_TE.ActivityTable Is Nothing AndAlso l_TE.ActivityTable.Rows.Count > 0 Then
                    ' This overwrites whatever the session activity list set above.
                    l_TE.Billable = l_TE.ActivityTable.Rows(0)("ActivityBillable")
                End If

                Dim ls_SQL As String = ""
                Dim ls_EmpControl As String = ""
                Dim ls_ProjControl As String = ""

                Dim l_ProjRows() As DataRow = l_TE.ProjectTable.Select("ProjectID='" & Replace(pProject, "'", "''") & "'")
                If l_ProjRows.Length > 0 Then
                    ' ProjectControlOff is read as text; "-1" means project controls are switched
                    ' off.
                    ls_ProjControl = l_ProjRows(0)("ProjectControlOff") & ""
                End If

                ' Employee controls win unless they are skipped. Only then is the project control
                ' consulted, and only if project controls aren't switched off.
                If Session("giTE_SkipEmployeeControl") = False Then
                    ls_SQL = "SELECT Billable FROM EmployeeControl " _
                     & "WHERE ControlType=2 AND EmployeeID ='" & Replace(pEmployee, "'", "''") _
                     & "' AND ControlID = '" & Replace(pActivity, "'", "''") _
                     & "';"
                    ls_EmpControl = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
                ElseIf ls_ProjControl <> "-1" Then
                    ls_SQL = "SELECT Billable FROM ProjectControl " _
                     & "WHERE ControlType=2 AND ProjectID ='" & Replace(pProject, "'", "''") _
                     & "' AND ControlID = '" & Replace(pActivity, "'", "''") _
                     & "';"
                    ls_EmpControl = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
                Else
                    'ignore the control object
                End If

                'Proceed only if,
                'the employee control object is allowed
                'or the project control object is allowed and the employee control flag is void
                If (ls_EmpControl <> "") Then
                    ' A stored "0" makes the entry non-billable, and any other non-empty value
                    ' makes it billable (-1).
                    If ls_EmpControl = "0" Then
                        l_TE.Billable = CInt("0")
                    Else
                        l_TE.Billable = CInt("-1")
                    End If
                ElseIf pBillableFlagModified Then
                    'If control object restricts the defaul billable flag setting and
                    'if user modifies the flag for a TE, set the billable flag
                    l_TE.Billable = pBillable
                Else
                    ' Do nothing ' means unchanged
                End If
            Else
                ' Because this branch only runs for a non-zero pBillable, the flag here is never
                ' 0.
                l_TE.Billable = pBillable
            End If

            ' Copy-paste forces the passed flag over every default and control decision above.
            If pCopyPasteOption = True Then
                l_TE.Billable = pBillable
            End If

            ' Taxes start at zero and start/stop times are cleared; this page records hours only.
            l_TE.Tax1 = 0
            l_TE.Tax2 = 0
            l_TE.Tax3 = 0
            l_TE.StartTime = Nothing
            l_TE.StopTime = Nothing


            ' After the earlier normalisation both strings are non-empty, so aHours keeps worked
            ' hours and TEHours ends up as billable hours. For example, 3 worked and 2 billable
            ' gives aHours 3 and TEHours 2.
            If pHours <> "" Then
                l_TE.aHours = CDbl(pHours)
                l_TE.TEHours = CDbl(pHours)
            End If
            If pBHours <> "" Then
                l_TE.TEHours = CDbl(pBHours)
            End If

            ' This repeats the billable-hours assignment already made just above.
            If pCopyPasteOption = True Then

                If pBHours <> "" Then
                    l_TE.TEHours = CDbl(pBHours)
                End If
            End If


            ''Don't WORRY IF ITS 0 CAUSE THE USER COULD HAVE SET IT AS 0 PER/PROJECT/ACTIVITY/ETC)
            If Session("MinTimeIncrement") = "" Then
                Session("MinTimeIncrement") = "0.25"
            End If
            ' The increment is converted to the local decimal format before parsing, then widened
            ' to Double.
            l_TE.MinimumTimeIncrement = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))))

            Dim lsValue As String
            ' A non-numeric setting is treated as 0, so only a non-zero number turns on
            ' EvaluateApplyToBHoursOnly.
            lsValue = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
            If Not IsNumeric(lsValue) Then
                lsValue = 0
            End If

            If CInt(lsValue) = 0 Then
                l_TE.EvaluateApplyToBHoursOnly = False
            Else
                l_TE.EvaluateApplyToBHoursOnly = True
            End If

            ' New entries always start unapproved, with approval status 0.
            l_TE.IsApproved = 0
            ' The date string is wrapped in # delimiters before it is assigned.
            l_TE.TEDate = "#" & pDate & "#"
            l_TE.FirstDayOfWeek = Session("FirstDayOfWeek")
            l_TE.ApprovalStatus = 0
            l_TE.Memo = pMemo

            ' The two memo checkboxes map straight onto the journal and invoice visibility flags.
            If chkMemoOnJournal.Checked = False Then
                l_TE.ShowMemoOnJournal = False
            Else
                l_TE.ShowMemoOnJournal = True
            End If

            If chkMemoOnInvoice.Checked = False Then
                l_TE.ShowMemoOnInvoice = False
            Else
                l_TE.ShowMemoOnInvoice = True
            End If

            ' Accounts and class prefer the project row's value and fall back to the activity row
            ' when it is empty. This block reads ProjectTable.Rows(0) even though its guard only
            ' checks the activity rows.
            If Not l_TE.ActivityTable Is Nothing AndAlso l_TE.ActivityTable.Rows.Count > 0 Then

                If (l_TE.ProjectTable.Rows(0)("IncomeAccountID") & "") <> "" Then
                    l_TE.TEIncomeAccountID = l_TE.ProjectTable.Rows(0)("IncomeAccountID") & ""
                Else
                    l_TE.TEIncomeAccountID = l_TE.ActivityTable.Rows(0)("IncomeAccountID") & ""
                End If

                If (l_TE.ProjectTable.Rows(0)("ExpenseAccountID") & "") <> "" Then
                    l_TE.TEExpenseAccountID = l_TE.ProjectTable.Rows(0)("ExpenseAccountID") & ""
                Else
                    l_TE.TEExpenseAccountID = l_TE.ActivityTable.Rows(0)("ExpenseAccountID") & ""
                End If

                If l_TE.ProjectTable.Rows(0)("ClassID").ToString <> "" Then
                    l_TE.ClassID = l_TE.ProjectTable.Rows(0)("ClassID").ToString
                Else
                    l_TE.ClassID = l_TE.ActivityTable.Rows(0)("ClassID").ToString
                End If

                ' The Other1–Other6 fields are always copied from the activity, never from the
                ' project.
                l_TE.Other1 = l_TE.ActivityTable.Rows(0)("Other1") & ""
                l_TE.Other2 = l_TE.ActivityTable.Rows(0)("Other2") & ""
                l_TE.Other3 = l_TE.ActivityTable.Rows(0)("Other3") & ""
                l_TE.Other4 = l_TE.ActivityTable.Rows(0)("Other4") & ""
                l_TE.Other5 = l_TE.ActivityTable.Rows(0)("Other5") & ""
                l_TE.Other6 = l_TE.ActivityTable.Rows(0)("Other6") & ""
            End If

            'GVSTES-150
            l_TE.TEClassification = mdlTimeExpense.gf_CheckSFSClassification(pProject, pActivity, txtEmpProj.Text.Trim)
            ' If the SFS check gives no classification, gf_GetClassification is asked instead, and
            ' it is passed the current empty value.
            If l_TE.TEClassification = "" Then
                l_TE.TEClassification = gf_GetClassification(l_TE.TEClassification, pProject, pEmployee)
            End If

            ' On failure the error text is preferred, and ReturnMessage is used only when
            ' ErrorMessage is empty; on success the return text is passed back.
            Dim lb_Inserted As Boolean = l_TE.InsertTimeEntry("STC")
            If Not lb_Inserted Then
                rtnMessage = If(l_TE.ErrorMessage = "", l_TE.ReturnMessage, l_TE.ErrorMessage)
            Else
                rtnMessage = l_TE.ReturnMessage
            End If

            ' The first insert's GUIDs start the list; later ones are appended after a comma.
            If fs_InsertedGUIDArray = "" Then
                fs_InsertedGUIDArray = l_TE.InsertedGUIDArray
            Else
                fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & l_TE.InsertedGUIDArray
            End If


            ' The success text is compared trimmed and upper-cased. When alerts are turned off
            ' (-1) it only goes to the browser status bar; otherwise gf_DisplayUpdateAddMessage
            ' shows it at the top. The two script blocks use different keys.
            If rtnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & rtnMessage & "' </script>")
            ElseIf rtnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & rtnMessage & "','TOP'); </script>")
            End If
            ' The Boolean from the insert is returned, not the message; callers read rtnMessage
            ' for the text.
            Return lb_Inserted
        End If


    End Function

#End Region

    ''' <summary>
    ''' The Save link does no saving of its own and hands off to fp_Save.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click

        Call fp_Save()


    End Sub
End Class
