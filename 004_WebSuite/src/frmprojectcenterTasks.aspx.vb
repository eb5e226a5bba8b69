Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.BQWS_ToDoLists
Imports WebSuite.mdlGDataAccess
Imports WebSuite.mdlGProc
Imports WebSuite.mdlWebUI


Partial Public Class ProjectCenter_frmprojectcenterTasks : Inherits Page

    ''' <summary>
    ''' Page objects are built anew for each request, so this starts as Nothing on every postback;
    ''' fp_UpdateTask creates it on demand with the provider type read from the session.
    ''' </summary>
    Private obj As ToDoLists
    ''' <summary>
    ''' Starts at 15, but Page_Load replaces it on every request with the MAX_RECORDS setting before
    ''' any grid binding. BindGrid then passes it to gf_GetDataTable.
    ''' </summary>
    Private fs_MaxRecords As Integer = 15
    ''' <summary>
    ''' Holds the rows from the last BindGrid call. The same table is also copied into
    ''' Session("f_TodoListDt").
    ''' </summary>
    Private f_TodoListDt As DataTable = Nothing

    ''' <summary>
    ''' The order of steps matters: the session check and the permission check come first and can
    ''' end the response. Only after them are the global client variables and the record limit set.
    ''' The first-load setup and the select-existing postback handling run last.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session("ID") is expected to match the ASP.NET session id. If it does not, the session
        ' is treated as expired: a timeout message is written and Response.End stops the rest of
        ' the request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' This is a module-level switch for the whole To-Do feature. It is checked before the
        ' finer permissions that fp_GetToDoSecurity computes.
        If System.Web.HttpContext.Current.Session("MainSecurity_ToDoTask") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)

        ' The session's MaximumRecords value is the fallback when no MAX_RECORDS setting is
        ' stored.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' The security flags are computed before any control is set up. fp_ImplementToDoSecurities
        ' may end the response or disable buttons.
        If (Not Page.IsPostBack) Then
            fp_GetToDoSecurity()
            fp_ImplementToDoSecurities()

            ' The hidden field receives the culture's short date pattern in lower case, with a
            ' four-digit year shortened. For example, "M/d/yyyy" becomes "m/d/yyyy" and then
            ' "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' Defaults are priority 1 (Medium) and status Active. The same call also builds the
            ' assignee list stored in Session("TasksTableAjax").
            fp_PopulateCombos(1, "Active", False)

            fp_ControlAttributes()

            fp_getDetailsInGrid()
            ' These two modes must run in this order. The first shows the grid and hides the edit
            ' panel's buttons, and the second then hides Clone, which only makes sense for a
            ' loaded task.
            HideControls("Hide Edit Panel")
            HideControls("First Load")
        End If

        ' This runs on every request, including postbacks. It reacts only when the posted event
        ' source id begins with txtSelectExisting.
        If Not Request(postEventSourceID) Is Nothing Then

            If Request(postEventSourceID).StartsWith("txtSelectExisting") = True Then
                ' The chosen task is loaded as a template (pExisting True). Subject, priority,
                ' status, notes and assignee are copied, while the dates and percent are cleared.
                fp_PopulateFormFields(True, True, hdnCloneFromGuid.Value, True)
                ' The hidden task id is reset to the empty GUID, so the next save is checked
                ' against the empty GUID rather than the source task's id.
                hdnIsExistingTaskGUID.Value = System.Guid.Empty.ToString
            End If

        End If
    End Sub


#Region "Form Level Functions"
    ''' <summary>
    ''' The string argument is compared with numbers through VB conversion. Codes 0, 1, 2 and 3 pick
    ''' an employee, vendor, client or project label from the session; any other code, such as 17,
    ''' leaves the title as it is.
    ''' </summary>
    Private Sub fp_SetFormTitleCustomlabels(ByVal pEntrytype As String)

        If pEntrytype = 2 Then
            Title = Session("Client_CustomLabel") & " Tasks"
        ElseIf pEntrytype = 0 Then
            Title = Session("gs_Employee_CusLabels_0") & " Tasks"

        ElseIf pEntrytype = 1 Then
            Title = Session("VNDRCustonLabel") & " Tasks"

        ElseIf pEntrytype = 3 Then
            Title = Session("gs_Project_CusLabels_0") & " Tasks"

        End If
    End Sub

    ''' <summary>
    ''' Every permission starts granted. The group settings for security function 55 are then read
    ''' as a pipe-separated list of single-character flags. A 0 in any of the first five positions
    ''' revokes a permission, but only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetToDoSecurity()
        Dim li_Security_Position As Short
        Dim li_Security_Pos_Cntr As Short
        Dim la_security_array(4) As Byte
        Dim ls_Security_Settings As String


        Session("giToDo_AllowRead") = True
        Session("giToDo_AllowAddNew") = True
        Session("giToDo_AllowUpdate") = True
        Session("giToDo_AllowDelete") = True

        Session("giToDo_AllowRUDForAllEmpData") = True
        'Set the security array to the highest level
        For li_Security_Pos_Cntr = 0 To 4 Step 1
            ' The string "1" is converted to the Byte 1. A position that the settings string does
            ' not reach keeps this granted value.
            la_security_array(li_Security_Pos_Cntr) = "1"
        Next
        ls_Security_Settings = gf_GetSecuritySettings(55, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
        'Set the settings for this function based on group settings
        ls_Security_Settings = ls_Security_Settings.Replace("||", "|1|")
        ls_Security_Settings = ls_Security_Settings.Replace("||", "|1|")
        ls_Security_Settings = ls_Security_Settings.Replace("||", "|1|")

        ' Step 2 reads every other character, which assumes each value is one character followed
        ' by a pipe. For example, "1|0|1|1|0" gives the positions 1,0,1,1,0. A sixth value raises
        ' an index error that the empty Catch discards, so only the first five count.
        For li_Security_Pos_Cntr = 0 To Len(Trim(ls_Security_Settings)) - 1 Step 2
            Try
                la_security_array(li_Security_Position) = ls_Security_Settings.Substring(li_Security_Pos_Cntr, 1)
            Catch
            End Try
            li_Security_Position += 1
        Next
        'Set form permissions
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            'Security is ON and user is NOT Supervisor
            If la_security_array(0) = 0 Then
                ' Position 0 governs read, 1 add, 2 update, 3 delete, and 4 access to tasks owned
                ' by or assigned to other users.
                Session("giToDo_AllowRead") = False
            End If
            If la_security_array(1) = 0 Then
                Session("giToDo_AllowAddNew") = False
            End If
            If la_security_array(2) = 0 Then
                Session("giToDo_AllowUpdate") = False
            End If
            If la_security_array(3) = 0 Then
                Session("giToDo_AllowDelete") = False
            End If
            If la_security_array(4) = 0 Then
                Session("giToDo_AllowRUDForAllEmpData") = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' SUPERVISOR always regains every permission when security is on. The flags then act on the
    ''' page: no read ends the response, no add disables New and Clone, and no update disables
    ''' Update. The delete permission is applied in gridToDoLists_ItemDataBound and fp_DeleteTask
    ''' instead.
    ''' </summary>
    Private Sub fp_ImplementToDoSecurities()
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            Session("giToDo_AllowRead") = True
            Session("giToDo_AllowAddNew") = True
            Session("giToDo_AllowUpdate") = True
            Session("giToDo_AllowDelete") = True

            Session("giToDo_AllowRUDForAllEmpData") = True
        End If

        If Session("giToDo_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giToDo_AllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdClone.Enabled = False
            lnkClone.Enabled = False
        End If

        If Session("giToDo_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        ' The flag is written back as an explicit Boolean. Any value that does not compare equal
        ' to False becomes True.
        If Session("giToDo_AllowRUDForAllEmpData") = False Then
            Session("giToDo_AllowRUDForAllEmpData") = False
        Else
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If
    End Sub

    ''' <summary>
    ''' The mode is trimmed and upper-cased, and so are the literals, so matching ignores case and
    ''' surrounding spaces. "Hide Edit Panel" shows the grid, "Hide Grid" shows the edit panel, and
    ''' "First Load" only hides Clone. Any other text changes nothing.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")

        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                PnlNewTask.Style.Add("display", "none")
                ' The top offset is set the same way in both modes, so the panel keeps its
                ' position whether or not it is shown.
                PnlNewTask.Style.Add("top", "55px")
                PnlNewTask.Style.Add("display", "none")
                gridToDoLists.Style.Add("display", "block")

                cmdUpdate.Visible = False
                lnkUpdate.Visible = False
                cmdClose.Visible = True
                cmdReturn.Visible = False
                lnkReturn.Visible = False
                chkActiveOnly.Visible = True

            Case "Hide Grid".Trim.ToUpper
                PnlNewTask.Style.Add("display", "block")
                PnlNewTask.Style.Add("top", "55px")
                PnlNewTask.Style.Add("display", "block")
                gridToDoLists.Style.Add("display", "none")
                chkActiveOnly.Visible = False
                ' Clone is shown only when the mode is Edit and hidden when it is New. Any other
                ' mode value leaves Clone as it was.
                If Session("ToDoMode") = "New" Then
                    cmdClone.Visible = False
                    lnkClone.Visible = False
                ElseIf Session("ToDoMode") = "Edit" Then
                    cmdClone.Visible = True
                    lnkClone.Visible = True
                End If
                cmdUpdate.Visible = True
                lnkUpdate.Visible = True
                cmdClose.Visible = False
                cmdReturn.Visible = True
                lnkReturn.Visible = True
            Case "First Load".Trim.ToUpper
                cmdClone.Visible = False
                lnkClone.Visible = False
        End Select

    End Sub
    ''' <summary>
    ''' The required fields are checked in the order description, assignee, priority, status, then
    ''' date formats and percent. The first failure shows an alert and returns before any database
    ''' work. A passing form is saved as an insert or an update, depending on whether the hidden
    ''' task id is already stored.
    ''' </summary>
    Private Sub fp_UpdateTask()
        Dim lb_Success As Boolean
        Dim ls_msg As String

        If txtSubject.Text.Trim = "" Then
            Alert.Show("Description is a required field", "", False, "", Page.Title)
            txtSubject.Focus()
            Exit Sub
        End If
        If txtAssignedTo.Text.Trim = "" Then
            Alert.Show("Assigned To is a required field", "", False, "", Page.Title)
            txtAssignedTo.Focus()
            Exit Sub
        End If
        If cmbPriority.Text.Trim = "" Then
            Alert.Show("Priority is a required field", "", False, "", Page.Title)
            cmbPriority.Focus()
            Exit Sub
        End If
        If cmbStatus.Text.Trim = "" Then
            Alert.Show("Status is a required field", "", False, "", Page.Title)
            cmbStatus.Focus()
            Exit Sub
        End If
        ' Every date is optional, but any date that is filled in must pass IsDate before the CType
        ' conversions below can run.
        If (dtpStartDate.Text <> "" AndAlso Not IsDate(dtpStartDate.Text)) OrElse (dtpEndDate.Text <> "" AndAlso Not IsDate(dtpEndDate.Text)) OrElse (dtpRemindOn.Text <> "" AndAlso Not IsDate(dtpRemindOn.Text)) OrElse (dtpDateCompleted.Text <> "" AndAlso Not IsDate(dtpDateCompleted.Text)) Then
            Alert.Show("Please enter a valid date", "", False, "", Page.Title)
            Exit Sub
        End If
        If txtCompletePercent.Text.Trim <> "" AndAlso Not IsNumeric(txtCompletePercent.Text) Then
            Alert.Show("Percent Complete must be a number", "", False, "", Page.Title)
            txtCompletePercent.Focus()
            Exit Sub
        End If

        If obj Is Nothing Then
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                obj = New ToDoLists(CType(Session("cnGlobal"), OleDbConnection), BQWS_ToDoLists.DataBaseType.SQL)
            Else
                obj = New ToDoLists(CType(Session("cnGlobal"), OleDbConnection), BQWS_ToDoLists.DataBaseType.MSAccess)

            End If
        End If

        ' Session("EntryType") is set when the page is opened for a linked record. EditEntryType
        ' comes from a grid selection, and 17 (general) is used when neither is present.
        ' gridToDoLists_SelectedIndexChanged clears EntryType, so an edit uses the row's own type.
        If Not Session("EntryType") Is Nothing Then
            obj.EntryType = CInt(Session("EntryType"))
        ElseIf Not Session("EditEntryType") Is Nothing Then
            obj.EntryType = CInt(Session("EditEntryType"))
        Else
            obj.EntryType = 17
        End If

        obj.Subject = txtSubject.Text
        If dtpStartDate.Text = "" Then
            obj.StartDate = Nothing
        Else
            obj.StartDate = CType(dtpStartDate.Text, Date)
        End If
        If dtpEndDate.Text = "" Then
            obj.EndDate = Nothing
        Else
            obj.EndDate = CType(dtpEndDate.Text, Date)
        End If
        ' The combo values are the codes 0, 1 and 2 that fp_PopulateCombos assigns to High, Medium
        ' and Low.
        obj.Priority = CType(cmbPriority.SelectedValue, Short)
        obj.Status = cmbStatus.Text
        ' IIf evaluates both branches. A blank percent is stored as 0, and a filled one has
        ' already passed IsNumeric.
        obj.PercentComplete = IIf(txtCompletePercent.Text.Trim = "", 0, txtCompletePercent.Text)
        If dtpRemindOn.Text = "" Then
            obj.RemindOn = Nothing
        Else
            obj.RemindOn = CType(dtpRemindOn.Text, Date)
        End If
        ' The owner is always the current user, on an insert and on an update alike.
        obj.OwnerID = Session("gs_UserID").ToString()
        obj.Notes = txtMemo.Text
        If dtpDateCompleted.Text = "" Then
            obj.DateCompleted = Nothing
        Else
            obj.DateCompleted = CType(dtpDateCompleted.Text, Date)
        End If
        obj.AssignedTo = txtAssignedTo.Text
        ' The time is the current moment converted to UTC and formatted with
        ' gf_ConvertDateToISOFormat. For SQL it is converted to a Date. Otherwise it is wrapped in
        ' #, the Access date literal delimiter.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            obj.LastUpdated = CType(gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), Date)
        Else
            obj.LastUpdated = "#" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) + "#"
        End If
        lb_Success = True
        ls_msg = ""
        ' The hidden task id decides between an insert and an update. A new task receives a fresh
        ' GUID before the insert. On failure the id is reset to the empty GUID, so retrying goes
        ' down the insert path again.
        If obj.CheckExisting(hdnIsExistingTaskGUID.Value) = False Then
            'If task does not exists
            hdnIsExistingTaskGUID.Value = System.Guid.NewGuid.ToString()
            lb_Success = obj.InsertNewEntry(hdnIsExistingTaskGUID.Value)
            If lb_Success = False Then
                hdnIsExistingTaskGUID.Value = System.Guid.Empty.ToString
            Else
                fp_SendNotificationsAndEmails()
                ls_msg = "Entry saved successfully."
            End If
            ' The mode is set to Edit whether or not the insert succeeded, so the following
            ' HideControls("Hide Grid") shows Clone.
            Session("ToDoMode") = "Edit"
        Else
            If Session("giToDo_AllowUpdate") = False _
            OrElse (Session("giToDo_AllowRUDForAllEmpData") = False AndAlso Not ToDo_frmTasks.fp_IsOwnTask(hdnIsExistingTaskGUID.Value)) Then
                Alert.Show("You do not have permission to update the entry.", "", False, "", Page.Title)
                Exit Sub
            End If
            lb_Success = obj.SaveRecord(hdnIsExistingTaskGUID.Value)
            If lb_Success = True Then
                ls_msg = "Entry updated successfully."
            End If
        End If
        If lb_Success = True Then
            ' The confirmation script is registered only on success. It is keyed by type and name,
            ' so it is emitted at most once per response.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & ls_msg & "','MID'); </script>")
        End If
        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Everything here is gated by a per-user setting named from the upper-cased user id. For user
    ''' ABC, this is ABC_NOTIFY_TODO_VIA_EMAIL, read with a default of "0" and passed through CBool.
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails()
        'CODE to send Email to assigned task user
        Dim email_to As String
        Dim ls_FromAddr As String
        Dim ls_ToAddr As String
        Dim sendMail As Object
        ls_FromAddr = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", "", False, "")
        Dim ls_Notify_Setting As String = Session("gs_UserID").Trim.ToUpper & "_NOTIFY_TODO_VIA_EMAIL"
        If CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), ls_Notify_Setting, "0", False, "")) Then
            ' The assignee's address comes from their Employee record, with single quotes in the
            ' id doubled. A blank result skips the email but still reaches the message step.
            email_to = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" + txtAssignedTo.Text.Trim().Replace("'", "''") + "';", CType(Session("cnGlobal"), OleDbConnection))
            If email_to <> "" Then
                ls_ToAddr = email_to
                sendMail = mdlGProc.gf_SendEmail(ls_ToAddr, "", "", ls_FromAddr, CType(Session("gs_UserID") & " has assigned a new ToDo task to you", String), CType(Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim() & " task to you", String))
            End If
            ls_Notify_Setting = Session("gs_UserID").ToString.ToUpper().Trim() & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS"
            ' The in-app message is sent whenever the user's SEND_BQMESSAGES_FOR_NOTIFICATIONS
            ' setting is anything other than "1", including its default of "0". It is also sent
            ' only when the email setting above is on.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), ls_Notify_Setting, "0", False, "") <> "1" Then
                gf_SendMessage(CType(Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim() & " task to you", String), txtAssignedTo.Text.Trim().Trim(), Session("gs_UserID"))
            End If
        End If
    End Sub
    ''' <summary>
    ''' The form is cleared for a new task. Start and end dates default to today, and the combos are
    ''' reset to Medium and Active. The hidden id becomes the empty GUID, which fp_UpdateTask passes
    ''' to CheckExisting.
    ''' </summary>
    Private Sub fp_NewTask()
        txtSubject.Text = ""
        txtAssignedTo.Text = ""
        txtCompletePercent.Text = ""
        txtMemo.Text = ""
        dtpStartDate.Text = CType(Now.Date, Date)
        dtpEndDate.Text = CType(Now.Date, Date)
        dtpDateCompleted.Text = ""
        dtpRemindOn.Text = ""
        fp_PopulateCombos(1, "Active", False)
        hdnIsExistingTaskGUID.Value = System.Guid.Empty.ToString
    End Sub
    ''' <summary>
    ''' The priority and status lists are built in code. The assignee list is loaded from the
    ''' Employee table and stored in the session for the client autocomplete. Setting a
    ''' SelectedValue that is not in a list raises an exception; the Catch passes it to
    ''' gp_ExceptionHandler, and the steps after it are skipped.
    ''' </summary>
    Private Sub fp_PopulateCombos(Optional ByVal pPriority As Integer = 1, Optional ByVal pStatus As String = "Active", Optional ByVal pReadNone As Boolean = False)
        Try

            'Populate priority
            Dim dtPriority As DataTable = New DataTable
            Dim dr As DataRow = dtPriority.NewRow()
            dtPriority.Columns.Add("Name", GetType(String))
            dtPriority.Columns.Add("Value", GetType(Double))

            ' The priority codes are 0 for High, 1 for Medium and 2 for Low. The same codes are
            ' translated in gridToDoLists_ItemDataBound and in the CASE/IIF of
            ' fp_GetExistingTasks.
            dr("Name") = "High"
            dr("Value") = 0
            dtPriority.Rows.Add(dr)

            dr = dtPriority.NewRow()
            dr("Name") = "Medium"
            dr("Value") = 1
            dtPriority.Rows.Add(dr)

            dr = dtPriority.NewRow()
            dr("Name") = "Low"
            dr("Value") = 2
            dtPriority.Rows.Add(dr)

            cmbPriority.DataSource = dtPriority
            ' A copy of the priority table is kept in ViewState under priorityDataTable.
            ViewState("priorityDataTable") = dtPriority
            cmbPriority.DataBind()
            cmbPriority.SelectedValue = pPriority

            Dim arrStatus(4) As String
            arrStatus(0) = "Active"
            arrStatus(1) = "Inactive"
            arrStatus(2) = "Hold"
            arrStatus(3) = "Complete"
            arrStatus(4) = "Incomplete"
            cmbStatus.DataSource = arrStatus
            cmbStatus.DataBind()
            cmbStatus.SelectedValue = pStatus

            'Populate assigned to
            Dim dtProjManagerID As DataTable = New DataTable()
            Dim ls_sql As String = ""
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Each active employee becomes one string: id, last name, first name, middle
                ' initial and title, joined by " |. ". coalesce turns null parts into empty text
                ' on SQL. The Access & operator already treats Null as empty.
                ls_sql = "SELECT  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"

            Else
                ls_sql = "SELECT  EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            End If
            Dim text_box_no As Integer = 2
            Dim req_obj As Integer = 1

            dtProjManagerID = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_sql, 1, 10, Session("MaximumRecords"), True)
            dr = dtProjManagerID.NewRow()
            ' A SUPERVISOR entry in the same " |. " layout is always placed first, because that
            ' account is not listed among the employees.
            dr("ID") = "SUPERVISOR |. Built-In  |. Account |.  |. "
            dtProjManagerID.Rows.InsertAt(dr, 0)
            ' The client script looks this table up by the key TasksTableAjax. Page_PreRender
            ' wires that key to txtAssignedTo's keyup handler.
            Session("TasksTableAjax") = dtProjManagerID

            ' The list button opens frmList as a popup aimed at txtAssignedTo, with the supervisor
            ' entry and filters enabled.
            imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & text_box_no & "&ReqObj=" & req_obj & "&reqtextbxName=txtAssignedTo&flts=True&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' When the page is opened with pParticularLinkedRecordID, the grid shows only that record's
    ''' tasks. The entry type is then stored in the session for new tasks and the title is set. A
    ''' missing query value is Nothing, which VB treats as equal to "", so it falls to the
    ''' unfiltered bind. Exceptions are swallowed without notice.
    ''' </summary>
    Private Sub fp_getDetailsInGrid(Optional ByVal pPageNumber As Integer = 0)
        Try
            'If info comes from Project Center screen
            If Not (Request.QueryString("pParticularLinkedRecordID") = "") Then
                Dim lsParticularLinkedRecordID As String = Request.QueryString("pParticularLinkedRecordID").ToString()
                Dim lsEntrytype As String = Request.QueryString("EntryType").ToString()
                Session("EntryType") = lsEntrytype
                fp_SetFormTitleCustomlabels(lsEntrytype)
                BindGrid(False, "", lsEntrytype, lsParticularLinkedRecordID, pPageNumber)
            Else
                BindGrid(, , , , pPageNumber)
            End If

        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' The WHERE clause is built from optional filters, the matching row count is set for the
    ''' pager, and one page of rows is bound. Each call also refreshes the select-existing list
    ''' through fp_GetExistingTasks, which clears Session("EditEntryType").
    ''' </summary>
    Private Sub BindGrid(Optional ByVal pbSchemaOnly As Boolean = False, _
                         Optional ByVal pToDoID As String = "", _
                         Optional ByVal pModuleID As enTables = enTables.All, _
                         Optional ByVal pParticularLinkedRecordID As String = "", _
                         Optional ByVal pPageNumber As Integer = 0)
        Dim ls_SQL As String

        Try
            ' The select-existing box lists the tasks of this entry type.
            fp_GetExistingTasks(pModuleID.ToString)
            ls_SQL = "SELECT * FROM ToDoTable "

            If pbSchemaOnly = False Then
                ' "1=1" lets every later filter start with AND, whichever filters apply.
                ls_SQL = ls_SQL + " WHERE 1=1 "
                If chkActiveOnly.Checked = True Then
                    ls_SQL = ls_SQL + " AND Status = 'Active' "
                End If
                ' Without access to all employees' data, the user sees only tasks they own or are
                ' assigned, with quotes in the id doubled.
                If Session("giToDo_AllowRUDForAllEmpData") = False Then
                    ls_SQL = ls_SQL + " AND (OwnerID = '" + Session("gs_UserID").ToString.Replace("'", "''") + "' OR AssignedTo = '" + Session("gs_UserID").ToString.Replace("'", "''") + "')"
                End If
                If pToDoID <> "" Then
                    'Primary key selection (at most one record)
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' A GUID literal is written in braces for SQL and as {guid {...}} for
                        ' Access.
                        ls_SQL = ls_SQL + " AND ToDoID = '{" + pToDoID + "}'"
                    Else
                        ls_SQL = ls_SQL + " AND ToDoID = {guid {" + pToDoID + "}}"
                    End If
                Else
                    'Linked Entry Selection (possibly multiple records)
                    If pParticularLinkedRecordID <> "" Then
                        ls_SQL = ls_SQL + " AND LinkedRecordID = '" + pParticularLinkedRecordID.Replace("'", "''") + "' "
                        If Not (pModuleID = enTables.All) Then
                            ls_SQL = ls_SQL & " AND EntryType = " & pModuleID & " "
                        End If

                    End If
                End If
            Else
                ' "1=2" matches no rows, so the grid is bound to the table's columns only.
                ls_SQL = ls_SQL + " WHERE 1=2 "
            End If
            ls_SQL = ls_SQL + ";"

            Dim obj As Object = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(ToDoID) FROM ToDoTable " & ls_SQL.Substring("SELECT * FROM ToDoTable ".Length), CType(Session("cnGlobal"), OleDbConnection))
            If obj <> "" Then
                ' With custom paging, VirtualItemCount sets the total that the pager uses to work
                ' out the number of pages. An empty scalar result counts as 0.
                gridToDoLists.VirtualItemCount = CInt(obj)
            Else
                gridToDoLists.VirtualItemCount = 0
            End If
            gridToDoLists.CurrentPageIndex = pPageNumber
            ' Only the rows for pPageNumber are fetched, with fs_MaxRecords as the record limit.
            f_TodoListDt = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), ls_SQL, CType(pPageNumber, Short), 20, fs_MaxRecords, False)
            Session("f_TodoListDt") = f_TodoListDt

            gridToDoLists.DataSource = f_TodoListDt
            gridToDoLists.DataBind()

            ' The no-records message and the grid are mutually exclusive. The Finally repeats the
            ' grid's visibility rule so it also holds after an exception.
            If gridToDoLists.Items.Count > 0 Then
                txtMsg.Style.Add("display", "none")
            Else
                txtMsg.Style.Add("display", "block")
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            If gridToDoLists.Items.Count > 0 Then
                gridToDoLists.Visible = True
            Else
                gridToDoLists.Visible = False
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Client-side behaviour is attached once on first load. The print buttons return false, so
    ''' they never post back. The select-existing box starts with grey prompt text, which
    ''' changeColor handles on click.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/to_do_tasks.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/to_do_tasks.htm',false);return false;")
        cmdPrint.Attributes.Add("onclick", "javascript:return false;")
        lnkPrint.Attributes.Add("onclick", "javascript:return false;")

        'Limit txtSubject to 255 characters
        txtSubject.MaxLength = 255
        'Limit txtCompletePercent to 5 characters
        txtCompletePercent.MaxLength = 5
        txtCompletePercent.Attributes.Add("onkeyup", "javascript:PercentageValidation(this);")

        txtSelectExisting.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtSelectExisting.Text = "Type an existing task name"
        txtSelectExisting.ForeColor = Drawing.Color.LightGray

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
    End Sub

    ''' <summary>
    ''' Fields are filled only when pDoFlood is True and pID is not empty; otherwise nothing
    ''' happens. With pExisting True, the task serves as a template, and its dates and percent
    ''' complete are blanked. Every failure ends in a handler or an empty Catch.
    ''' </summary>
    Private Sub fp_PopulateFormFields(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "", Optional ByVal pExisting As Boolean = False)
        Try
            If pDoFlood = True Then
                Dim rsToDoInfo As IDataReader = Nothing
                Dim ls_Memo As String = String.Empty
                Dim ls_Sql As String = String.Empty
                If pID <> "" Then
                    ls_Sql = "SELECT * FROM ToDoTable WHERE ToDoID = '" + pID.Replace("'", "''") + "';"
                    Try
                        rsToDoInfo = gf_ExecuteReader(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
                        If rsToDoInfo.Read() Then
                            ' Appending "" turns a DBNull field into an empty string before it is
                            ' assigned.
                            txtSubject.Text = rsToDoInfo("Subject") & ""
                            If pExisting = True Then
                                dtpStartDate.Text = ""
                                dtpEndDate.Text = ""
                            Else
                                dtpStartDate.Text = rsToDoInfo("StartDate") & ""
                                dtpEndDate.Text = rsToDoInfo("EndDate") & ""
                            End If
                            cmbPriority.SelectedValue = rsToDoInfo("Priority") & ""
                            cmbStatus.SelectedValue = rsToDoInfo("Status") & ""
                            If pExisting = True Then
                                txtCompletePercent.Text = ""
                            Else
                                txtCompletePercent.Text = rsToDoInfo("PercentComplete") & ""
                            End If
                            If pExisting = True Then
                                dtpRemindOn.Text = ""
                            Else
                                dtpRemindOn.Text = rsToDoInfo("RemindOn") & ""
                            End If
                            ls_Memo = rsToDoInfo("Notes") & ""
                            ' Empty notes leave txtMemo unchanged, so text from a previously
                            ' loaded task can remain.
                            If ls_Memo.Length > 0 Then
                                txtMemo.Text = CRTF2Text(ls_Memo)
                            End If
                            If pExisting = True Then
                                dtpDateCompleted.Text = ""
                            Else
                                dtpDateCompleted.Text = rsToDoInfo("DateCompleted") & ""
                            End If

                            txtAssignedTo.Text = rsToDoInfo("AssignedTo") & ""
                        End If
                        gp_CloseReader(rsToDoInfo)
                        ' The lists are rebuilt with the loaded priority and status reapplied as
                        ' the selection. The edit panel is then shown.
                        fp_PopulateCombos(cmbPriority.SelectedValue, cmbStatus.SelectedValue, True)
                        HideControls("Hide Grid")
                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")
                    Finally
                        ls_Sql = Nothing
                        gp_CloseReader(rsToDoInfo)
                        ls_Memo = Nothing
                    End Try
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This is a page web method, so it reads the session through HttpContext. Its list has one row
    ''' per task in the form id |. subject | priority name | owner | assignee, sorted by priority
    ''' code, so High comes first. The table is stored as Session("TasksGetExisting") for the
    ''' select-existing autocomplete.
    ''' </summary>
    <WebMethod()> _
    Public Shared Sub fp_GetExistingTasks(ByVal args As String)
        Dim drNewRow As DataRow = Nothing
        Dim dtTasks As DataTable = New DataTable
        Dim ls_SQL As String
        Dim li_TextboxToReceiveValue As Integer
        Dim li_RequestingObject As Integer

        ls_SQL = ""
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ls_SQL = "SELECT ToDoID, CONVERT(VARCHAR(40),ToDoTable.ToDoID) + ' |. '  + coalesce(Subject,'')  + ' | '  + CASE Priority WHEN 0 THEN 'High'  WHEN 1 THEN 'Medium' ELSE 'Low'  End  + ' | '  + coalesce(OwnerID,'')  + ' | '  + coalesce(AssignedTo,'') as ID " + _
            "FROM ToDoTable"

        Else
            ls_SQL = "SELECT ToDoID, ToDoID & ' |. ' & Subject & ' | ' & IIF(Priority = 0,'High', IIF(Priority = 1,'Medium', 'Low')) & ' | ' & OwnerID & ' | ' & AssignedTo as ID " + _
                        "FROM ToDoTable"
        End If
        ' The names map to the same entry type codes that gridToDoLists_ItemDataBound turns into
        ' icons: 17 general, 0 employees, 1 vendors, 2 clients and 3 projects.
        Select Case args.ToUpper()
            Case "GENERAL"
                ls_SQL = ls_SQL + " WHERE EntryType=17"
            Case "EMPLOYEES"
                ls_SQL = ls_SQL + " WHERE EntryType=0"
            Case "VENDORS"
                ls_SQL = ls_SQL + " WHERE EntryType=1"
            Case "CLIENTS"
                ls_SQL = ls_SQL + " WHERE EntryType=2"
            Case "PROJECTS"
                ls_SQL = ls_SQL + " WHERE EntryType=3"

        End Select
        If HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            ' A WHERE clause is present only when one of the type names matched, so the own-task
            ' filter joins with either AND or WHERE.
            If ls_SQL.Contains(" WHERE ") Then
                ls_SQL = ls_SQL + " AND"
            Else
                ls_SQL = ls_SQL + " WHERE"
            End If
            ls_SQL = ls_SQL + " (OwnerID = '" + HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") + "' OR AssignedTo = '" + HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") + "')"
        End If
        ls_SQL = ls_SQL + " Order by Priority;"
        li_RequestingObject = 2
        li_TextboxToReceiveValue = 1

        dtTasks = mdlGDataAccess.gf_GetDataTable(CType(HttpContext.Current.Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 10, HttpContext.Current.Session("MaximumRecords"), True)
        ' Clearing this means every grid rebind drops the entry type remembered from a grid
        ' selection. fp_UpdateTask then falls back to Session("EntryType") or 17.
        HttpContext.Current.Session("EditEntryType") = Nothing
        HttpContext.Current.Session("TasksGetExisting") = dtTasks

    End Sub
#End Region

    ''' <summary>
    ''' These attributes are added on every request before rendering. Each autocomplete box names
    ''' the session table it searches, and any "[" typed into a box clears it. Blur hides the shared
    ''' lstMatch list.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        txtAssignedTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksTableAjax',true)")
        txtAssignedTo.Attributes.Add("autocomplete", "off")
        txtAssignedTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtAssignedTo')")

        txtSelectExisting.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksGetExisting',true)")
        txtSelectExisting.Attributes.Add("autocomplete", "off")
        txtSelectExisting.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtSelectExisting')")

    End Sub

    <WebMethod()> _
    Public Shared Sub fp_DeleteTask(ByVal args As String)
        Dim obj As ToDoLists = Nothing
        Dim lb_RetVal As Boolean
        If HttpContext.Current.Session("ID") <> HttpContext.Current.Session.SessionID Then Exit Sub
        If Not CBool(HttpContext.Current.Session("giToDo_AllowDelete")) Then Exit Sub
        If HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False AndAlso Not ToDo_frmTasks.fp_IsOwnTask(args.Trim()) Then Exit Sub
        If obj Is Nothing Then
            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                obj = New ToDoLists(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), BQWS_ToDoLists.DataBaseType.SQL)
            Else
                obj = New ToDoLists(DirectCast(HttpContext.Current.Session("cnGlobal"), OleDbConnection), BQWS_ToDoLists.DataBaseType.MSAccess)

            End If
        End If
        lb_RetVal = obj.DeleteEntry(args.Trim())
    End Sub

    Protected Sub gridToDoLists_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridToDoLists.ItemDataBound


        ' Only data rows are changed here. Header and footer rows skip this block.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(10).Enabled = Session("giToDo_AllowDelete")
            If e.Item.Cells(6).Text = "0" Then
                e.Item.Cells(6).Text = "High"
            ElseIf e.Item.Cells(6).Text = "1" Then
                e.Item.Cells(6).Text = "Medium"
            ElseIf e.Item.Cells(6).Text = "2" Then
                e.Item.Cells(6).Text = "Low"
            End If

            Dim ldeBtnDel As LinkButton = CType(e.Item.FindControl("imgDeleteButton"), LinkButton)
            ldeBtnDel.Attributes.Add("onclick", "javascript: return getRow(this,'" + e.Item.Cells(1).Text() + "');")

            If Not (Session("giToDo_AllowDelete")) Then
                ldeBtnDel.Enabled = False
                ldeBtnDel.ToolTip = "Delete disabled due to security reason"
            End If


            Dim ls_EntrTypeValue As String = ""
            ls_EntrTypeValue = e.Item.Cells.Item(2).Text
            ' Each known entry type code is replaced with icon markup; any other code is shown as
            ' it is. fp_DetermineEntryType matches these exact strings to recover the code, so the
            ' two must be changed together.
            If ls_EntrTypeValue = "0" Then
                e.Item.Cells.Item(2).Text = "<img src=../Theme/CustomImages/profile.png border=0/>"
            End If
            If ls_EntrTypeValue = "1" Then
                e.Item.Cells.Item(2).Text = "<img src=../Theme/CustomImages/suppliers.png border=0/>"
            End If
            If ls_EntrTypeValue = "2" Then
                e.Item.Cells.Item(2).Text = "<img src=../Theme/CustomImages/clients.png border=0/>"
            End If
            If ls_EntrTypeValue = "3" Then
                e.Item.Cells.Item(2).Text = "<img src=../Theme/CustomImages/projects.png border=0/>"
            End If
            If ls_EntrTypeValue = "17" Then
                e.Item.Cells.Item(2).Text = "<img src=../Theme/CustomImages/general.png border=0/>"
            End If
        End If

        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(6).ToolTip = "Task Priority"
        End If

    End Sub
    ''' <summary>
    ''' The grid is reloaded for the new page. Its page index is set here and again in BindGrid. The
    ''' page returns to the grid view with Clone hidden, and any error is swallowed.
    ''' </summary>
    Protected Sub gridToDoLists_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridToDoLists.PageIndexChanged
        Try
            gridToDoLists.CurrentPageIndex = e.NewPageIndex
            fp_getDetailsInGrid(e.NewPageIndex)
            HideControls("Hide Edit Panel")
            HideControls("First Load")

        Catch
        End Try
    End Sub
    Protected Sub gridToDoLists_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridToDoLists.PreRender
        ' gp_SpanDataGridFooter runs on the grid after the data binding of this request.
        gp_SpanDataGridFooter(gridToDoLists)
    End Sub

    Protected Sub gridToDoLists_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridToDoLists.SelectedIndexChanged
        Session("ToDoMode") = "Edit"
        hdnIsExistingTaskGUID.Value = gridToDoLists.SelectedItem.Cells(1).Text
        ViewState("ExistingTaskGuid") = gridToDoLists.SelectedItem.Cells(1).Text
        fp_DetermineEntryType(gridToDoLists.SelectedItem.Cells(2).Text)
        fp_PopulateFormFields(True, True, ViewState("ExistingTaskGuid"), False)
        HideControls("Hide Grid")
        ' Clearing this lets fp_UpdateTask use EditEntryType, which is the selected row's own
        ' type.
        Session("EntryType") = Nothing
    End Sub

    ''' <summary>
    ''' The icon markup from gridToDoLists_ItemDataBound is turned back into an entry type code.
    ''' Markup that does not match leaves EditEntryType unchanged.
    ''' </summary>
    Private Sub fp_DetermineEntryType(Optional ByVal pEntryImagename As String = "")
        Select Case pEntryImagename
            Case "<img src=../Theme/CustomImages/profile.png border=0/>"
                Session("EditEntryType") = 0
            Case "<img src=../Theme/CustomImages/suppliers.png border=0/>"
                Session("EditEntryType") = 1
            Case "<img src=../Theme/CustomImages/clients.png border=0/>"
                Session("EditEntryType") = 2
            Case "<img src=../Theme/CustomImages/projects.png border=0/>"
                Session("EditEntryType") = 3
            Case "<img src=../Theme/CustomImages/general.png border=0/>"
                Session("EditEntryType") = 17
        End Select

    End Sub
    Private Sub fp_Return()
        HideControls("Hide Edit Panel")
        ' Response.Redirect ends the current request, so the page is reloaded fresh in grid view.
        Response.Redirect("Tasks.aspx")
    End Sub

    Protected Sub cmdReturn_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdReturn.Click
        fp_Return()
    End Sub
    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkReturn.Click
        fp_Return()
    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdUpdate.Click
        ' HideControls("Hide Grid") runs again after the save, so the edit panel stays in view
        ' even when validation stops the save early.
        fp_UpdateTask()
        HideControls("Hide Grid")
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUpdate.Click
        fp_UpdateTask()
        HideControls("Hide Grid")
    End Sub

    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNew.Click
        fp_New()
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        fp_New()
    End Sub

    Private Sub fp_New()
        ' The mode must be set before HideControls, which reads it to hide Clone for a new task.
        Session("ToDoMode") = "New"
        fp_NewTask()
        HideControls("Hide Grid")
    End Sub

    Private Sub fp_Close()
        ' The LogoutNavigator script runs when the page reloads. cmdClose also has a client-side
        ' window.close from fp_ControlAttributes.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub

    Protected Sub chkActiveOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkActiveOnly.CheckedChanged
        ' The grid is rebound from page 0 with the active-only filter read from the checkbox.
        fp_getDetailsInGrid()
        HideControls("Hide Edit Panel")
        HideControls("First Load")
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips the order, and a new column starts ascending. For
    ''' example, the first Subject click sorts "Subject ASC" and the second sorts "Subject DESC".
    ''' The query is rebuilt with the same filters as BindGrid plus an ORDER BY, and the current
    ''' page is bound.
    ''' </summary>
    Protected Sub gridToDoLists_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridToDoLists.SortCommand
        Dim f_tasks As New DataTable
        Dim sortExpression As String
        Try

            If Session("fs_LastSortField_TODO") = e.SortExpression.ToString Then
                If Session("fs_LastSortOrder_TODO") = "ASC" Then
                    sortExpression = e.SortExpression.ToString & " DESC"
                    Session("fs_LastSortOrder_TODO") = "DESC"
                Else
                    sortExpression = e.SortExpression.ToString & " ASC"
                    Session("fs_LastSortOrder_TODO") = "ASC"
                End If
            Else
                sortExpression = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder_TODO") = "ASC"
            End If

            Session("fs_LastSortField_TODO") = e.SortExpression.ToString

            Session("fs_OrderBy_TODO") = "ORDER BY " & sortExpression
            Dim ls_SQL As String = ""

            Session("fs_sSQL_TODO") = "SELECT * FROM ToDoTable WHERE 1=1 "
            If chkActiveOnly.Checked Then
                Session("fs_sSQL_TODO") += " AND Status = 'Active' "
            End If

            If Session("giToDo_AllowRUDForAllEmpData") = False Then
                Session("fs_sSQL_TODO") += " AND (OwnerID = '" + Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" + Session("gs_UserID").ToString.Replace("'", "''") & "')"
            End If
            If Request.QueryString("pParticularLinkedRecordID") <> "" Then

                Session("fs_sSQL_TODO") += " AND LinkedRecordID = '" & Request.QueryString("pParticularLinkedRecordID").Trim.Replace("'", "''") & "' "
                ' Entry type 17 (general) adds no EntryType filter. Other values go through CInt,
                ' so a non-numeric value raises an error that reaches gp_ExceptionHandler.
                If Not (Request.QueryString("EntryType").ToString() = "17") Then
                    Session("fs_sSQL_TODO") += " AND EntryType = " & CInt(Request.QueryString("EntryType").Trim) & " "
                End If
            End If
            Session("fs_sSQL_TODO") += Session("fs_OrderBy_TODO") & ";"

            ' The query uses the grid's current page index and the session's MaximumRecords rather
            ' than fs_MaxRecords.
            f_tasks = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), Session("fs_sSQL_TODO"), CType(gridToDoLists.CurrentPageIndex, Short), 20, Session("MaximumRecords"), False)

            gridToDoLists.DataSource = f_tasks
            gridToDoLists.DataBind()

            Session("fs_LastSortField_TODO") = e.SortExpression.ToString
            gridToDoLists.SelectedIndex = 0

            ' The sort expression is saved as the user's GRIDSORTFIELD_TODOTASKS setting.
            gf_WriteSettings(CType(Session("cnGlobal"), _
                     OleDbConnection), "GRIDSORTFIELD_TODOTASKS", _
                     sortExpression, True, Session("gs_UserID").ToUpper)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
        ' This line is outside the Try block, so the grid view is restored even when sorting
        ' fails.
        HideControls("Hide Edit Panel")
    End Sub

    Protected Sub cmbEntryType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbEntryType.SelectedIndexChanged
        ' Postbacks from controls inside the edit form restore the edit-panel layout so the form
        ' stays shown.
        HideControls("Hide Grid")
    End Sub

    Protected Sub txtAssignedTo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAssignedTo.TextChanged
        HideControls("Hide Grid")
    End Sub

    Protected Sub txtSelectExisting_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSelectExisting.TextChanged
        HideControls("Hide Grid")
    End Sub

    Protected Sub lnkPrintToDoEntrType_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintToDoEntrType.Click
        ' After the report opens, the page returns to whichever view the panel's display style
        ' shows.
        gp_OpenReport("To-Do Tasks By Entry Type", Session, Page, True, False)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")

        End If
    End Sub

    Protected Sub lnkPrintToDoPriority_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs) Handles lnkPrintToDoPriority.Command
        ' Same as the entry-type report: the report is opened, then the current view is restored
        ' from the panel's display style.
        gp_OpenReport("To-Do Tasks By Priority", Session, Page, True, False)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")

        End If
    End Sub


End Class
