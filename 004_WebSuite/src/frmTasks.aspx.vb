Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports TimeLockRegLic
Imports System.Web.Services
Imports WebSuite.AJAXEngine
Imports WebSuite.BQENUMS
Partial Class ToDo_frmTasks

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Task data object used for inserts and updates. fp_UpdateTask creates it on first use in a
    ''' request and picks the SQL or Access database type from gs_DataProvider. A new page instance
    ''' serves each request, so this object is not carried between postbacks.
    ''' </summary>
    Dim obj As BQWS_ToDoLists.ToDoLists
    ''' <summary>
    ''' Default record limit. Every load replaces it with the MAX_RECORDS setting, falling back to
    ''' the session MaximumRecords value. fp_BindGrid passes it to gf_GetDataTable when it fetches
    ''' grid rows.
    ''' </summary>
    Dim fs_MaxRecords As Integer = 15
    ''' <summary>
    ''' Holds the rows that fp_BindGrid last bound to gridToDoLists in the current request.
    ''' </summary>
    Dim f_TodoListDt As DataTable = Nothing

    ''' <summary>
    ''' Every request first checks the session and the To-Do module permission, and ends the
    ''' response if either fails. Only the first GET builds the lists, security flags and grid.
    ''' Later postbacks rely on the event handlers and on values kept in Session and ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles Me.Load
        ' Login stores the session ID under Session("ID"). If that value does not match the
        ' current SessionID, the session is treated as expired and Response.End stops the page, so
        ' no handler or data code below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Security check begin
        If HttpContext.Current.Session("MainSecurity_ToDoTask") = False Then
            ' Users without the To-Do module right get only the permission message. Response.End
            ' again stops all later processing for this request.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        'Security check end.

        gp_AddGlobalClientVar(Me.Page)
        ' Read on every request, postbacks included, so grid paging and sorting use the current
        ' limit.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        If Not Page.IsPostBack() Then
            'Remove the session variable of Employee/Project drop down data 
            'This is done so that on page load the data is rebind with current data
            Session("TasksEmployeeTableAJAX") = Nothing
            ' fp_PopulateCombos rebuilds its tables only when one of its cached keys is Nothing.
            ' Clearing these keys makes it reload the employee, project, activity and assigned-to
            ' lists from the database on this first load.
            Session("TasksProjectTableAJAX") = Nothing
            Session("TasksActivityTableAJAX") = Nothing
            Session("TasksEmployeeTableAJAX_NOECPC") = Nothing
            Session("TasksProjectTableAJAX_NOECPC") = Nothing
            Session("TasksActivityTableAJAX_NOECPC") = Nothing
            ' Order matters. fp_ImplementToDoSecurities reads the session flags that
            ' fp_GetToDoSecurity has just written. fp_GetTimeEntrySecurity then resets
            ' giTE_SkipEmployeeControl to its default, and fp_PopulateCombos writes it once more
            ' when it rebuilds the cleared caches, so that last write normally decides the value.
            fp_GetToDoSecurity()
            fp_ImplementToDoSecurities()
            fp_GetTimeEntrySecurity()
            ' The client date format comes from the server culture. For a pattern such as
            ' "M/d/yyyy" the two steps give "m/d/yyyy" and then "m/d/yy", which is stored in the
            ' hidden field for client script.
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            ' The view-by list must be bound first. fp_PopulateCombos reads its SelectedIndex,
            ' fp_GetToDoSettings selects the user's saved value from its items, and
            ' fp_FillModuleData and the grid load read the final selection. fp_PopulateCombos runs
            ' before the saved value is applied, so on first load it sees index 4 (General).
            fp_FillViewByDD()
            fp_PopulateCombos()
            fp_SetCustomLabels()
            fp_GetToDoSettings()

            fp_FillModuleData()
            ' The view-by key becomes the module ID for the grid, for example "3" for the project
            ' entry. The key is ignored when the query string names a particular linked record.
            Dim vEntryType As Integer = ddViewBy.SelectedItem.Value
            fp_getDetailsInGrid(vEntryType)
            ' The page opens in grid view. "Hide Edit Panel" hides the form and its links, and
            ' "First Load" also hides the time-entry section and the Clone link.
            HideControls("Hide Edit Panel")
            HideControls("First Load")

        End If
        'Below code is added as of when task is moved from the 
        'top task list into that task to fix issue
        'that this function was being fired twice
        If Request(postEventSourceID) IsNot Nothing AndAlso Request(postEventSourceID).StartsWith("txtSelectExisting") Then
            ' Runs on any request whose postback source ID starts with txtSelectExisting. The form
            ' is filled in existing mode from the task whose ID client script left in
            ' hdnCloneFromGuid: its dates, percent, reminder and completion date are blanked, and
            ' the current linked record is kept. The hidden task ID is then set to the empty GUID,
            ' so the next save does not target the copied task.
            fp_PopulateFormFields(True, hdnCloneFromGuid.Value, True)
            hdnIsExistingTaskGUID.Value = Guid.Empty.ToString()
        End If
    End Sub

    ''' <summary>
    ''' The title becomes the entry type's custom label plus " Tasks". The String argument is
    ''' compared numerically, so "3" gives the project label, e.g. "Project Tasks" when that label
    ''' reads "Project". Any other value, "17" included, leaves the title unchanged.
    ''' </summary>
    Private Sub fp_SetFormTitleCustomlabels(ByVal pEntrytype As String)
        If pEntrytype = 2 Then
            Me.Title = CStr(Session("Client_CustomLabel") & " Tasks")
        ElseIf pEntrytype = 0 Then
            Me.Title = CStr(Session("gs_Employee_CusLabels_0") & " Tasks")
        ElseIf pEntrytype = 1 Then
            Me.Title = CStr(Session("VNDRCustonLabel") & " Tasks")
        ElseIf pEntrytype = 3 Then
            Me.Title = CStr(Session("gs_Project_CusLabels_0") & " Tasks")
        End If
    End Sub

    ''' <summary>
    ''' Starts with every To-Do permission granted, then reads the user's security string for this
    ''' module and turns its first five positions into flags. The flags revoke rights only when
    ''' security is on and the user is not SUPERVISOR. fp_ImplementToDoSecurities applies the result
    ''' to the page.
    ''' </summary>
    Private Sub fp_GetToDoSecurity()
        'Purpose: Get ToDo Security settings
        Dim i As Short
        Dim j As Short

        ' Five flags, indexes 0 to 4. Each is preset to 1, so a position that is missing or
        ' unreadable counts as allowed.
        Dim vbyaSec(4) As Byte
        Dim vs_Settings As String
        Session("giToDo_AllowRead") = True
        Session("giToDo_AllowAddNew") = True
        Session("giToDo_AllowUpdate") = True
        Session("giToDo_AllowDelete") = True
        Session("giToDo_AllowRUDForAllEmpData") = True
        Session("PCAllowViewAllProjects") = True

        For i = 0 To 4
            vbyaSec(i) = CByte("1")
        Next


        vs_Settings = gf_GetSecuritySettings(55 _
                                            , Session("gs_UserID") _
                                            , Session("cnGlobal") _
                                            , True _
                                            , False)

        ' Empty fields between separators are read as allowed. Matches do not overlap, so one
        ' Replace pass cannot fill neighbouring gaps: "1|||0" becomes "1|1||0" after the first
        ' pass and "1|1|1|0" after the second. That is why the Replace is repeated.
        vs_Settings = vs_Settings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Values are taken as single characters at even positions. "1|0|1|1|0" yields flags
        ' 1,0,1,1,0 from indexes 0,2,4,6,8. A character that CByte cannot convert keeps its
        ' default. A sixth or later value lands past index 4 and throws. Both exceptions are
        ' swallowed.
        For i = 0 To Len(Trim(vs_Settings)) - 1 Step 2
            j = i \ 2
            Try
                vbyaSec(j) = CByte(vs_Settings.Substring(i, 1))
            Catch
            End Try
        Next

        ' When security is off, or the user is SUPERVISOR, every flag stays True. Otherwise each
        ' flag equal to 0 revokes its right.
        If Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If vbyaSec(0) = 0 Then
                Session("giToDo_AllowRead") = False
            End If

            If vbyaSec(1) = 0 Then
                Session("giToDo_AllowAddNew") = False
            End If

            If vbyaSec(2) = 0 Then
                Session("giToDo_AllowUpdate") = False
            End If
            If vbyaSec(3) = 0 Then
                Session("giToDo_AllowDelete") = False
            End If

            ' Flag 4 decides whether the user works with all tasks. When it is False, the grid,
            ' the existing-task list, update and delete are limited to tasks the user owns or is
            ' assigned.
            If vbyaSec(4) = 0 Then
                Session("giToDo_AllowRUDForAllEmpData") = False
            End If

            ' The project-control view-all right is looked up only on this path. Otherwise it
            ' keeps the True set above.
            Session("PCAllowViewAllProjects") = gf_GetSingleSecuritySetting(SecurityModuleID.ProjectControl, 4)
        End If

    End Sub

    ''' <summary>
    ''' Sets the time-entry permissions this page uses, all True except ApplyPConEC. For a secured
    ''' user who is not SUPERVISOR, it replaces them with that user's time-entry settings. Page_Load
    ''' calls it after fp_ImplementToDoSecurities, so its default overwrites the
    ''' skip-employee-control value that method sets for SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetTimeEntrySecurity()

        'Default Securities

        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("giTERUDNUrTEs") = True
        Session("giTE_SkipEmployeeControl") = True
        Session("giTE_ApplyPConEC") = False

        If Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            Session("gi_TEAllow_RUD_EmpMNGR") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 18)
            Session("giTERUDNUrTEs") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 4)
            Session("giTE_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22)
            Session("giTE_ApplyPConEC") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 34)
        End If

    End Sub

    Private Sub fp_ImplementToDoSecurities()
        'Purpose: Implement ToDo Security settings

        If Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper = "SUPERVISOR" Then

            ' For SUPERVISOR with security on, all To-Do rights are granted again. The BAS and
            ' LITE product flavors always skip employee control; other flavors take time-entry
            ' setting 22.
            If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22)
            End If

            Session("giToDo_AllowRead") = True
            Session("giToDo_AllowAddNew") = True
            Session("giToDo_AllowUpdate") = True
            Session("giToDo_AllowDelete") = True
            Session("giToDo_AllowRUDForAllEmpData") = True

        End If
        ' Without the read right, Response.End stops the request here, so none of the control
        ' changes below reach the browser.
        If Session("giToDo_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Without the add right, New and Clone are disabled and the hidden field passes "False" to
        ' client script. lnkUpdate is disabled only while its tooltip reads "Save New Task", which
        ' fp_NewTask sets. On an existing task the tooltip reads "Update Existing Task", and
        ' saving stays governed by the update right.
        If Session("giToDo_AllowAddNew") = False Then
            lnkNew.Enabled = False
            lnkClone.Enabled = False
            hdnToDoAllowAddNew.Value = "False"
            If lnkUpdate.ToolTip = "Save New Task" Then
                lnkUpdate.Enabled = False
            Else
                lnkUpdate.Enabled = True
            End If

        Else
            hdnToDoAllowAddNew.Value = "True"
        End If

        If Session("giToDo_AllowUpdate") = False Then
            If Session("ToDoMode") = "New" Then
                If Session("giToDo_AllowAddNew") = True Then
                    txtCompletePercent.ReadOnly = False
                    lnkUpdate.Enabled = True
                Else
                    txtCompletePercent.ReadOnly = True
                    lnkUpdate.Enabled = False
                End If

            Else
                txtCompletePercent.ReadOnly = True
                lnkUpdate.Enabled = False
            End If
        End If


        ' Leaves the flag as a plain True or False. fp_BindGrid, fp_GetExistingTasks,
        ' fp_UpdateTask and fp_DeleteTask read it to limit a user to tasks they own or are
        ' assigned.
        If Session("giToDo_AllowRUDForAllEmpData") = False Then
            'Read, Update and Delete permission on Task not permitted to user
            Session("giToDo_AllowRUDForAllEmpData") = False

        Else
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If

    End Sub

    ''' <summary>
    ''' Switches the page between grid view and edit view. The panel and grid are hidden with the
    ''' CSS display style rather than Visible, so both are still rendered to the browser; toolbar
    ''' links use Visible. The mode is matched after trimming and upper-casing, and any other text
    ''' changes nothing.
    ''' </summary>
    Private Sub HideControls(Optional ByVal pMode As String = "Hide Grid")

        ' Purpose           :   This sub-routine sets the visibility of the controls on this form
        ' if pMode = "Hide Grid" then all controls related to the grid are made invisible. 
        ' if pMode = "Hide Edit Panel" then all controls related to the edit panel are made invisible

        Select Case pMode.Trim.ToUpper

            ' The Case labels go through the same Trim and ToUpper, so "hide edit panel" matches
            ' as well.
            Case "Hide Edit Panel".Trim.ToUpper

                PnlNewTask.Style.Add("display", "none")
                PnlNewTask.Style.Add("display", "none")
                gridToDoLists.Style.Add("display", "block")

                lnkMakeTE.Visible = False
                lnkClone.Visible = False
                lnkUpdate.Visible = False
                lnkReturn.Visible = False
                chkActiveOnly.Visible = True
                lnkExportToExcel.Visible = True

                ' EntryType in ViewState means the page was opened for one linked record through
                ' the query string. The view-by and task-of controls are hidden because the list
                ' is fixed to that record.
                If Not Me.ViewState("EntryType") Is Nothing Then
                    ddViewBy.Visible = False
                    lblViewBy.Visible = False
                    lblTaskOf.Visible = False
                    txtTaskOf.Visible = False
                    imgTaskOf.Visible = False
                Else
                    ddViewBy.Visible = True
                    lblViewBy.Visible = True
                    lblTaskOf.Visible = True
                    txtTaskOf.Visible = True
                    imgTaskOf.Visible = True
                End If

            Case "Hide Grid".Trim.ToUpper

                PnlNewTask.Style.Add("display", "block")
                PnlNewTask.Style.Add("display", "block")
                gridToDoLists.Style.Add("display", "none")

                chkActiveOnly.Visible = False
                txtMsg.Style.Add("display", "none")

                ' Clone is offered only for a task being edited. Any other mode leaves the link as
                ' it was.
                If Session("ToDoMode") = "New" Then
                    lnkClone.Visible = False
                ElseIf Session("ToDoMode") = "Edit" Then
                    lnkClone.Visible = True
                End If
                If Not Me.ViewState("EntryType") Is Nothing Then
                    ddViewBy.Visible = False
                    lblViewBy.Visible = False
                    lblTaskOf.Visible = False
                    txtTaskOf.Visible = False
                    imgTaskOf.Visible = False
                Else
                    ddViewBy.Visible = True
                    lblViewBy.Visible = True
                    lblTaskOf.Visible = True
                    txtTaskOf.Visible = True
                    imgTaskOf.Visible = True
                End If
                ' Hide Records appropriately if view by is set to general
                If ddViewBy.SelectedItem.Text = "General" Then
                    lblTaskOf.Visible = False
                    txtTaskOf.Visible = False
                    imgTaskOf.Visible = False
                End If
                lnkUpdate.Visible = True
                lnkReturn.Visible = True
                lnkMakeTE.Visible = True
                lnkExportToExcel.Visible = False

            ' Hides only the time-entry section and Clone. Callers pair it with "Hide Edit Panel".
            Case "First Load".Trim.ToUpper

                divTimeEntry.Style.Add("display", "none")
                lnkClone.Visible = False

        End Select
    End Sub

    Private Sub fp_UpdateTask()
        Dim l_Status As Boolean
        Dim l_RetVal As String

        If txtSubject.Text.Trim = "" Then
            Alert.Show("Description is a required field", "", False, "", Me.Page.Title)
            txtSubject.Focus()
            Exit Sub
        End If
        If txtAssignedTo.Text.Trim = "" Then
            Alert.Show("Assigned To is a required field", "", False, "", Me.Page.Title)
            txtAssignedTo.Focus()
            Exit Sub
        End If
        If cmbPriority.Text.Trim = "" Then
            Alert.Show("Priority is a required field", "", False, "", Me.Page.Title)
            cmbPriority.Focus()
            Exit Sub
        End If

        If cmbStatus.Text.Trim = "" Then
            Alert.Show("Status is a required field", "", False, "", Me.Page.Title)
            cmbStatus.Focus()
            Exit Sub
        End If

        Try
            ' Any provider other than "SQL" uses the Access database type.
            If obj Is Nothing Then
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    obj = New BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.SQL)
                Else
                    obj = New BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.MSAccess)
                End If
            End If

            ' A page fixed to one linked record saves with that record's entry type. Otherwise the
            ' view-by selection decides, e.g. "17" for General.
            If Not Me.ViewState("EntryType") Is Nothing Then
                obj.EntryType = CInt(Me.ViewState("EntryType"))
            Else
                obj.EntryType = ddViewBy.SelectedItem.Value
            End If
            If txtTaskOf.Text = "" Then
                obj.LinkedRecordID = ""
            Else
                obj.LinkedRecordID = txtTaskOf.Text.Trim
            End If
            obj.Subject = txtSubject.Text
            ' An empty date box stores Nothing. Non-empty text is parsed by CDate under the
            ' current culture, and text it cannot read throws into the Catch below.
            If dtpStartDate.Text = "" Then
                obj.StartDate = Nothing
            Else
                obj.StartDate = CDate(dtpStartDate.Text)
            End If

            If dtpEndDate.Text = "" Then
                obj.EndDate = Nothing
            Else
                obj.EndDate = CDate(dtpEndDate.Text)
            End If
            ' fp_PopulateCombos binds the priority combo with values 0, 1 and 2 for High, Medium
            ' and Low.
            obj.Priority = CShort(cmbPriority.SelectedValue)
            obj.Status = cmbStatus.Text
            ' IIf evaluates both branches. A blank box stores 0; otherwise the text is converted
            ' on assignment, so "50" stores 50 and non-numeric text throws into the Catch.
            obj.PercentComplete = IIf(txtCompletePercent.Text.Trim = "", 0, txtCompletePercent.Text)

            If dtpRemindOn.Text = "" Then
                obj.RemindOn = Nothing
            Else
                obj.RemindOn = CDate(dtpRemindOn.Text)
            End If

            ' OwnerID is set to the current user before both an insert and an update.
            obj.OwnerID = Session("gs_UserID").ToString
            obj.Notes = txtMemo.Text

            If dtpDateCompleted.Text = "" Then
                obj.DateCompleted = Nothing
            Else
                obj.DateCompleted = CDate(dtpDateCompleted.Text)
            End If

            obj.AssignedTo = txtAssignedTo.Text

            ' The timestamp is the current time converted to UTC in ISO form. For Access it is
            ' wrapped in # signs, the Access date-literal delimiter.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                obj.LastUpdated = gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            Else
                obj.LastUpdated = "#" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "#"
            End If

            l_Status = True
            l_RetVal = ""

            If obj.CheckExisting(hdnIsExistingTaskGUID.Value) = False Then
                hdnIsExistingTaskGUID.Value = Guid.NewGuid.ToString
                l_Status = obj.InsertNewEntry(hdnIsExistingTaskGUID.Value)
                If l_Status = False Then
                    hdnIsExistingTaskGUID.Value = Guid.Empty.ToString
                Else
                    fp_SendNotificationsAndEmails()
                    l_RetVal = "Entry saved successfully."
                End If
                Session("ToDoMode") = "Edit"
            Else
                ' An update needs the update right. A user limited to their own data also needs a
                ' task they own or are assigned, as checked by fp_IsOwnTask. On refusal the method
                ' returns early, and lnkUpdate_Click still shows the edit panel.
                If Session("giToDo_AllowUpdate") = False _
                OrElse (Session("giToDo_AllowRUDForAllEmpData") = False AndAlso Not fp_IsOwnTask(hdnIsExistingTaskGUID.Value)) Then
                    Alert.Show("You do not have permission to update the entry.", "", False, "", Me.Page.Title)
                    Exit Sub
                End If
                l_Status = obj.SaveRecord(hdnIsExistingTaskGUID.Value)
                If l_Status = True Then l_RetVal = "Entry updated successfully."
            End If

            ' l_RetVal holds the insert or update message passed to gf_DisplayUpdateAddMessage.
            ' The type and key identify the script block, so registering it again in the same
            ' request has no further effect.
            If l_Status = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), _
                        "Confirmation Message", _
                        "<script language=Javascript> gf_DisplayUpdateAddMessage('" & l_RetVal & "','MID'); </script>")


            Else
                Alert.Show("The entry could not be saved.", "", False, "", Me.Page.Title)
            End If

            ' Leaves the form on screen after any outcome, success or failure.
            HideControls("Hide Grid")
        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        End Try

    End Sub

    Private Sub fp_SendNotificationsAndEmails()
        ' Send notifications
        Dim vb_RetVal As Boolean
        Dim vs_Entries(0) As String
        vs_Entries(0) = txtAssignedTo.Text.Trim
        Try
            vb_RetVal = gf_SendNotification(Me.Page, vs_Entries, Session("gs_UserID"), "TODO ASSIGNED", Session("cnGlobal"), txtSubject.Text.Trim, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the edit form for a new task. Text boxes are cleared, the start, end and time-entry
    ''' dates are set to today, and the combos are rebuilt at Medium and Active. The task ID becomes
    ''' the empty GUID, so CheckExisting in fp_UpdateTask receives no real task ID. Clearing
    ''' EntryType and LinkedRecordID from ViewState makes the save use the view-by selection and
    ''' lets HideControls show the view-by controls again.
    ''' </summary>
    Private Sub fp_NewTask()

        txtSubject.Text = ""
        txtAssignedTo.Text = ""
        txtCompletePercent.Text = ""
        txtMemo.Text = ""
        dtpStartDate.Text = Now.Date
        dtpEndDate.Text = Now.Date
        txtDateTE.Text = Now.Date
        dtpDateCompleted.Text = ""
        dtpRemindOn.Text = ""
        lnkUpdate.ToolTip = "Save New Task"
        fp_PopulateCombos()
        ' This id is going to be posted in db for new task , so need to send empty guid
        hdnIsExistingTaskGUID.Value = Guid.Empty.ToString
        Me.ViewState("EntryType") = Nothing
        Me.ViewState("LinkedRecordID") = Nothing
    End Sub

    Private Sub fp_FillViewByDD()

        Dim data As New System.Collections.Generic.Dictionary(Of String, String)
        data.Add("3", Session("gs_Project_CusLabels_0"))
        data.Add("2", Session("Client_CustomLabel"))
        data.Add("0", Session("gs_Employee_CusLabels_0"))
        data.Add("1", Session("VNDRCustonLabel"))
        data.Add("17", "General")

        ddViewBy.DataSource = data
        ddViewBy.DataValueField = "Key"
        ddViewBy.DataTextField = "Value"
        ddViewBy.DataBind()
        ' Index 4 is the fifth entry added, General. It stays selected unless fp_GetToDoSettings
        ' applies a saved value.
        ddViewBy.SelectedIndex = 4

    End Sub

    ''' <summary>
    ''' Binds the priority and status combos and selects the given values. When any of four cache
    ''' keys is empty, it rebuilds the session lookup tables used by the autocomplete boxes. It then
    ''' wires the assigned-to picker. Everything sits in one Try with an empty Catch, so an
    ''' exception at any step skips the rest without a message.
    ''' </summary>
    Private Sub fp_PopulateCombos(Optional ByVal pPriority As Integer = 1 _
                                  , Optional ByVal pStatus As String = "Active" _
                                  , Optional ByVal pReadNone As Boolean = False)
        Dim l_DataRow As DataRow
        Dim l_Dt As DataTable
        Dim vs_ComboStringStatus(4) As String
        Dim i As Integer

        Dim j As Integer
        Dim vs_SQLText As String
        Dim vo_DataTables As GetDataTables

        Try
            vs_SQLText = ""

            l_Dt = New DataTable
            l_DataRow = l_Dt.NewRow

            l_Dt.Columns.Add("Name", GetType(String))
            l_Dt.Columns.Add("Value", GetType(Double))
            l_DataRow.Item("Name") = "High"
            l_DataRow.Item("Value") = 0
            l_Dt.Rows.Add(l_DataRow)

            l_DataRow = l_Dt.NewRow
            l_DataRow.Item("Name") = "Medium"
            l_DataRow.Item("Value") = 1
            l_Dt.Rows.Add(l_DataRow)

            l_DataRow = l_Dt.NewRow
            l_DataRow.Item("Name") = "Low"
            l_DataRow.Item("Value") = 2
            l_Dt.Rows.Add(l_DataRow)

            cmbPriority.DataSource = l_Dt
            Me.ViewState("priorityDataTable") = l_Dt
            cmbPriority.DataBind()

            ' The defaults select Medium (1). fp_PopulateFormFields passes the loaded task's
            ' values, so a rebind keeps them.
            cmbPriority.SelectedValue = pPriority

            vs_ComboStringStatus(0) = "Active"
            vs_ComboStringStatus(1) = "Inactive"
            vs_ComboStringStatus(2) = "Hold"
            vs_ComboStringStatus(3) = "Complete"
            vs_ComboStringStatus(4) = "Incomplete"


            cmbStatus.DataSource = vs_ComboStringStatus
            cmbStatus.DataBind()

            ' The value must be one of the five statuses. For any other value the setter throws,
            ' and the cache rebuild and picker wiring below are skipped.
            cmbStatus.SelectedValue = pStatus

            'Following code is used to avoid page load as data in this data table is required
            'to get the data from employee Activities
            If Session("TasksEmployeeTableAJAX") Is Nothing _
            Or Session("TasksProjectTableAJAX") Is Nothing _
            Or Session("TasksActivityTableAJAX") Is Nothing _
            Or Session("TasksEmployeeTableAJAX_NOECPC") Is Nothing Then

                ' Here the provider test is for "JET", which selects Access; every other provider
                ' uses SQL.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    vo_DataTables = New GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    vo_DataTables = New GetDataTables(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.SQL)
                End If
                ' The indexes follow the order in which fp_FillViewByDD adds items. Index 0 passes
                ' txtTaskOf as the current employee ID, index 2 passes it as the current project
                ' ID, and any other index passes neither. On first load this runs while General
                ' (index 4) is still selected.
                If Me.ddViewBy.SelectedIndex = 0 Then
                    vo_DataTables.CurrentEmployeeID = txtTaskOf.Text
                ElseIf Me.ddViewBy.SelectedIndex = 2 Then
                    vo_DataTables.CurrentProjectID = txtTaskOf.Text
                End If

                vo_DataTables.CurrentUserLoggedIn = Session("gs_UserID") ' Used in EC/PC Security
                vo_DataTables.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                ' Without a session limit, these tables are capped at 10000 rows.
                If Not Session("MaximumRecords") Is Nothing Then
                    vo_DataTables.MaximumRecords = Session("MaximumRecords")
                Else
                    vo_DataTables.MaximumRecords = 10000
                End If

                vo_DataTables.ProjectControl = Session("UseProjectCtrl")
                ' Also rewrites the session skip-employee-control flag, so after a cache rebuild
                ' this value replaces what the security methods stored.
                If gs_ProdFlavor = "BAS" OrElse gs_ProdFlavor = "LITE" Then
                    vo_DataTables.SkipEmployeeControl = True
                    Session("giTE_SkipEmployeeControl") = True
                Else
                    Session("giTE_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22)
                    vo_DataTables.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))
                End If

                ' IMPORTANT: The project data here is used in the Employee Activites dropdown. Let's be sure this dropdown remains set to the correct data,
                ' as we're setting it here to defaults which, all match the time entry defaults...
                Session("TasksEmployeeTableAJAX") = vo_DataTables.GetDataTable(BQWS_TableName.EmpVen, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "", 999)
                ' The onkeyup handlers in Page_PreRender pass these session keys to
                ' Proj_Engine.aspx for the employee, project and activity boxes of the time-entry
                ' section. Both places must use the same names.
                Session("TasksProjectTableAJAX") = vo_DataTables.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "", 999)
                Session("TasksActivityTableAJAX") = vo_DataTables.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "", 999)


                j = 29
                i = 0

                ' Builds the assigned-to list. Each row's ID reads "employeeID |. first |. last |.
                ' label", e.g. "E01 |. First |. Last |. Employee". SQL joins with + and needs
                ' coalesce for a null last name; Access joins with &, which treats Null as empty.
                ' Apostrophes in the label are doubled to keep the string literal valid.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    vs_SQLText = "SELECT  EmployeeID AS ProjectID, EmployeeID +  ' |. ' +  EmpFName + ' |. ' +   coalesce(EmpLName,'') + ' |. ' +  '" _
                               & Replace(Session("gs_Employee_CusLabels_0") & "", "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"
                Else
                    vs_SQLText = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" &  EmpFName & "" |. "" &   EmpLName & "" |. "" &  '" _
                               & Replace(Session("gs_Employee_CusLabels_0") & "", "'", "''") & "' AS  ID,IsSub, 0 AS IsGroup"
                End If
                vs_SQLText = vs_SQLText + " FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"

                ' This table comes from plain SQL rather than GetDataTables, so the user,
                ' project-control and skip-employee-control settings above do not filter it. Only
                ' rows whose IsSub is null or 0 are included. The txtAssignedTo autocomplete reads
                ' it.
                Session("TasksEmployeeTableAJAX_NOECPC") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), vs_SQLText, 1, 10, CInt(Session("MaximumRecords")), True)
            End If

            j = 2
            i = 1
            ' The full-list picker for txtAssignedTo is attached on every call, with fixed
            ' arguments txtBx=2 and ReqObj=1 and with the supervisor shown.
            imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & j & _
                         "&ReqObj=" & i & "&reqtextbxName=txtAssignedTo&flts=False&ShowSupervisor=True" & "','divFullList','txtAssignedTo');")

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads the records a task can be linked to for the current view-by entry type into
    ''' Session("SelectedModule_DT"), which the txtTaskOf autocomplete reads. It also points the
    ''' imgTaskOf full-list picker at the same type. Each list row's ID follows "code |. fields |.
    ''' label", built with + and coalesce for SQL or &amp; for Access.
    ''' </summary>
    Private Sub fp_FillModuleData()

        ' Purpose : This subroutine will fill the module specific data as per
        ' ddl value

        Dim vs_RetValue As String = ""
        Dim vs_AjaxScriptTxtThresholdLevel As Integer
        Dim vs_AjaxScriptObjReq As Integer

        Try
            ' The String value is compared with Integer cases, so "2" matches Case 2.
            Select Case ddViewBy.SelectedItem.Value

                ' General tasks have no linked record. No list is loaded, the picker is not
                ' rewired, and SelectedModule_DT keeps any earlier list.
                Case 17
                    Exit Sub
                Case 2
                    vs_AjaxScriptTxtThresholdLevel = 29
                    vs_AjaxScriptObjReq = 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vs_RetValue = "SELECT ClientID AS ProjectID,ClientID + ' |. '  +  coalesce(ClientLName,'') + ' |. '  +   coalesce(ClientFName,'')  + ' |. ' + coalesce(ClientCompany,'') + ' |. ' +  '" _
                             & Replace(Session("Client_CustomLabel") & "", "'", "''") & "' AS ID,0 AS IsGroup"
                    Else

                        vs_RetValue = "SELECT ClientID AS ProjectID,ClientID & "" |. "" & ClientLName & "" |. "" &   ClientFName  & ""  |. "" & ClientCompany  & ""  |. "" &  '" _
                       & Replace(Session("Client_CustomLabel") & "", "'", "''") & "' AS ID,0 AS IsGroup"
                    End If
                    ' Only active clients are listed.
                    vs_RetValue = vs_RetValue + " FROM Client WHERE Status = 'Active' "
                    Session("SelectedModule_DT") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), vs_RetValue, 1, 10, CInt(Session("MaximumRecords")), True)


                Case 0

                    vs_AjaxScriptTxtThresholdLevel = 29
                    vs_AjaxScriptObjReq = 0
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vs_RetValue = "SELECT  EmployeeID AS ProjectID, EmployeeID +  ' |. ' +  EmpFName + ' |. ' +   coalesce(EmpLName,'') + ' |. ' +  '" _
                                   & Replace(Session("gs_Employee_CusLabels_0") & "", "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"
                    Else
                        vs_RetValue = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" &  EmpFName & "" |. "" &   EmpLName & "" |. "" &  '" _
                                   & Replace(Session("gs_Employee_CusLabels_0") & "", "'", "''") & "' AS  ID,IsSub, 0 AS IsGroup"
                    End If
                    ' Employees are the rows whose IsSub is null or 0.
                    vs_RetValue = vs_RetValue + " FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"
                    Session("SelectedModule_DT") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), vs_RetValue, 1, 10, CInt(Session("MaximumRecords")), True)
                    ' The employee list also replaces the assigned-to table, so txtAssignedTo then
                    ' offers the same rows.
                    Session("TasksEmployeeTableAJAX_NOECPC") = Session("SelectedModule_DT")

                Case 3

                    vs_AjaxScriptTxtThresholdLevel = 29
                    vs_AjaxScriptObjReq = 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vs_RetValue = "SELECT  ProjectID, ProjectID + ' |. ' + ProjectName + ' |. ' +  '" _
                                   & Replace(Session("gs_Project_CusLabels_0") & "", "'", "''") & "' AS ID,0 AS IsGroup"
                    Else
                        vs_RetValue = "SELECT ProjectID,ProjectID & "" |. "" & ProjectName & "" |. "" &  '" _
                                   & Replace(Session("gs_Project_CusLabels_0") & "", "'", "''") & "' AS ID, 0 AS IsGroup"
                    End If
                    ' Projects are listed without a status filter.
                    vs_RetValue = vs_RetValue + " FROM Project"
                    Session("SelectedModule_DT") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), vs_RetValue, 1, 10, CInt(Session("MaximumRecords")), True)

                Case 1
                    vs_AjaxScriptTxtThresholdLevel = 29
                    vs_AjaxScriptObjReq = 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vs_RetValue = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  '" _
                                   & Replace(Session("VNDRCustonLabel") & "", "'", "''") & "' " & " AS ID,IsSub, 0 AS IsGroup"
                    Else
                        vs_RetValue = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName  & "" |. "" &  '" _
                                   & Replace(Session("VNDRCustonLabel") & "", "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"

                    End If
                    ' Vendors are active Employee rows with IsSub = -1, the value Access uses for
                    ' True.
                    vs_RetValue = vs_RetValue + " FROM Employee WHERE Status = 'Active' AND IsSub = -1"
                    Session("SelectedModule_DT") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), vs_RetValue, 1, 10, CInt(Session("MaximumRecords")), True)

            End Select


            ' txtBx is 29 for every type. ReqObj is 1, 0, 3 or 2 for client, employee, project or
            ' vendor, as set in the cases above.
            imgTaskOf.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & vs_AjaxScriptTxtThresholdLevel & _
                       "&ReqObj=" & vs_AjaxScriptObjReq & "&reqtextbxName=txtTaskOf&flts=True" & "','divFullList','txtTaskOf');")

        Catch ex As Exception
            ' Errors from building or running the query are shown as an alert.
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the grid filter. A non-empty pParticularLinkedRecordID in the query string fixes the
    ''' page to that record. The record and the EntryType parameter are stored in ViewState, which
    ''' HideControls and the paging and active-only handlers test, and the title uses the type's
    ''' label. Otherwise a view-by choice saved in ViewState("f_ModuleID") takes precedence over
    ''' pModuleID. Exceptions are swallowed and the grid stays unbound.
    ''' </summary>
    Private Sub fp_getDetailsInGrid(Optional ByVal pModuleID As enTables = enTables.All)
        Try

            If Request.QueryString("pParticularLinkedRecordID") IsNot Nothing _
            AndAlso Request.QueryString("pParticularLinkedRecordID") <> "" Then
                Dim pParticularLinkedRecordID As String = Request.QueryString("pParticularLinkedRecordID").ToString
                Dim vEntryType As String = Request.QueryString("EntryType").ToString
                Me.ViewState("LinkedRecordID") = pParticularLinkedRecordID
                Me.ViewState("EntryType") = vEntryType
                fp_SetFormTitleCustomlabels(vEntryType)
                fp_BindGrid(False, "", vEntryType, pParticularLinkedRecordID)
            Else
                If (Not Me.ViewState("f_ModuleID") Is Nothing) Then
                    fp_BindGrid(False, , Me.ViewState("f_ModuleID"))
                Else
                    fp_BindGrid(False, , pModuleID)
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub fp_BindGrid(Optional ByVal pbSchemaOnly As Boolean = False _
                            , Optional ByVal pToDoID As String = "" _
                            , Optional ByVal pModuleID As enTables = enTables.All _
                            , Optional ByVal pParticularLinkedRecordID As String = "" _
                            , Optional ByVal pPageNumber As Integer = 0)

        ' Purpose : This subroutine returns records from ToDoTable

        Dim vs_SelectQ As String

        Dim l_ObjectValue As Object
        Dim l_Dt As DataTable

        Try
            ' The select-existing box lists the tasks of this entry type.
            fp_GetExistingTasks(pModuleID.ToString)
            vs_SelectQ = "SELECT * FROM ToDoTable "

            If pbSchemaOnly = False Then
                ' WHERE 1=1 lets every later filter start with AND.
                vs_SelectQ += " WHERE 1=1 "

                If chkActiveOnly.Checked = True Then
                    vs_SelectQ += " AND Status = 'Active' "
                End If
                ' Users limited to their own data see only tasks they own or are assigned.
                ' Apostrophes in the user ID are doubled.
                If Session("giToDo_AllowRUDForAllEmpData") = False Then
                    vs_SelectQ += " AND (OwnerID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Session("gs_UserID").ToString.Replace("'", "''") & "')"
                End If

                If pToDoID <> "" Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' The GUID literal differs by provider: SQL takes '{id}' and Access takes
                        ' {guid {id}}.
                        vs_SelectQ += " AND ToDoID = '{" & pToDoID.Replace("'", "''") & "}'"
                    Else
                        vs_SelectQ += " AND ToDoID = {guid {" & pToDoID.Replace("'", "''") & "}}"
                    End If
                Else

                    If pParticularLinkedRecordID <> "" Then

                        vs_SelectQ = vs_SelectQ + " AND LinkedRecordID = '" & pParticularLinkedRecordID.Replace("'", "''") & "' "

                    End If

                    If pModuleID <> enTables.All Then
                        ' The enum value is appended as a number, e.g. EntryType = 3 for projects.
                        vs_SelectQ = vs_SelectQ + " AND EntryType = " & pModuleID & " "
                    End If
                End If
            Else
                ' WHERE 1=2 matches nothing, so only the column layout comes back.
                vs_SelectQ += " WHERE 1=2 "
            End If

            ' Saved without ORDER BY. gridToDoLists_SortCommand appends its ORDER BY clause to
            ' this text.
            Session("SelectQuery") = vs_SelectQ
            l_ObjectValue = gf_ExecuteQueryScalar(vs_SelectQ.Replace("SELECT * FROM ToDoTable ", "SELECT COUNT(ToDoID) FROM ToDoTable "), Session("cnGlobal"))
            If l_ObjectValue <> "" Then
                gridToDoLists.VirtualItemCount = CInt(l_ObjectValue)
            Else
                gridToDoLists.VirtualItemCount = 0
            End If

            gridToDoLists.CurrentPageIndex = pPageNumber
            ' Only the rows for pPageNumber are fetched, with fs_MaxRecords as the limit.
            f_TodoListDt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), vs_SelectQ, pPageNumber, 20, fs_MaxRecords, False)
            gridToDoLists.DataSource = f_TodoListDt
            gridToDoLists.DataBind()

            If gridToDoLists.Items.Count > 0 Then
                ' The no-tasks message shows only when the bound page is empty.
                txtMsg.Style.Add("display", "none")
            Else
                txtMsg.Style.Add("display", "block")
            End If

        Catch ex As Exception
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        Finally
            ' A later page stays visible even when empty, so its pager remains usable. An empty
            ' first page hides the grid.
            If gridToDoLists.Items.Count > 0 Or Not pPageNumber = 0 Then
                gridToDoLists.Visible = True
            Else
                gridToDoLists.Visible = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every PreRender, after all event handlers. Sets the help topic for the view shown,
    ''' the time-entry actions, field limits and client validation handlers, and resets the
    ''' select-existing box to its hint.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Purpose   : This sub-routine sets the client side attributes of the controls

        If gridToDoLists.Style("display") = "none" Then
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List_New.htm',false);return false;")
        Else
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List.htm',false);return false;")
        End If
        ' Time entry from a task needs all five time-entry settings. AndAlso stops at the first
        ' one that is False.
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 0) _
          AndAlso gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 3) _
          AndAlso gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 31) _
          AndAlso gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 32) _
          AndAlso gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 33) Then
            ' The result of OpenTEDialog decides whether the postback goes ahead; lnkMakeTE passes
            ' true.
            lnkUpdate.Attributes.Add("Onclick", "javascript:if(OpenTEDialog()==true){return true;}else{return false;}skipWarning=true;")
            lnkMakeTE.Attributes.Add("Onclick", "javascript:if(OpenTEDialog(true)==true){return true;}else{return false;}skipWarning=true;")
        Else
            ' Without those rights, Make Time Entry only shows the not-permitted message and never
            ' posts back, and lnkUpdate keeps a plain postback.
            lnkMakeTE.Attributes.Add("Onclick", "javascript:NotPermittedTE(); return false;")
        End If

        ' Returning false stops lnkPrint from posting back.
        lnkPrint.Attributes.Add("onclick", "javascript:return false;")

        txtSubject.MaxLength = 255

        ' Five characters hold values such as "100.0" or "99.99". PercentageValidation checks the
        ' text on each key release.
        txtCompletePercent.MaxLength = 5
        txtCompletePercent.Attributes.Add("onkeyup", "javascript:PercentageValidation(this);")

        txtSelectExisting.Attributes.Add("onclick", "javascript:changeColor(this);")
        ' This runs in PreRender, so the hint text and grey colour replace whatever the box held
        ' on every response. changeColor runs when the box is clicked.
        txtSelectExisting.Text = "Type an existing task name"
        txtSelectExisting.ForeColor = System.Drawing.Color.LightGray

        txtMemo.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' The timestamp pattern comes from Session("ShortDateTimePattern") and is inserted into
        ' the time-entry memo.
        memoTimeStampTE.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtMemoTE','" & Session("ShortDateTimePattern") & "');")

        txtMemoTE.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtHoursTE.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        ' Hours accept numeric key presses only. On blur, RatesEdited receives the decimal-places
        ' setting for rates.
        txtHoursTE.Attributes.Add("onblur", "javascript:RatesEdited('" & txtHoursTE.ClientID & "','" & gs_DecimalPlacesForRates & "');")

    End Sub

    ' ____________________________________________________________________________
    '
    '   PURPOSE: Populate Form fields 
    '   ____________________________________________________________________________

    Private Sub fp_PopulateFormFields(Optional ByVal pDoFlood As Boolean = False _
                                      , Optional ByVal pID As String = "" _
                                      , Optional ByVal pExisting As Boolean = False)

        ' Loads one task by ID into the edit form, but only when pDoFlood is True and pID is not
        ' empty. With pExisting True, as for the select-existing copy, the start and end dates,
        ' percent, reminder and completion date are blanked, and the linked-record box is left as
        ' it is. After reading, the combos are rebuilt around the loaded priority and status and
        ' the edit panel is shown.
        Dim vrd_ToDoTable As IDataReader = Nothing


        Dim vs_Sql As String = String.Empty
        Dim vs_Descrip As String = String.Empty


        Try
            If pDoFlood = True Then
                If pID <> "" Then

                    ' The ID is compared as a quoted string, with apostrophes doubled.
                    vs_Sql = "SELECT * FROM ToDoTable WHERE ToDoID = '" & pID.Replace("'", "''") & "';"


                    Try
                        vrd_ToDoTable = gf_ExecuteReader(vs_Sql, Session("cnGlobal"))

                        ' If no row matches, the fields stay as they were, but the combos are
                        ' still rebuilt and the edit panel is still shown.
                        If vrd_ToDoTable.Read Then
                            txtSubject.Text = CStr(vrd_ToDoTable.Item("Subject") & "")
                            If pExisting = True Then
                                dtpStartDate.Text = ""
                            Else
                                dtpStartDate.Text = CStr(vrd_ToDoTable.Item("StartDate") & "")
                            End If
                            If pExisting = True Then
                                dtpEndDate.Text = ""
                            Else
                                dtpEndDate.Text = CStr(vrd_ToDoTable.Item("EndDate") & "")
                            End If
                            cmbPriority.SelectedValue = CStr(vrd_ToDoTable.Item("Priority") & "")
                            cmbStatus.SelectedValue = CStr(vrd_ToDoTable.Item("Status") & "")

                            If pExisting = True Then
                                txtCompletePercent.Text = ""
                            Else
                                txtCompletePercent.Text = CStr(vrd_ToDoTable.Item("PercentComplete") & "")
                            End If


                            If pExisting = True Then
                                dtpRemindOn.Text = ""
                            Else
                                dtpRemindOn.Text = CStr(vrd_ToDoTable.Item("RemindOn") & "")
                            End If

                            vs_Descrip = CStr(vrd_ToDoTable.Item("Notes") & "")

                            ' An empty Notes value leaves txtMemo unchanged. Otherwise the stored
                            ' text is passed through CRTF2Text.
                            If vs_Descrip.Length > 0 Then
                                txtMemo.Text = CRTF2Text(vs_Descrip)
                            End If

                            If pExisting = True Then
                                dtpDateCompleted.Text = ""
                            Else
                                dtpDateCompleted.Text = CStr(vrd_ToDoTable.Item("DateCompleted") & "")
                            End If

                            txtAssignedTo.Text = CStr(vrd_ToDoTable.Item("AssignedTo") & "")
                            If pExisting = False Then
                                txtTaskOf.Text = CStr(vrd_ToDoTable.Item("LinkedRecordId") & "")
                            End If


                        End If

                        ' Closed before the combos are rebuilt. The Finally closes it again for
                        ' the path where an exception skipped this line.
                        gp_CloseReader(vrd_ToDoTable)

                        'ClonePrep
                        txtDateTE.Text = Now.Date
                        ' Passing the selected values keeps the loaded priority and status after
                        ' fp_PopulateCombos rebinds both lists.
                        fp_PopulateCombos(cmbPriority.SelectedValue, cmbStatus.SelectedValue, True)
                        HideControls("Hide Grid")

                    Catch ex As Exception
                        ' Errors while reading go to gp_ExceptionHandler. The outer empty Catch
                        ' only covers the checks around this block.
                        gp_ExceptionHandler(ex, False, "")
                    Finally
                        vs_Sql = Nothing
                        gp_CloseReader(vrd_ToDoTable)
                        vs_Descrip = Nothing
                    End Try
                End If
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Shared page method that client script can call; fp_BindGrid also calls it. It builds the
    ''' list behind the select-existing autocomplete and stores it in Session("TasksGetExisting"),
    ''' the key Page_PreRender passes to Proj_Engine.aspx. Each row's ID reads "taskID |. subject |
    ''' priority | owner | assignee". Because it is Shared, it reaches the session through
    ''' HttpContext.Current.
    ''' </summary>
    <WebMethod()>
    Public Shared Sub fp_GetExistingTasks(ByVal args As String)
        ' Purpose   : This sub-routine gets existing tasks and fills in grid for selection
        Dim l_Dt As DataTable = New DataTable
        Dim l_DataRow As DataRow = Nothing
        Dim i As Integer
        Dim j As Integer
        Dim vs_SQLText As String

        vs_SQLText = ""


        ' Priority 0 shows High, 1 shows Medium and any other value shows Low, via CASE for SQL
        ' and nested IIF for Access. SQL also converts the GUID to text and coalesces nulls.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            vs_SQLText = "SELECT ToDoID, CONVERT(VARCHAR(40),ToDoTable.ToDoID) + ' |. '  + coalesce(Subject,'') " _
                         & " + ' | '  + CASE Priority WHEN 0 THEN 'High' " _
                         & " WHEN 1 THEN 'Medium' ELSE 'Low' " _
                         & " End  + ' | '  + coalesce(OwnerID,'') " _
                         & " + ' | '  + coalesce(AssignedTo,'') as ID FROM ToDoTable"
        Else
            vs_SQLText = "SELECT ToDoID, ToDoID & ' |. ' & Subject & ' | ' " _
                         & "& IIF(Priority = 0,'High', " _
                         & "IIF(Priority = 1,'Medium', 'Low')) " _
                         & "& ' | ' & OwnerID & ' | ' & AssignedTo as ID " _
                         & "FROM ToDoTable"

        End If

        ' The argument is an entry-type name, e.g. "Projects" gives EntryType=3. Any other name
        ' adds no entry-type filter.
        Select Case args.ToUpper
            Case "GENERAL"
                vs_SQLText = vs_SQLText & " WHERE EntryType=17"
            Case "EMPLOYEES"
                vs_SQLText = vs_SQLText & " WHERE EntryType=0"
            Case "VENDORS"
                vs_SQLText = vs_SQLText & " WHERE EntryType=1"
            Case "CLIENTS"
                vs_SQLText = vs_SQLText & " WHERE EntryType=2"
            Case "PROJECTS"
                vs_SQLText = vs_SQLText & " WHERE EntryType=3"
        End Select

        ' The own-data filter either opens a WHERE clause or extends the existing one, depending
        ' on whether an entry-type filter was added.
        If HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            Dim vs_UserID As String = HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''")
            vs_SQLText = vs_SQLText & If(vs_SQLText.Contains(" WHERE "), " AND", " WHERE") _
                         & " (OwnerID = '" & vs_UserID & "' OR AssignedTo = '" & vs_UserID & "')"
        End If

        ' Ascending priority lists High (0) tasks first.
        vs_SQLText = vs_SQLText & " Order by Priority;"
        j = 2
        i = 1
        l_Dt = gf_GetDataTable(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), vs_SQLText, 1, 10, HttpContext.Current.Session("MaximumRecords"), True)
        HttpContext.Current.Session("TasksGetExisting") = l_Dt
    End Sub


    ''' <summary>
    ''' Wires the client autocomplete of each lookup box on every response. Typing "[" clears the
    ''' box. Otherwise GetItemsGeneral or GetItemsExistingTasks queries Proj_Engine.aspx with the
    ''' session key of the cached table, and blur hides the match list. autocomplete="off" turns off
    ''' the browser's own suggestions.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
        ' TasksEmployeeTableAJAX_NOECPC is filled by fp_PopulateCombos and replaced by
        ' fp_FillModuleData for the employee view.
        txtAssignedTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksEmployeeTableAJAX_NOECPC',false);")
        txtAssignedTo.Attributes.Add("autocomplete", "off")
        txtAssignedTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtAssignedTo')")

        txtSelectExisting.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksGetExisting',true);")
        txtSelectExisting.Attributes.Add("autocomplete", "off")
        txtSelectExisting.Attributes.Add("onblur", "javascript:hideListbox('lstMatch_old','txtSelectExisting')")

        'In To Do "txtOldId" is used in place of txtOldID
        txtTaskOf.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','SelectedModule_DT',false);")
        txtTaskOf.Attributes.Add("autocomplete", "off")
        txtTaskOf.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtOldID')")

        txtProjectTE.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksProjectTableAJAX',false);")
        txtProjectTE.Attributes.Add("autocomplete", "off")
        txtProjectTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectTE')")
        ' The time-entry boxes call setProjectControl on focus.
        txtProjectTE.Attributes.Add("onfocus", "javascript:setProjectControl();")

        txtEmployeeTE.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksEmployeeTableAJAX',false);")
        txtEmployeeTE.Attributes.Add("autocomplete", "off")
        txtEmployeeTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmployeeTE')")
        txtEmployeeTE.Attributes.Add("onfocus", "javascript:setProjectControl();")

        txtActivityTE.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksActivityTableAJAX',false);")
        txtActivityTE.Attributes.Add("autocomplete", "off")
        txtActivityTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivityTE');")
        txtActivityTE.Attributes.Add("onfocus", "javascript:setProjectControl();")
    End Sub

    ''' <summary>
    ''' Shared page method that deletes the task whose ID is in args. It returns without deleting
    ''' when the session does not match the login or the delete right is missing. It also returns
    ''' when a user limited to their own data neither owns nor is assigned the task. The caller gets
    ''' no result either way.
    ''' </summary>
    <WebMethod()>
    Public Shared Sub fp_DeleteTask(ByVal args As String)
        ' Purpose   : This sub-routine deletes the highlighted ToDo

        Dim l_Boolean As Boolean
        Dim objToDo As BQWS_ToDoLists.ToDoLists = Nothing

        If HttpContext.Current.Session("ID") <> HttpContext.Current.Session.SessionID _
        OrElse HttpContext.Current.Session("giToDo_AllowDelete") = False _
        OrElse (HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False AndAlso Not fp_IsOwnTask(args.Trim)) Then
            Exit Sub
        End If

        If objToDo Is Nothing Then
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                objToDo = New BQWS_ToDoLists.ToDoLists(HttpContext.Current.Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.SQL)
            Else
                objToDo = New BQWS_ToDoLists.ToDoLists(HttpContext.Current.Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.MSAccess)
            End If
        End If

        l_Boolean = objToDo.DeleteEntry(args.Trim)
    End Sub

    ''' <summary>
    ''' True when the task exists and the current user is its owner or assignee. The query uses
    ''' OleDb positional ? parameters in the order ID, owner, assignee, so the user ID is passed
    ''' twice. A malformed ID such as "abc" makes New Guid throw, and any query error also ends in
    ''' False, so doubtful cases deny access.
    ''' </summary>
    Friend Shared Function fp_IsOwnTask(ByVal pToDoID As String) As Boolean
        Dim vs_UserID As String = HttpContext.Current.Session("gs_UserID").ToString
        Try
            Return CInt(fp_RunWithParameters(True, Nothing, "SELECT COUNT(ToDoID) FROM ToDoTable WHERE ToDoID = ? AND (OwnerID = ? OR AssignedTo = ?)", New Guid(pToDoID), vs_UserID, vs_UserID)) > 0
        Catch
            Return False
        End Try
    End Function

    ' ____________________________________________________________________________
    '
    '   PURPOSE: This event is raised for each datagrid row as it is bound to data and
    '       allows us to examine the data items as they are processed
    '   ____________________________________________________________________________

    Protected Sub gridToDoLists_ItemDataBound(ByVal sender As Object _
                                           , ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) _
                                           Handles gridToDoLists.ItemDataBound

        ' Only data rows are formatted; header, footer and pager items are skipped. Cell positions
        ' follow the grid's column order: 1 task ID, 2 entry type, 6 priority, 10 delete.
        If e.Item.ItemType = ListItemType.Item _
        Or e.Item.ItemType = ListItemType.EditItem _
        Or e.Item.ItemType = ListItemType.SelectedItem _
        Or e.Item.ItemType = ListItemType.AlternatingItem Then

            e.Item.Cells(10).Enabled = Session("giToDo_AllowDelete")
            e.Item.Style("cursor") = "hand"

            Dim l_Priority As String
            ' Stored priority codes are shown as words: 0 High, 1 Medium, 2 Low. Any other text is
            ' left as is.
            l_Priority = e.Item.Cells(6).Text

            If l_Priority = "0" Then
                'i.e. High
                e.Item.Cells(6).Text = "High"
            ElseIf l_Priority = "1" Then
                'i.e. Medium
                e.Item.Cells(6).Text = "Medium"
            ElseIf l_Priority = "2" Then
                'i.e. Low
                e.Item.Cells(6).Text = "Low"
            End If

            ' Without the delete right, the button is disabled and its click shows a modal message
            ' and returns false, so nothing posts back. Otherwise getRow receives the row's task
            ' ID from cell 1.
            If Not Session("giToDo_AllowDelete") Then
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ToolTip = "Delete disabled due to security reason"
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: BRINOMEXShowModalAlert('" & Me.Page.Title & "','You do not have permission to delete the entry'); return false; ")
            Else
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return getRow(this,'" & e.Item.Cells(1).Text & "');")
            End If
            Dim vs_EntryImageName As String = ""
            vs_EntryImageName = e.Item.Cells(2).Text

            ' Entry-type codes become icons, using the codes from fp_FillViewByDD. Other values
            ' stay as text.
            Select Case vs_EntryImageName

                Case "0"
                    e.Item.Cells(2).Text = "<img src=../Theme/CustomImages/employee_16x16.png border=0/>"
                Case "1"
                    e.Item.Cells(2).Text = "<img src=../Theme/CustomImages/vendor_16x16.png border=0/>"
                Case "2"
                    e.Item.Cells(2).Text = "<img src=../Theme/CustomImages/client16x16.png border=0/>"
                Case "3"
                    e.Item.Cells(2).Text = "<img src=../Theme/CustomImages/project.png border=0/>"
                Case "17"
                    e.Item.Cells(2).Text = "<img src=../Theme/CustomImages/general.png border=0/>"

            End Select

        End If

        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(6).ToolTip = "Task Priority"
        End If

    End Sub

    ''' <summary>
    ''' Rebinds the requested page with the same filter as the current list: a linked record fixed
    ''' in ViewState, or else the view-by selection. It then returns to grid view. Errors are
    ''' ignored.
    ''' </summary>
    Protected Sub gridToDoLists_PageIndexChanged(ByVal source As Object _
                                                  , ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) _
                                                  Handles gridToDoLists.PageIndexChanged
        Try
            gridToDoLists.CurrentPageIndex = e.NewPageIndex

            If Not Me.ViewState("EntryType") Is Nothing AndAlso Me.ViewState("EntryType") <> "" _
            AndAlso Not Me.ViewState("LinkedRecordID") Is Nothing Then
                fp_BindGrid(False, "", CInt(Me.ViewState("EntryType")), Me.ViewState("LinkedRecordID") _
                           , e.NewPageIndex)
            Else
                fp_BindGrid(False, "", ddViewBy.SelectedItem.Value, , e.NewPageIndex)
            End If
            HideControls("Hide Edit Panel")
            HideControls("First Load")

        Catch
        End Try
    End Sub

    Protected Sub gridToDoLists_PreRender(ByVal Sender As Object, ByVal E As System.EventArgs) _
                                        Handles gridToDoLists.PreRender

        ' Footer spanning is applied just before rendering, after all binding in the request.
        gp_SpanDataGridFooter(gridToDoLists)

    End Sub

    ''' <summary>
    ''' Opens the clicked task for editing. Users without the update right get an alert and cannot
    ''' open a task. The task ID from cell 1 goes into ViewState and into the hidden field, where
    ''' CheckExisting in fp_UpdateTask later finds it.
    ''' </summary>
    Protected Sub gridToDoLists_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                                        Handles gridToDoLists.SelectedIndexChanged

        ' Purpose   : This sub-routine sets the visibility of the appropriate controls 
        If Session("giToDo_AllowUpdate") = False Then
            Alert.Show("You do not have permission to update the entry.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        lnkUpdate.ToolTip = "Update Existing Task"

        fp_ImplementToDoSecurities()

        Session("ToDoMode") = "Edit"

        hdnIsExistingTaskGUID.Value = CStr(gridToDoLists.SelectedItem.Cells(1).Text())
        Me.ViewState("ExistingTaskGuid") = CStr(gridToDoLists.SelectedItem.Cells(1).Text())

        fp_DetermineEntryType(CStr(gridToDoLists.SelectedItem.Cells(2).Text()))

        ' pExisting is False, so every field, the linked record included, comes from the task.
        fp_PopulateFormFields(True, Me.ViewState("ExistingTaskGuid"))

        HideControls("Hide Grid")

    End Sub

    Private Sub fp_DetermineEntryType(Optional ByVal pEntryImagename As String = "")

        Dim vs_EntryImageName As String = pEntryImagename
        Select Case vs_EntryImageName

            Case "<img src=../Theme/CustomImages/profile.png border=0/>"

            Case "<img src=../Theme/CustomImages/suppliers.png border=0/>"

            Case "<img src=../Theme/CustomImages/clients.png border=0/>"

            Case "<img src=../Theme/CustomImages/projects.png border=0/>"

            Case "<img src=../Theme/CustomImages/general.png border=0/>"

        End Select

    End Sub

    ''' <summary>
    ''' fp_getDetailsInGrid still prefers a query-string record or a ViewState view-by choice over
    ''' the value passed here.
    ''' </summary>
    Private Sub fp_Return()
        HideControls("Hide Edit Panel")
        fp_getDetailsInGrid(ddViewBy.SelectedItem.Value)
    End Sub

    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                    Handles lnkReturn.Click
        fp_Return()
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                    Handles lnkUpdate.Click
        ' The edit panel stays shown after a save and after a validation failure.
        fp_UpdateTask()
        HideControls("Hide Grid")
    End Sub


    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                    Handles lnkNew.Click

        fp_New()
    End Sub

    Private Sub fp_New()
        ' Purpose   : This sub-routine adds a new task
        Session("ToDoMode") = "New"
        fp_NewTask()
        HideControls("Hide Grid")
        fp_ImplementToDoSecurities()
    End Sub


    ''' <summary>
    ''' Saves the active-only choice per user as "1" or "0", the value fp_GetToDoSettings reads on
    ''' the next first load. It then rebinds the first page with the current filter and returns to
    ''' grid view.
    ''' </summary>
    Protected Sub chkActiveOnly_CheckedChanged(ByVal sender As Object _
                                                , ByVal e As System.EventArgs) _
                                                Handles chkActiveOnly.CheckedChanged


        ' Purpose  : This routine handles the clicking of the chkActive checkbox

        ' Remember the new setting
        If chkActiveOnly.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_TODOs", "1", True, CStr(UCase(Me.Session("gs_UserID"))))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_TODOs", "0", True, CStr(UCase(Me.Session("gs_UserID"))))
        End If

        If Not Me.ViewState("EntryType") Is Nothing AndAlso Me.ViewState("EntryType") <> "" _
            AndAlso Not Me.ViewState("LinkedRecordID") Is Nothing Then
            fp_BindGrid(False, "", CInt(Me.ViewState("EntryType")), Me.ViewState("LinkedRecordID"))
        Else
            fp_BindGrid(False, "", ddViewBy.SelectedItem.Value)
        End If
        HideControls("Hide Edit Panel")
        HideControls("First Load")
    End Sub

    ''' <summary>
    ''' Sorts on the clicked column. Clicking the same column again flips between ASC and DESC; a
    ''' new column starts at ASC. Example: Priority gives "Priority ASC", a second click gives
    ''' "Priority DESC", then Subject gives "Subject ASC". The ORDER BY is appended to the query
    ''' saved by fp_BindGrid and the current page is fetched again.
    ''' </summary>
    Protected Sub gridToDoLists_SortCommand(ByVal source As Object _
                                            , ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) _
                                            Handles gridToDoLists.SortCommand
        Dim vs_FinalSortColumn As String
        Dim l_Rst As DataTable
        l_Rst = New DataTable

        Try
            If Session("fs_LastSortField_TODO") = e.SortExpression.ToString Then
                If Session("fs_LastSortOrder_TODO") = "ASC" Then
                    vs_FinalSortColumn = e.SortExpression.ToString & " DESC"
                    Session("fs_LastSortOrder_TODO") = "DESC"
                Else
                    vs_FinalSortColumn = e.SortExpression.ToString & " ASC"
                    Session("fs_LastSortOrder_TODO") = "ASC"
                End If
            Else
                vs_FinalSortColumn = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder_TODO") = "ASC"
            End If


            Session("fs_LastSortField_TODO") = e.SortExpression.ToString
            Session("fs_OrderBy_TODO") = "ORDER BY " & vs_FinalSortColumn

            ' When no query is saved, the previously stored sort query runs again.
            If Session("SelectQuery").ToString <> "" Then
                Session("strSortSQL") = Session("SelectQuery") & Session("fs_OrderBy_TODO") & ";"
            End If
            l_Rst = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("strSortSQL")), gridToDoLists.CurrentPageIndex, 20, Session("MaximumRecords"), False)

            gridToDoLists.DataSource = l_Rst
            gridToDoLists.DataBind()

            'Done to maintain state of previously filled time sheet
            Session("fs_LastSortField_TODO") = e.SortExpression.ToString

            ' The first row of the sorted page becomes selected.
            gridToDoLists.SelectedIndex = 0

            ' The chosen order is stored per user under GRIDSORTFIELD_TODOTASKS.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_TODOTASKS", vs_FinalSortColumn, True, Session("gs_UserID").ToUpper)

        Catch
        End Try

        ' Runs even after an error and returns to grid view.
        HideControls("Hide Edit Panel")
    End Sub


    Protected Sub cmbEntryType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEntryType.SelectedIndexChanged
        ' Keeps the edit-panel layout after a postback from this control; the next two handlers do
        ' the same for their controls.
        HideControls("Hide Grid")
    End Sub


    Protected Sub txtAssignedTo_TextChanged(sender As Object, e As EventArgs) Handles txtAssignedTo.TextChanged
        HideControls("Hide Grid")
    End Sub

    Protected Sub txtSelectExisting_TextChanged(sender As Object, e As EventArgs) Handles txtSelectExisting.TextChanged
        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Opens the report, then restores whichever view was showing, judged by the panel display
    ''' style that HideControls sets.
    ''' </summary>
    Protected Sub lnkPrintToDoEntrType_Click(sender As Object, e As EventArgs) Handles lnkPrintToDoEntrType.Click
        gp_OpenReport("To-Do Tasks By Entry Type.rpt", Session, Page, True, False)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")
        End If
    End Sub

    Protected Sub lnkPrintToDoPriority_Command(sender As Object, e As CommandEventArgs) Handles lnkPrintToDoPriority.Command
        gp_OpenReport("To-Do Tasks By Priority.rpt", Session, Page, True, False)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")
        End If
    End Sub
    ''' <summary>
    ''' The autocomplete switch is read once per session. The active-only box and the view-by choice
    ''' come from per-user settings, with "0" and the current selection as defaults; for example, a
    ''' saved "2" selects the client entry.
    ''' </summary>
    Private Sub fp_GetToDoSettings()
        'Purpose: This function gets the ToDo settings

        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
        End If

        chkActiveOnly.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_TODOs", "0", True, Session("gs_UserID").ToUpper))
        ddViewBy.SelectedValue = CStr(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VIEWBY_MODE_TODO", ddViewBy.SelectedItem.Value, True, Session("gs_UserID").ToUpper))
    End Sub
    ''' <summary>
    ''' Stores the new entry type in ViewState("f_ModuleID"), which fp_getDetailsInGrid later
    ''' prefers. It then reloads the linkable records and the grid, saves the choice as the user's
    ''' VIEWBY_MODE_TODO setting and restores the current view.
    ''' </summary>
    Private Sub ddViewBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddViewBy.SelectedIndexChanged
        Me.ViewState("f_ModuleID") = ddViewBy.SelectedItem.Value
        fp_FillModuleData()
        fp_BindGrid(False, , Me.ViewState("f_ModuleID"))
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "VIEWBY_MODE_TODO", ddViewBy.SelectedItem.Value, True, CStr(UCase(Session("gs_UserID"))))
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")
        End If
    End Sub

    ''' <summary>
    ''' Each time-entry label takes its session custom label only when that label is not empty.
    ''' Otherwise the markup text stays.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        If CStr(Session("gs_Project_CusLabels_0") & "") <> "" Then
            lblProjectTE.Text = CStr(Session("gs_Project_CusLabels_0"))
        End If

        If CStr(Session("Activity_CustomLabel") & "") <> "" Then
            lblActivityTE.Text = CStr(Session("Activity_CustomLabel"))
        End If

        If CStr(Session("gs_Employee_CusLabels_0") & "") <> "" Then
            lblEmployeeTE.Text = CStr(Session("gs_Employee_CusLabels_0"))
        End If
    End Sub

    Private Sub fp_ExportToExcel()
        ' The index array names the icon column (2), column 9 and the delete column (10) of the
        ' grid.
        Dim EditColumnIndex() As Integer = {2, 9, 10}
        gp_ExportToExcel(Me.gridToDoLists, EditColumnIndex, "To Do List")
    End Sub

    Private Sub lnkExportToExcel_Click(sender As Object, e As EventArgs) Handles lnkExportToExcel.Click
        fp_ExportToExcel()
    End Sub

    ''' <summary>
    ''' Without this empty override, ASP.NET raises an HttpException when gp_ExportToExcel renders
    ''' the grid outside a server form tag.
    ''' </summary>
    Public Overrides Sub VerifyRenderingInServerForm(control As Control)
        ' Allows the grid to be rendered outside the form when exporting
    End Sub
End Class
