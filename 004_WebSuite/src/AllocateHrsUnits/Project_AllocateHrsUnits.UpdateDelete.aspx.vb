Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.BQENUMS

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Saves edits to the selected allocation row. It returns silently when no row, employee or
    ''' project is set, and copies the form values onto Obj_ProjCtrl2. It rejects a start date later
    ''' than the end date, shifts the dates for any delay, and may queue a prompt about dependent
    ''' tasks. Finally it writes the record and sends notifications.
    ''' </summary>
    Private Sub fp_UpdateAllocation()
        Dim lsMessage, ls_StartDate, ls_EndDate As String

        ' An empty lineid means no grid row is selected, so there is nothing to update.
        If lineid.Value.Length = 0 Then
            Return
        End If

        ' Or evaluates both sides. Either blank field ends the update without any message to the
        ' user.
        If txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
            Return
        End If

        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        ' A blank activity leaves ExpenseID and ActivityID at whatever Obj_ProjCtrl2 already
        ' holds. Otherwise hdnActivity decides which of the two gets the text, and the other is
        ' cleared so the row names only one.
        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "Expense" OrElse hdnActivity.Value.Trim = "ExpenseGroup" Then
                Obj_ProjCtrl2.ExpenseID = txtActivity.Text
                Obj_ProjCtrl2.ActivityID = ""
            Else
                Obj_ProjCtrl2.ActivityID = txtActivity.Text
                Obj_ProjCtrl2.ExpenseID = ""
            End If
        End If

        ' The data object finds the row by LineID as the provider keeps it (braced text on JET);
        ' lineid holds the bare ID that the grid's selection writes.
        Obj_ProjCtrl2.LineID = ff_GuidValue(lineid.Value)
        ' Hours and units both come from the same control-units box. A blank box leaves the
        ' object's earlier values in place.
        If txtControlUnits.Text <> "" Then Obj_ProjCtrl2.ControlHours = CDbl(txtControlUnits.Text)
        If txtControlUnits.Text <> "" Then Obj_ProjCtrl2.ControlUnits = CDbl(txtControlUnits.Text)

        ls_StartDate = txtStartDate.Text
        ls_EndDate = txtEndDate.Text
        ' Dates are compared only when both are filled in, and identical strings skip the check.
        ' Example: start 3/10 and end 3/5 shows the start-date alert, and nothing is saved. CDate
        ' throws on text it cannot parse as a date.
        If ls_StartDate <> "" AndAlso ls_EndDate <> "" Then
            If ls_StartDate <> ls_EndDate Then
                If CDate(ls_StartDate) > CDate(ls_EndDate) Then
                    Alert.Show("Start Date of the Task cannot be after End Date", "", False, "", Page.Title)
                    Exit Sub
                End If
            End If

            If ls_StartDate <> ls_EndDate Then
                If CDate(ls_EndDate) < CDate(ls_StartDate) Then
                    Alert.Show("End Date of the Task cannot be before Start Date", "", False, "", Page.Title)
                    Exit Sub
                End If
            End If
        End If

        ' Blank dates are still passed on, so a cleared field reaches the data object as an empty
        ' string.
        Obj_ProjCtrl2.StartDate = ls_StartDate
        Obj_ProjCtrl2.EndDate = ls_EndDate

        ' The text "IsGroup" in hdnEmployee marks an employee group. Groups are flagged -1 (VB's
        ' True value) and single employees 0.
        If txtEmployee.Text <> "" Then
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = -1
            Else
                Obj_ProjCtrl2.IsEmpGroup = 0
            End If
        End If

        If txtActivity.Text <> "" Then
            ' A group of either kind sets both IsGroup and IsExpGroup, and a single item clears
            ' both, whichever of activity or expense was chosen.
            If hdnActivity.Value.Trim = "ExpenseGroup" OrElse hdnActivity.Value.Trim = "ActivityGroup" Then
                Obj_ProjCtrl2.IsGroup = -1
                Obj_ProjCtrl2.IsExpGroup = -1
            Else
                Obj_ProjCtrl2.IsGroup = 0
                Obj_ProjCtrl2.IsExpGroup = 0
            End If
        End If

        ' Priority, delay and percent complete go through CInt, so non-numeric text throws and
        ' fractions are rounded half to even (e.g. "2.5" becomes 2). A blank value keeps the
        ' object's previous value.
        If ddPriority.SelectedItem.Value <> "" Then Obj_ProjCtrl2.Priority = CInt(ddPriority.SelectedItem.Value)
        If txtDelay.Text.Trim <> "" Then Obj_ProjCtrl2.Delay = CInt(txtDelay.Text.Trim)
        ' The predecessor list can have no selection, so SelectedItem is checked for Nothing
        ' before its value is read.
        If Not ddPredecessorTask.SelectedItem Is Nothing Then
            If ddPredecessorTask.SelectedItem.Value <> "" Then Obj_ProjCtrl2.PredecessorTask = ddPredecessorTask.SelectedItem.Value
        End If
        If txtPercentComplete.Text.Trim <> "" Then Obj_ProjCtrl2.PercentComplete = CInt(txtPercentComplete.Text.Trim)

        If txtAllocateMemo.Text <> "" Then Obj_ProjCtrl2.AllocateMemo = (txtAllocateMemo.Text)

        ' Called before the delay adjustment and before fb_EndDateChanged is read below.
        fp_CheckIfDateChanged()

        ' The conflict check below uses ls_EndDate as it stands after this call.
        fp_AdjustStartAndEndDateForDelay(Obj_ProjCtrl2, ls_StartDate, ls_EndDate)

        ' The confirm prompt is only registered for the browser under the name
        ' hid_UpdateDependentTasks. The record update below still runs in this same request,
        ' whatever the user answers later.
        If fb_EndDateChanged Then
            If fp_CheckConflict(lineid.Value, ls_EndDate) Then
                BQJavaScriptGlobalLib.Confirm("The Start Date of other tasks that are dependent on this task will change. Do you want to update the dependent tasks automatically?", "hid_UpdateDependentTasks")
            End If
        End If

        ' UpdateRecord reports success as a Boolean. On failure the object's ConfirmationMessage
        ' is shown, and the form keeps its values so the user can correct them.
        If Obj_ProjCtrl2.UpdateRecord(True) Then
            Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
            ' Both notification kinds use the dates as stored on the object after the delay
            ' adjustment, and use ViewState("ID") as the task's item ID.
            fp_SendNotificationsAndEmails("ALLOCATION", lineid.Value, Obj_ProjCtrl2.StartDate, Obj_ProjCtrl2.EndDate, Obj_ProjCtrl2.IsExpense, ViewState("ID"), Obj_ProjCtrl2.ControlHours, Obj_ProjCtrl2.ProjectID)
            fp_SendNotificationsAndEmails("NOTIFICATIONS", lineid.Value, Obj_ProjCtrl2.StartDate, Obj_ProjCtrl2.EndDate, Obj_ProjCtrl2.IsExpense, ViewState("ID"), Obj_ProjCtrl2.ControlHours, Obj_ProjCtrl2.ProjectID)
            txtControlUnits.Text = String.Empty
            txtActivity.Text = String.Empty
            ' Clearing lineid makes a second Update click return at the first check until another
            ' row is selected.
            lineid.Value = ""
        Else
            Alert.Show(Obj_ProjCtrl2.ConfirmationMessage, "", False, "", Page.Title)
        End If

        ' The log entry is written whether the update succeeded or failed, but not when the method
        ' returned early.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Control", "Modify", txtProject.Text)
    End Sub
    ''' <summary>
    ''' Deleting needs a selected row. On success the activity and units boxes are cleared and
    ''' Update is disabled, but lineid keeps its value.
    ''' </summary>
    Private Sub fp_DeleteAllocation()
        If lineid.Value.Length = 0 Then
            Return
        End If

        ' The data object finds the row by LineID as the provider keeps it (braced text on JET);
        ' lineid holds the bare ID that the grid's selection writes.
        Obj_ProjCtrl2.LineID = ff_GuidValue(lineid.Value)
        If Obj_ProjCtrl2.DeleteRecord Then
            Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data deleted successfully','MID'); </script>")

            txtActivity.Text = String.Empty
            txtControlUnits.Text = String.Empty
            lnkUpdate.Enabled = False
        End If
        ' Logged even when DeleteRecord returns False.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Control", "Delete", txtProject.Text)
    End Sub
    ''' <summary>
    ''' Sends emails and in-app messages about one task to each recipient row in pdtEmployee.
    ''' NotifyUpon 1 puts the recipient in the "updated" group with ls_Body, and 2 in the
    ''' "completed" group with ls_Body2. NotificationMethod other than "0" adds their email address,
    ''' and other than "1" sends an in-app message, so "2" does both.
    ''' </summary>
    Private Sub fp_Send(ByVal pls_EmailFrom As String, ByVal pdtEmployee As DataTable, ByVal pStartDate As String, ByVal pEndDate As String, ByVal pIsExpense As Int16, ByVal pID As String, ByVal pUnits As Double, ByVal pProjectID As String)
        Dim larrResults(), ls_Body, ls_SQL, ls_CustomerContact, ls_To1, ls_To2, ls_Subject As String
        Dim li_i, li_j As Integer
        Dim ldt_Employee As DataTable
        Dim ldr_Row As DataRow

        Dim ls_SQL2 As String = ""
        ' Looks up the signed-in user's own address to use as sender. Quotes are doubled so that
        ' an ID containing an apostrophe stays inside the SQL literal.
        ls_SQL = "SELECT EmpEmail FROM Employee " &
                    "WHERE EmployeeID = '" & Replace(CStr(Current.Session("gs_UserID")), "'", "''") & "';"
        ls_CustomerContact = gf_ExecuteQueryScalar(ls_SQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        ' With no address on file for the user, the pls_EmailFrom argument becomes the sender.
        If ls_CustomerContact = "" AndAlso ls_CustomerContact = "" Then
            ls_Body = String.Empty
            ls_CustomerContact = pls_EmailFrom
        End If

        ls_Body &= "Below Task has been updated" & vbCrLf
        ls_Body &= " Start Date: " & pStartDate & vbCrLf
        ls_Body &= " End Date: " & pEndDate & vbCrLf
        ls_Body &= " Hours: " & CStr(pUnits) & vbCrLf
        ls_Body += " " & Session("gs_Project_CusLabels_0") & ": " & pProjectID & vbCrLf
        ' A zero pIsExpense labels the ID with the activity label, and any other value with the
        ' expense label.
        ls_Body += " " & If(pIsExpense = "0", Session("Activity_CustomLabel"), Session("EC_CustomLabel")) & ": " & pID & vbCrLf
        ls_Body &= "*******************************************************" + vbCrLf + vbCrLf

        Dim ls_Body2 As String = ""
        ls_Body2 &= "Below Task has been completed" & vbCrLf
        ls_Body2 &= " Start Date: " & pStartDate & vbCrLf
        ls_Body2 &= " End Date: " & pEndDate & vbCrLf
        ls_Body2 &= " Hours: " & CStr(pUnits) & vbCrLf
        ls_Body2 += " " & Session("gs_Project_CusLabels_0") & ": " & pProjectID & vbCrLf
        ls_Body2 += " " & If(pIsExpense = "0", Session("Activity_CustomLabel"), Session("EC_CustomLabel")) & ": " & pID & vbCrLf
        ls_Body2 &= "*******************************************************" + vbCrLf + vbCrLf

        ' Recipient lists are built as comma-separated text. A comma is added only after a
        ' non-empty result, so an employee with no address adds nothing. Example: two found
        ' addresses give "a@x,b@x," and the trailing comma is trimmed after the loop.
        ls_To1 = ""
        ls_To2 = ""
        For li_i = 0 To pdtEmployee.Rows.Count - 1
            ' "0" in IsGroup means a single employee. Any other value treats EmployeeID as a group
            ' ID and expands it through EmployeeGroupDetail.
            If pdtEmployee.Rows(li_i).Item("IsGroup").ToString() = "0" Then
                ls_SQL2 = "SELECT EmpEmail FROM Employee " &
                        "WHERE EmployeeID = '" & Replace(pdtEmployee.Rows(li_i).Item("EmployeeID").ToString(), "'", "''") & "';"
                If pdtEmployee.Rows(li_i).Item("NotificationMethod").ToString() <> "0" Then
                    If pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 1 Then
                        ls_To1 &= gf_ExecuteQueryScalar(ls_SQL2, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        If ls_To1 <> "" And Not ls_To1.EndsWith(",") Then ls_To1 &= ","
                    ElseIf pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 2 Then
                        ls_To2 &= gf_ExecuteQueryScalar(ls_SQL2, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        If ls_To2 <> "" And Not ls_To2.EndsWith(",") Then ls_To2 &= ","
                    End If
                End If

                ' In-app messages are sent by employee ID, so they go out even when no email
                ' address was found.
                If pdtEmployee.Rows(li_i).Item("NotificationMethod").ToString() <> "1" And pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 1 Then
                    gf_SendMessage(ls_Body, pdtEmployee.Rows(li_i).Item("EmployeeID").ToString(), Current.Session("gs_UserID"))
                ElseIf pdtEmployee.Rows(li_i).Item("NotificationMethod").ToString() <> "1" And pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 2 Then
                    gf_SendMessage(ls_Body2, pdtEmployee.Rows(li_i).Item("EmployeeID").ToString(), Current.Session("gs_UserID"))
                End If
            Else
                ' Each group member inherits the group row's NotificationMethod and NotifyUpon
                ' settings.
                ls_SQL = "SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & Replace(pdtEmployee.Rows(li_i).Item("EmployeeID").ToString(), "'", "''") & "';"
                ldt_Employee = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_SQL, True)
                For Each ldr_Row In ldt_Employee.Rows
                    ls_SQL = "SELECT EmpEmail FROM Employee " &
                     "WHERE EmployeeID = '" & Replace(ldr_Row.Item("EmployeeID").ToString(), "'", "''") & "';"
                    If pdtEmployee.Rows(li_i).Item("NotificationMethod").ToString() <> "0" Then
                        If pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 1 Then
                            ls_To1 &= gf_ExecuteQueryScalar(ls_SQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            If ls_To1 <> "" And Not ls_To1.EndsWith(",") Then ls_To1 &= ","
                        ElseIf pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 2 Then
                            ls_To2 &= gf_ExecuteQueryScalar(ls_SQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                            If ls_To2 <> "" And Not ls_To2.EndsWith(",") Then ls_To2 &= ","
                        End If
                    End If
                    If pdtEmployee.Rows(li_i).Item("NotificationMethod").ToString() <> "1" And pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 1 Then
                        gf_SendMessage(ls_Body, ldr_Row.Item("EmployeeID"), Current.Session("gs_UserID"))
                    ElseIf pdtEmployee.Rows(li_i).Item("NotificationMethod").ToString() <> "1" And pdtEmployee.Rows(li_i).Item("NotifyUpon").ToString() = 2 Then
                        gf_SendMessage(ls_Body2, ldr_Row.Item("EmployeeID"), Current.Session("gs_UserID"))
                    End If
                Next
            End If


        Next
        ' Removes the final separator left by the loop so MailMessage gets a clean address list.
        If ls_To1.EndsWith(",") Then ls_To1 = ls_To1.Substring(0, ls_To1.Length - 1)
        If ls_To2.EndsWith(",") Then ls_To2 = ls_To2.Substring(0, ls_To2.Length - 1)

        ' Email needs a sender, so when neither the user's address nor pls_EmailFrom is set an
        ' alert is shown and no email goes out. The in-app messages above have already been sent
        ' by then. The supervisor is pointed to Mail Settings, and other users to their own
        ' employee record.
        If ls_CustomerContact = "" And (ls_To1 <> "" Or ls_To2 <> "") Then
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Warning!", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Your email address is blank in the Employee screen and therefore cannot send email.'); </script>")
                Exit Sub
            Else
                ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Warning!", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','Please specify an Outgoing Email Address in Mail Settings.'); </script>")
                Exit Sub
            End If
        End If
        ' Each group gets one email with all its addresses in the To field and a fixed subject.
        ' The status text returned by gf_SendEmail is not used here.
        If ls_To1 <> "" Then
            Dim ls_Body3 As String
            ls_Body3 = "The following task(s) were Updated."
            ls_Body3 &= "Here are the details of the task(s):" + vbCrLf + vbCrLf
            ls_Body3 += ls_Body

            gf_SendEmail(ls_To1, "", "", ls_CustomerContact, "Web Suite Tasks", ls_Body3)
        End If

        If ls_To2 <> "" Then
            Dim ls_Body4 As String
            ls_Body4 = "The following task(s)were completed. "
            ls_Body4 &= "Here are the details of the task(s):" + vbCrLf + vbCrLf

            ls_Body4 += ls_Body2
            gf_SendEmail(ls_To2, "", "", ls_CustomerContact, "Web Suite Tasks", ls_Body4)
        End If
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUpdate.Click
        fp_UpdateAllocation()
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        fp_New()
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_SaveAllocation()
    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        fp_DeleteAllocation()
    End Sub
    ''' <summary>
    ''' Rebuilds the session lists of employees and items when the project changes.
    ''' Session("UseProjectCtrl") records whether gf_GetProjectCtrlItems returned any text for this
    ''' project, and Save is enabled only when ViewState("AllowAddNew") is True.
    ''' </summary>
    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtProject.TextChanged
        Dim lo_ADO As AJAXEngine.GetDataTables = Nothing

        Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
        ' A "JET" provider is queried as Access, and any other provider as SQL.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            lo_ADO = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
        Else
            lo_ADO = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
        End If

        lo_ADO.CurrentProjectID = txtProject.Text.Trim
        If gf_GetProjectCtrlItems(1, txtProject.Text.Trim, CType(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
            lo_ADO.ProjectControl = True
            Session("UseProjectCtrl") = True
        Else
            lo_ADO.ProjectControl = False
            Session("UseProjectCtrl") = False
        End If

        lo_ADO.GetAllEmployeeData = True


        If Me.ViewState("AllowAddNew") = True Then
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If

        Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()

        ' Items for a non-supervisor are filtered by the logged-in user and the employee-control
        ' setting. The supervisor's call sets no user filter.
        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lo_ADO.CurrentProjectID = txtProject.Text.Trim
            lo_ADO.CurrentUserLoggedIn = Session("gs_UserID").ToString
            lo_ADO.SkipEmployeeControl = CBool(Session("Allocate_EmployeeControl"))

            Session("ProjCtrl2Act") = lo_ADO.GetDataTable(BQWS_TableName.Items, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, , 999)
        Else
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            Session("ProjCtrl2Act") = lo_ADO.GetDataTable(BQWS_TableName.Items, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, , 999)
        End If
        txtEmployee.Focus()
    End Sub
    ''' <summary>
    ''' Reloads project and item lists only when the view-by list shows the employee label. In any
    ''' other view, changing the employee reloads nothing.
    ''' </summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmployee.TextChanged
        Dim lo_ADO As AJAXEngine.GetDataTables = Nothing

        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            If Session("gs_DataProvider").ToUpper = "JET" Then
                lo_ADO = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
            Else
                lo_ADO = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
            End If

            ' ProjectFieldNames is an SQL expression that joins each project's ID and name with "
            ' |. ".
            lo_ADO.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            lo_ADO.CurrentEmployeeID = txtEmployee.Text.Trim

            lo_ADO.SkipEmployeeControl = CBool(Session("Allocate_EmployeeControl"))
            lo_ADO.GetAllEmployeeData = True
            lo_ADO.CurrentUserLoggedIn = Session("gs_UserID").ToString

            If Me.ViewState("AllowAddNew") = True Then
                lnkSave.Enabled = True
            Else
                lnkSave.Enabled = False
            End If
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()

            ' A non-supervisor gets projects from ControlProject, limited by the employee-control
            ' and view-all-projects settings. The supervisor gets every active project.
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lo_ADO.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                lo_ADO.CurrentEmployeeID = txtEmployee.Text.Trim
                lo_ADO.CurrentUserLoggedIn = Session("gs_UserID").ToString

                lo_ADO.SkipEmployeeControl = CBool(Session("Allocate_EmployeeControl"))
                lo_ADO.RestrictToManager = CBool(Session("Allocate_AllowViewAllProjects"))
                Session("ProjCtrl2Proj") = lo_ADO.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, , 999)
            Else
                Session("ProjCtrl2Proj") = lo_ADO.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, , 999)
            End If
            lo_ADO.CurrentProjectID = txtEmployee.Text.Trim

            ' For the item list, a non-supervisor's own user ID is set as CurrentProjectID,
            ' replacing the employee text set just above. Employee control is not skipped when the
            ' setting is the string "False", and is always skipped for the supervisor.
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lo_ADO.CurrentProjectID = Session("gs_UserID").ToString
                If Session("Allocate_EmployeeControl") = "False" Then
                    lo_ADO.SkipEmployeeControl = False
                End If
            Else
                lo_ADO.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = lo_ADO.GetDataTable(BQWS_TableName.Items, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, , 999)
        End If
    End Sub
    Protected Sub gridEmpControlData_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmpControlData.SortCommand
        fp_Sort(e)
    End Sub
    ''' <summary>
    ''' Clicking the same column again flips between ASC and DESC, and a new column starts
    ''' ascending. Example: clicking Name, Name, then Date stores "Name ASC", "Name DESC", then
    ''' "Date ASC" in ViewState("orderby").
    ''' </summary>
    Private Sub fp_Sort(ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        If ViewState("fs_LastSortField") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder") = "ASC" Then
                ViewState("orderby") = (e.SortExpression.ToString & " DESC")
                ViewState("fs_LastSortOrder") = "DESC"
            Else
                ViewState("orderby") = (e.SortExpression.ToString & " ASC")
                ViewState("fs_LastSortOrder") = "ASC"
            End If
        Else
            ViewState("orderby") = (e.SortExpression.ToString & " ASC")
            ViewState("fs_LastSortField") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder") = "ASC"
        End If
    End Sub

#Region " Web Form Designer Generated Code "

#End Region

End Class
End Namespace
