Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Script.Serialization
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.UI
Imports System.Globalization

''' <summary>
''' Page behind the calendar view. A first, non-postback load checks the session and permissions,
''' computes time-card security flags into Session, and caches project and activity lookup tables.
''' The shared web methods update Exchange appointments and create or update time entries from
''' calendar events. The page itself keeps no state between calls.
''' </summary>
Public Class CalendarMainView
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created only inside the first-load block of Page_Load. On postbacks it stays Nothing, so
    ''' fp_FillAjaxDataTableSessions may only be called after it has been assigned.
    ''' </summary>
    Private obj_GetDataTable As AJAXEngine.GetDataTables

    ''' <summary>
    ''' Order matters here: session check, client variables, permission checks, security
    ''' computation, client JSON, lookup tables, then view, date and increment defaults for the
    ''' client.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID differs from the current SessionID is treated as expired.
        ' Response.End stops the request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("../../default.aspx")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Runs on every request, postbacks included, before the first-load block.
        gp_AddGlobalClientVar(Page)


        If IsPostBack = False Then
            If Session("MainSecurity_TC") = False OrElse Session("giAllowToUseTC") = False OrElse Session("Module_AllowToUse_SV_Only") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' The comparison is case-insensitive through UCase, so "supervisor" is rejected too.
            ' The response ends before any security or lookup work.
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                Response.Write(gs_NotASupervisorFeatureMessage)
                Response.End()
            End If

            ' Only the provider value "JET" (any case) selects the MSAccess type. Every other
            ' value, including an unexpected one, selects SQL against the same
            ' Session("cnGlobal").
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If

            Me.fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_BuildClientSideSecurityJsonArray()
            fp_GetLastDisplaySettings()
            ' The culture's short date pattern is lowered and then cut to a two-digit year. For
            ' example "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            Me.currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            Me.currentDateString.Value = Me.currentDateString.Value.Replace("yyyy", "yy")
            ' Appending "" turns a missing session value into an empty string instead of Nothing.
            Me.hdn_LoggedInWebSuiteUserID.Value = HttpContext.Current.Session("gs_UserID") & ""

            fp_FillAjaxDataTableSessions()
            ' The view name is also copied to Session so other requests can read it.
            HiddenLastView.Value = ff_GetAppointmentDisplayView()
            Session("HiddenLastView") = HiddenLastView.Value
            ' Today's date is the default. A non-empty Session("txtGotoDate") from an earlier
            ' visit replaces it.
            Me.txtGotoDate.Text = Now.Date
            If Session("txtGotoDate") & "" <> "" Then
                Me.txtGotoDate.Text = Session("txtGotoDate")
            End If
            Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, ""))
            If Session("MinTimeIncrement") = "" Then
                Session("MinTimeIncrement") = "0.25"
            End If
            MinTimeIncrement.Value = Session("MinTimeIncrement")
        End If
    End Sub

    ''' <summary>
    ''' Maps the per-user APPOINTMENT_DEFAULTVIEW setting to a calendar view name. For example "1"
    ''' gives "month" and "5" gives "agendaDay". "0", "4" and any unrecognised value all give
    ''' "agendaWeek".
    ''' </summary>
    Private Function ff_GetAppointmentDisplayView() As String
        Dim lsDefaultView As String = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "APPOINTMENT_DEFAULTVIEW", "0", True, HttpContext.Current.Session("gs_UserID").ToUpper())

        If lsDefaultView = "0" Then
            ff_GetAppointmentDisplayView = "agendaWeek"
        ElseIf lsDefaultView = "1" Then
            ff_GetAppointmentDisplayView = "month"
        ElseIf lsDefaultView = "2" Then
            ff_GetAppointmentDisplayView = "basicWeek"
        ElseIf lsDefaultView = "3" Then
            ff_GetAppointmentDisplayView = "basicDay"
        ElseIf lsDefaultView = "4" Then
            ff_GetAppointmentDisplayView = "agendaWeek"
        ElseIf lsDefaultView = "5" Then
            ff_GetAppointmentDisplayView = "agendaDay"
        Else
            ff_GetAppointmentDisplayView = "agendaWeek"
        End If
    End Function

    ''' <summary>
    ''' Session-enabled web method, also called directly by the calendar-event method at the end of
    ''' the class. It stores one token per user: "-1" when isViewByProjName is True, "0" otherwise.
    ''' Any exception is swallowed, so a failed write never stops the caller.
    ''' </summary>
    <System.Web.Services.WebMethod(True)> _
    Public Shared Sub fp_SaveDisplaySettings(isViewByProjName)
        Dim DisplaySettings As String
        Dim milksessionuid As String

        Try
            milksessionuid = HttpContext.Current.Session("gs_UserID").ToUpper
            DisplaySettings = ""
            ' DisplaySettings starts empty, so the stored value is exactly "-1" or "0".
            ' fp_GetLastDisplaySettings reads it back as arry(0).
            DisplaySettings = DisplaySettings & If(isViewByProjName = True, "-1", "0")
            gf_WriteSettings(HttpContext.Current.Session("cnGlobal"), "APPT_DisplaySettings", DisplaySettings, True, milksessionuid)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Restores chkMatchByName from the stored APPT_DisplaySettings token. "-1" converts to Checked
    ''' = True and "0" to False.
    ''' </summary>
    Private Sub fp_GetLastDisplaySettings()
        Dim milksessionuid As String = UCase(Session("gs_UserID"))
        Dim DisplaySettings As String
        Dim arry() As String
        Try
            DisplaySettings = gf_GetSettings(Session("cnGlobal"), "APPT_DisplaySettings", "0", True, milksessionuid)
            arry = Split(DisplaySettings, " .| ")
            If UBound(arry) >= 0 Then
                chkMatchByName.Checked = arry(0)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Attaches client-side lookup handlers on every request, postbacks included, just before
    ''' rendering.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim lsClientID As String = String.Empty
        Dim lsClientName As String = String.Empty

        lsClientID = Session("gs_UserID")
        lsClientName = ""

        Me.txtProjectID_SaveTE.Attributes.Add("autocomplete", "off")
        ' The string 'TcSVProjectTableAJAX' names the session key filled by
        ' fp_FillAjaxDataTableSessions. The client script uses it to look up matches while the
        ' user types a project ID.
        Me.txtProjectID_SaveTE.Attributes.Add("onkeyup", "javascript:BindScriptToProjectTextBox(this,event,'TcSVProjectTableAJAX',false,document.getElementById('txtProjectID_SaveTE'),document.getElementById('txtProjectName'),'txtProjectName',1);skipWarning=true;")
        Me.txtProjectID_SaveTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID_SaveTE');")

        Me.txtActivityID_SaveTE.Attributes.Add("autocomplete", "off")
        ' Activity lookups go through Act_Engine.aspx with the 'TcSVActivityTableAJAX' session
        ' key. Leaving either field hides the shared lstMatch list.
        Me.txtActivityID_SaveTE.Attributes.Add("onkeyup", "javascript:GetItemsGeneral(this,event,'../../TimeExpense/Script/Act_Engine.aspx?','TcSVActivityTableAJAX',false,document.getElementById('txtActivityID_SaveTE'),document.getElementById('txtActivityID_SaveTE'),'chkBillable',2);skipWarning=true;")
        Me.txtActivityID_SaveTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivityID_SaveTE');")
        ' Returning false stops the link's own navigation after the help page is opened.
        Me.lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/appointments.htm','false');return false;")
    End Sub

    ''' <summary>
    ''' Rebuilds the cached lookup tables used by the project and activity boxes. It clears the old
    ''' tables and the LastAjax* keys first, so no previous selection carries into this page. It
    ''' needs obj_GetDataTable already created and the security flags already in Session.
    ''' </summary>
    Private Sub fp_FillAjaxDataTableSessions()

        Session("TcSVProjectTableAJAX") = Nothing
        Session("TcSVActivityTableAJAX") = Nothing

        Context.Session("LastAjaxSenderID") = Nothing
        Context.Session("LastAjaxEmployeeID") = Nothing
        Context.Session("LastAjaxProjectID") = Nothing
        Context.Session("LastAjaxFilterOn") = Nothing
        Context.Session("LastAjaxActivityID") = Nothing


        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        ' Each project row's display text joins ID and name with " |. ". For example project "P1"
        ' named "Design" shows as "P1 |. Design".
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' A session MaximumRecords overrides the cap. Without one, 1000 rows are allowed.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        ' These flags are the ones fp_GetTimeCardUserSecurity just wrote. They control which
        ' projects and activities the current user may see.
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTE_ApplyPConEC")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        ' Only active projects and activities are cached, under the keys that the PreRender
        ' handlers pass to the client scripts.
        Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)
        Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.None, "", 999)

    End Sub

    ''' <summary>
    ''' Creates a new time entry from a calendar event. It validates, works out billable status and
    ''' duration, fills accounts, class and classification, inserts, then tags the Exchange
    ''' appointment with the new TEID. Results are strings: "TimeEntrySuccess:Insert:&lt;TEID&gt;"
    ''' or "TimeEntryFail:Insert:&lt;message&gt;".
    ''' </summary>
    Public Shared Function SaveTimeEntry(ByVal pAppointmentID As String, pTEID As String, ByVal pTEdate As String, ByVal pEmployeeID As String, ByVal pActivityID As String, _
                                           ByVal paHours As String, ByVal pProjectID As String, ByVal pDescription As String, _
                                           ByVal pMemo As String, ByVal pStartTime As String, ByVal pEndTime As String, ByVal pBillable As String, pApproved As String, ByVal pStartDate As Date, _
                                           ByVal pEndDate As Date) As String

        Dim retVal As Boolean = True

        Dim voObject1 As WebSuite.BQWS_TimeEntry.TimeEntry = Nothing
        Dim lsReturnMessage As String
        Dim strStartTime As Date
        Dim strEndtime As Date

        ' Everything after this uses voObject1 without a Nothing check. The rules call must
        ' therefore leave it set, with ProjectTable filled, whenever it returns an empty message.
        lsReturnMessage = gf_CheckTimeEntryRules(voObject1, pTEdate, pEmployeeID, pActivityID, paHours, pProjectID, pDescription, pMemo, pTEID)

        If Not lsReturnMessage = "" Then
            Return "TimeEntryFail:Insert:" & lsReturnMessage
        End If

        If Not voObject1.ActivityTable Is Nothing Then
            If voObject1.ActivityTable.Rows.Count > 0 Then
                voObject1.Billable = CInt(voObject1.ActivityTable.Rows(0)("ActivityBillable"))
            End If
        End If

        Dim sqlActivBill As String = ""
        Dim billActivityValue As String = ""
        Dim billProjectValue As String = ""
        Dim rowProject() As DataRow
        ' Single quotes are doubled for the DataTable filter, so "O'Neil" matches as 'O''Neil'.
        ' Without this the filter expression would break.
        rowProject = voObject1.ProjectTable.Select("ProjectID='" & Replace(pProjectID, "'", "''") & "'")

        ' A project whose ProjectControlOff is "-1" skips the ProjectControl lookup below.
        If rowProject.Length > 0 Then billProjectValue = rowProject(0).Item("ProjectControlOff") & ""

        ' When security setting 22 of the time-entry module is False, billable comes from the
        ' employee's control row for this activity. Otherwise it comes from the project's control
        ' row, unless project control is off.
        If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22) = False Then
            sqlActivBill = "SELECT Billable FROM EmployeeControl WHERE ControlType=2 AND EmployeeID ='" & Replace(pEmployeeID.Trim, "'", "''") & "' AND ControlID = '" & Replace(pActivityID, "'", "''") & "';"
            billActivityValue = gf_ExecuteQueryScalar(sqlActivBill, HttpContext.Current.Session("cnGlobal"))
        Else
            If Not billProjectValue = "-1" Then
                sqlActivBill = "SELECT Billable FROM ProjectControl WHERE ControlType=2 AND ProjectID ='" & Replace(pProjectID, "'", "''") & "' AND ControlID = '" & Replace(pActivityID, "'", "''") & "';"
                billActivityValue = gf_ExecuteQueryScalar(sqlActivBill, HttpContext.Current.Session("cnGlobal"))
            End If
        End If


        ' Precedence: a control-table value wins. "0" means not billable and any other non-empty
        ' value means billable. Only without one does pBillable apply: "False" gives 0 and
        ' anything else -1. An empty pBillable keeps the activity default.
        If billActivityValue <> "" Then
            If billActivityValue = "0" Then
                voObject1.Billable = "0"
            Else
                voObject1.Billable = "-1"
            End If
        ElseIf pBillable <> "" Then
            voObject1.Billable = IIf(pBillable = False, 0, -1)
        End If

        'Minimum Time Increment
        HttpContext.Current.Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, ""))
        ' The session value is refreshed from settings on every save, and an empty result falls
        ' back to "0.25".
        If HttpContext.Current.Session("MinTimeIncrement") = "" Then
            HttpContext.Current.Session("MinTimeIncrement") = "0.25"
        End If

        voObject1.MinimumTimeIncrement = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(HttpContext.Current.Session("MinTimeIncrement"))))
        ' StartTime and StopTime carry today's date plus the given times. The duration below is
        ' computed separately from pStartDate and pEndDate.
        voObject1.StartTime = (Now.ToShortDateString & " " & pStartTime).ToString()
        voObject1.StopTime = (Now.ToShortDateString & " " & pEndTime).ToString()
        Dim aHoursTime As String = "0"

        ' If either time fails to parse, aHoursTime stays "0". When the end date is later than the
        ' start date, each time is moved onto its own date so an overnight span comes out
        ' positive. For example 22:00 to 01:30 next day gives 03:30:00 instead of -20:30:00.
        If DateTime.TryParse(pStartTime, strStartTime) AndAlso _
           DateTime.TryParse(pEndTime, strEndtime) Then
            If DateTime.Compare(pEndDate, pStartDate) > 0 Then
                strStartTime = CDate(pStartDate.ToShortDateString & " " & pStartTime)
                strEndtime = CDate(pEndDate.ToShortDateString & " " & pEndTime)
            End If
            Dim difference As TimeSpan = strEndtime - strStartTime
            ' Hours come from the truncated TotalHours, so spans over a day keep all their hours.
            ' For example 26.5 hours formats as "26:30:00". Minutes and seconds are the leftover
            ' components.
            Dim hours As Integer = CInt(Math.Truncate(difference.TotalHours))
            Dim minutes As Integer = difference.Minutes
            Dim seconds As Integer = difference.Seconds
            aHoursTime = hours.ToString("00") & ":" & minutes.ToString("00") & ":" & seconds.ToString("00")
        End If

        Dim lsHours As String = "0"

        lsHours = gf_ConvertTimeInToDecimal(aHoursTime, 2)

        ' The setting's default "-1" converts to True. When it is on and the hours are positive,
        ' StopTime becomes StartTime plus the decimal hours. For example 22:00 plus 3.5 gives
        ' 01:30, matching the duration even across midnight.
        If CBool(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "")) = True Then
            Dim TIncr As Double = 0
            TIncr = lsHours
            If TIncr > 0 Then
                voObject1.StopTime = voObject1.StartTime?.AddHours(TIncr)
            End If
        End If
        ' The actual hours and the entry hours both start from the same computed value on insert.
        voObject1.aHours = gf_ConvertUSNumToGlobalDecimal(lsHours)
        voObject1.TEHours = gf_ConvertUSNumToGlobalDecimal(lsHours)

        ' A non-numeric setting value is treated as 0. Any non-zero number turns
        ' EvaluateApplyToBHoursOnly on.
        Dim lsEvB As String = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")

        If IsNumeric(lsEvB) = False Then
            lsEvB = 0
        End If

        If CInt(lsEvB) = 0 Then
            voObject1.EvaluateApplyToBHoursOnly = False
        Else
            voObject1.EvaluateApplyToBHoursOnly = True
        End If

        ' The project's first row supplies income account, expense account and class. The activity
        ' block below fills only whichever of these is still empty, and always copies Other1
        ' through Other6.
        If voObject1.ProjectTable IsNot Nothing Then
            If voObject1.ProjectTable.Rows.Count > 0 Then
                voObject1.TEIncomeAccountID = voObject1.ProjectTable.Rows(0)("IncomeAccountID") & ""
                voObject1.TEExpenseAccountID = voObject1.ProjectTable.Rows(0)("ExpenseAccountID") & ""
                voObject1.ClassID = If(voObject1.ProjectTable.Rows(0)("ClassID").ToString = "", String.Empty, voObject1.ProjectTable.Rows(0)("ClassID").ToString)
            End If
        End If

        If Not voObject1.ActivityTable Is Nothing Then
            If voObject1.ActivityTable.Rows.Count > 0 Then
                If voObject1.TEIncomeAccountID = String.Empty Then
                    voObject1.TEIncomeAccountID = voObject1.ActivityTable.Rows(0)("IncomeAccountID") & ""
                End If
                If voObject1.TEExpenseAccountID = String.Empty Then
                    voObject1.TEExpenseAccountID = voObject1.ActivityTable.Rows(0)("ExpenseAccountID") & ""
                End If
                If voObject1.ClassID = String.Empty Then
                    voObject1.ClassID = voObject1.ActivityTable.Rows(0)("ClassID").ToString
                End If
                voObject1.Other1 = voObject1.ActivityTable.Rows(0)("Other1") & ""
                voObject1.Other2 = voObject1.ActivityTable.Rows(0)("Other2") & ""
                voObject1.Other3 = voObject1.ActivityTable.Rows(0)("Other3") & ""
                voObject1.Other4 = voObject1.ActivityTable.Rows(0)("Other4") & ""
                voObject1.Other5 = voObject1.ActivityTable.Rows(0)("Other5") & ""
                voObject1.Other6 = voObject1.ActivityTable.Rows(0)("Other6") & ""
            End If
        End If

        ' The SFS classification is tried first. gf_GetClassification is used only when that comes
        ' back empty.
        voObject1.TEClassification = gf_CheckSFSClassification(pProjectID, pActivityID, pEmployeeID)
        If voObject1.TEClassification = "" Then
            voObject1.TEClassification = gf_GetClassification(voObject1.TEClassification, pProjectID, pEmployeeID)
        End If

        ' Approval is set only when pApproved is given, the user holds giAllowToApproveTEs, and
        ' the value converts to True. A "False" leaves the entry's default approval untouched. A
        ' value that can't convert to Boolean throws.
        If pApproved <> "" AndAlso HttpContext.Current.Session("giAllowToApproveTEs") = True Then
            If CBool(pApproved) = True Then
                voObject1.IsApproved = True
                voObject1.ApprovedBy = HttpContext.Current.Session("gs_UserID")
                voObject1.ApprovalStatus = 2
            End If
        End If

        ' The date is handed over wrapped in # characters, so a date text d becomes "#d#".
        voObject1.TEDate = "#" & pTEdate & "#"
        voObject1.EmployeeID = pEmployeeID.Trim
        voObject1.ActivityID = pActivityID.Trim
        voObject1.ProjectID = pProjectID.Trim


        ' Client text is HTML-decoded before gf_CleanString, so an entity such as &amp; is cleaned
        ' as the character it stands for.
        voObject1.Description = gf_CleanString(HttpUtility.HtmlDecode(pDescription.Trim()))
        voObject1.Memo = gf_CleanString(HttpUtility.HtmlDecode(pMemo.Trim()))

        ' The Exchange appointment is tagged only when the insert reports True. The returned
        ' message then decides success.
        retVal = voObject1.InsertTimeEntry("TODO")
        If retVal Then

            Try
                ' Extended property "TEID" in a fixed property set, stored as a string array.
                ' Writing the new TEID onto the appointment links the calendar item to its time
                ' entry. A later call can then pass that TEID and reach UpdateTimeEntry.
                Dim teidProperty As New ExtendedPropertyDefinition(Guid.Parse("0D3E2505-18E1-4D03-8C97-26ED90BB48DC"), "TEID", MapiPropertyType.StringArray)

                Dim service As ExchangeService = CoreEWS.ConnectToExchangeService()
                Dim appointment As Appointment = Appointment.Bind(service, New ItemId(pAppointmentID))
                appointment.SetExtendedProperty(teidProperty, voObject1.TEID.ToString)
                appointment.IsResponseRequested = False
                ' AlwaysOverwrite replaces server values, and SendToNone together with
                ' IsResponseRequested = False sends no meeting updates to attendees.
                appointment.Update(ConflictResolutionMode.AlwaysOverwrite, SendInvitationsOrCancellationsMode.SendToNone)
            Catch exError As Exception
                ' An Exchange failure is only shown. The time entry is already inserted, and the
                ' result below still depends on ReturnMessage.
                Alert.Show(exError.Message, "", False, "", "")
            End Try

            ' A new entry's save answers "Data saved successfully." (an update's "Data updated
            ' successfully."); any other message, such as a contract warning, goes back as a failure.
            If voObject1.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." Then
                Return "TimeEntrySuccess:Insert:" & voObject1.TEID.ToString
            Else
                Return "TimeEntryFail:Insert:" & voObject1.ReturnMessage.Trim
            End If
        Else
            ' The insert returned False, so its ErrorMessage is reported.
            Return "TimeEntryFail:Insert:" & voObject1.ErrorMessage.Trim
        End If

    End Function


    ''' <summary>
    ''' Edits an existing time entry. It validates, reloads the stored entry by TEID into a fresh
    ''' object, overwrites the edited fields, recomputes hours, applies approval changes with
    ''' workflow records, and updates only when the date is after the closing date. Results are
    ''' "TimeEntrySuccess:Update:&lt;TEID&gt;" or "TimeEntryFail:Update:&lt;message&gt;".
    ''' </summary>
    Public Shared Function UpdateTimeEntry(ByVal pAppointmentID As String, pTEID As String, ByVal pTEdate As String, ByVal pEmployeeID As String, ByVal pActivityID As String, _
                                       ByVal paHours As String, ByVal pProjectID As String, ByVal pDescription As String, _
                                       ByVal pMemo As String, ByVal pStartTime As String, ByVal pEndTime As String, ByVal pBillable As String, pApproved As String, ByVal pStartDate As Date, _
                                           ByVal pEndDate As Date) As String

        Dim aHourSum As Double
        Dim CostSum As Double
        Dim retVal As Boolean = True

        Dim voObject1 As WebSuite.BQWS_TimeEntry.TimeEntry = Nothing
        Dim lsReturnMessage As String
        Dim lbEditResult As Boolean
        Dim strStartTime As Date
        Dim strEndtime As Date

        lsReturnMessage = gf_CheckTimeEntryRules(voObject1, pTEdate, pEmployeeID, pActivityID, paHours, pProjectID, pDescription, pMemo, pTEID)

        If Not lsReturnMessage = "" Then
            Return "TimeEntryFail:Update:" & lsReturnMessage
        End If

        'Set Default General activity settings
        HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' A new object replaces whatever the rules check left in voObject1. TEID must be set
        ' before GetTimeEntryDetails so the stored entry is the one loaded.
        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            voObject1 = New WebSuite.BQWS_TimeEntry.TimeEntry(HttpContext.Current.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            voObject1 = New WebSuite.BQWS_TimeEntry.TimeEntry(HttpContext.Current.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        voObject1.TEID = pTEID
        ' The object ignores overtime rates only when the activity is one of the four defaults and
        ' the session flag is already True. All other cases set it False.
        If (pActivityID = HttpContext.Current.Session("gs_DefaultGENVAC") Or pActivityID = HttpContext.Current.Session("gs_DefaultGENSICK") Or pActivityID = HttpContext.Current.Session("gs_DefaultGENHOL") Or pActivityID = HttpContext.Current.Session("gs_DefaultGENCOMP")) And HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            voObject1.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            voObject1.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        ' The stored entry is loaded first, so each assignment after this overwrites a loaded
        ' value. Reversing the order would discard the edits.
        voObject1.GetTimeEntryDetails("")
        voObject1.EmployeeID = pEmployeeID.Trim
        voObject1.ActivityID = pActivityID.Trim
        voObject1.ProjectID = pProjectID.Trim

        ' FRMTIMECARD_B_HOURS_ONLY (default "0") drives EvaluateTEBillableOnly.
        ' FRMTIMECARD_EVALTEBILLABLEHRSONLY (default "-1", which is True) drives
        ' EvaluateApplyToBHoursOnly.
        voObject1.EvaluateTEBillableOnly = CBool(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", "0", False, ""))

        voObject1.EvaluateApplyToBHoursOnly = CBool(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, ""))


        aHourSum = voObject1.aHours
        CostSum = voObject1.aHours * voObject1.CostRate

        voObject1.ProjectTable = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'", 0, 10, 10, False)
        voObject1.ActivityTable = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM Activity WHERE ActivityID='" & Replace(pActivityID.Trim, "'", "''") & "'", 0, 10, 10, False)

        ' Rows(0) is read without a count check. The activity must exist, or this line throws. A
        ' DBNull tax rate becomes 0.0.
        If Not IsDBNull(voObject1.ActivityTable.Rows(0)("Tax1_Rate")) Then
            voObject1.Tax1 = CDbl(voObject1.ActivityTable.Rows(0)("Tax1_Rate"))
        Else
            voObject1.Tax1 = 0.0
        End If
        If Not IsDBNull(voObject1.ActivityTable.Rows(0)("Tax2_Rate")) Then
            voObject1.Tax2 = CDbl(voObject1.ActivityTable.Rows(0)("Tax2_Rate"))
        Else
            voObject1.Tax2 = 0.0
        End If
        If Not IsDBNull(voObject1.ActivityTable.Rows(0)("Tax3_Rate")) Then
            voObject1.Tax3 = CDbl(voObject1.ActivityTable.Rows(0)("Tax3_Rate"))
        Else
            voObject1.Tax3 = 0.0
        End If
        Dim EmployeeId = voObject1.EmployeeID
        voObject1.EmployeeTable = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(EmployeeId, "'", "''") & "'", 0, 10, 10, False)

        ' As in SaveTimeEntry, project values come first and activity values fill only the gaps.
        ' Other1 through Other6 always come from the activity.
        If voObject1.ProjectTable IsNot Nothing Then
            If voObject1.ProjectTable.Rows.Count > 0 Then
                voObject1.TEIncomeAccountID = voObject1.ProjectTable.Rows(0)("IncomeAccountID") & ""
                voObject1.TEExpenseAccountID = voObject1.ProjectTable.Rows(0)("ExpenseAccountID") & ""
                voObject1.ClassID = If(voObject1.ProjectTable.Rows(0)("ClassID").ToString = "", String.Empty, voObject1.ProjectTable.Rows(0)("ClassID").ToString)
            End If
        End If

        If Not voObject1.ActivityTable Is Nothing Then
            If voObject1.ActivityTable.Rows.Count > 0 Then
                If voObject1.TEIncomeAccountID = String.Empty Then
                    voObject1.TEIncomeAccountID = voObject1.ActivityTable.Rows(0)("IncomeAccountID") & ""
                End If
                If voObject1.TEExpenseAccountID = String.Empty Then
                    voObject1.TEExpenseAccountID = voObject1.ActivityTable.Rows(0)("ExpenseAccountID") & ""
                End If
                If voObject1.ClassID = String.Empty Then
                    voObject1.ClassID = voObject1.ActivityTable.Rows(0)("ClassID").ToString
                End If
                voObject1.Other1 = voObject1.ActivityTable.Rows(0)("Other1") & ""
                voObject1.Other2 = voObject1.ActivityTable.Rows(0)("Other2") & ""
                voObject1.Other3 = voObject1.ActivityTable.Rows(0)("Other3") & ""
                voObject1.Other4 = voObject1.ActivityTable.Rows(0)("Other4") & ""
                voObject1.Other5 = voObject1.ActivityTable.Rows(0)("Other5") & ""
                voObject1.Other6 = voObject1.ActivityTable.Rows(0)("Other6") & ""
            End If
        End If

        ' The description changes only for users allowed to edit it. It is decoded, cleaned and
        ' cut to 100 characters, so a 130-character text keeps its first 100. Otherwise the stored
        ' description stays.
        If HttpContext.Current.Session("gi_TEAllowDescriptionEdit") = True Then
            pDescription = gf_CleanString(HttpUtility.HtmlDecode(pDescription.Trim()))
            If pDescription <> String.Empty Then
                If pDescription.Length > 100 Then
                    pDescription = pDescription.Substring(0, 100)
                End If
            End If
            voObject1.Description = pDescription.Trim
        End If

        ' CInt(CBool(...)) gives -1 for "True" and 0 for "False". An empty value keeps the stored
        ' billable flag.
        If pBillable <> "" Then
            voObject1.Billable = CInt(CBool(pBillable))
        End If

        ' "15" is used when no SSTimeIncr is in the session.
        voObject1.SSTimeIncr = IIf(HttpContext.Current.Session("SSTimeIncr") Is Nothing, "15", HttpContext.Current.Session("SSTimeIncr"))

        'Minimum Time Increment
        If HttpContext.Current.Session("MinTimeIncrement") = "" Then
            HttpContext.Current.Session("MinTimeIncrement") = "0.25"
        End If

        ' Unlike SaveTimeEntry, this does not reread the setting. It uses the session value left
        ' by Page_Load or an earlier save, with "0.25" only when that is empty.
        voObject1.MinimumTimeIncrement = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(HttpContext.Current.Session("MinTimeIncrement"))))


        voObject1.StartTime = (Now.ToShortDateString & " " & pStartTime).ToString
        voObject1.StopTime = (Now.ToShortDateString & " " & pEndTime).ToString

        Dim aHoursTime As String = "0"


        ' Same duration rules as SaveTimeEntry. An unparsable time leaves "0", and a later end
        ' date moves each time onto its own date.
        If DateTime.TryParse(pStartTime, strStartTime) AndAlso _
       DateTime.TryParse(pEndTime, strEndtime) Then
            If DateTime.Compare(pEndDate, pStartDate) > 0 Then
                strStartTime = CDate(pStartDate.ToShortDateString & " " & pStartTime)
                strEndtime = CDate(pEndDate.ToShortDateString & " " & pEndTime)
            End If
            Dim difference As TimeSpan = strEndtime - strStartTime
            Dim hours As Integer = CInt(Math.Truncate(difference.TotalHours))
            Dim minutes As Integer = difference.Minutes
            Dim seconds As Integer = difference.Seconds
            aHoursTime = hours.ToString("00") & ":" & minutes.ToString("00") & ":" & seconds.ToString("00")
        End If

        Dim lsHours As String = "0"

        lsHours = gf_ConvertTimeInToDecimal(aHoursTime, 2)

        ' Same START_STOP setting as in SaveTimeEntry. Despite the variable name, it decides
        ' whether StopTime is rebuilt from StartTime plus the hours.
        Dim lsEvB As String = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "")

        If CBool(lsEvB) = True Then
            Dim TIncr As Double = 0
            TIncr = lsHours
            If TIncr > 0 Then
                voObject1.StopTime = voObject1.StartTime?.AddHours(TIncr)
            End If
        End If

        If voObject1.aHours = voObject1.TEHours Then
            voObject1.TEHours = gf_ConvertUSNumToGlobalDecimal(lsHours)
        End If
        voObject1.aHours = gf_ConvertUSNumToGlobalDecimal(lsHours)

        voObject1.Flag1 = 0
        voObject1.Flag2 = 0
        voObject1.Flag3 = 0
        voObject1.TEDate = "#" & pTEdate & "#"
        voObject1.FirstDayOfWeek = HttpContext.Current.Session("FirstDayOfWeek")
        voObject1.Memo = gf_CleanString(HttpUtility.HtmlDecode(pMemo.Trim()))
        lbEditResult = If(pApproved <> "", CBool(pApproved), CBool(voObject1.IsApproved))
        ' The comparison uses CInt, where True is -1 and False is 0. Approval changes only when it
        ' actually differs and the user holds giAllowToApproveTEs. ApprovalStatus becomes 2 when
        ' approved and 0 when not.
        If voObject1.IsApproved <> CInt(lbEditResult) AndAlso HttpContext.Current.Session("giAllowToApproveTEs") = True Then
            voObject1.IsApproved = CInt(lbEditResult)
            voObject1.ApprovedBy = UCase(HttpContext.Current.Session("gs_UserID"))
            voObject1.ApprovalStatus = IIf(lbEditResult = False, 0, 2)

            If lbEditResult = True Then
                ' The workflow record is written with code 2 when approving and code 5 when
                ' unapproving, both under the current user.
                gf_WriteToWorkFlow(voObject1.TEID.ToString, 8, 2, HttpContext.Current.Session("gs_UserID"), HttpContext.Current.Session("gs_UserID") & "", "",
                "Billing and Payroll", Nothing, Nothing, "", -1)
            Else
                gf_WriteToWorkFlow(voObject1.TEID.ToString, 8, 5, HttpContext.Current.Session("gs_UserID"), HttpContext.Current.Session("gs_UserID") & "", "",
                "Billing and Payroll", Nothing, Nothing, "", -1)
            End If
        End If


        retVal = False
        ' The entry date must be strictly after gs_ClosingDate, so an entry dated on the closing
        ' date itself is refused. CDate throws on an unparsable date.
        If CDate(pTEdate) > CDate(HttpContext.Current.Session("gs_ClosingDate")) Then
            retVal = voObject1.UpdateTimeEntry(aHourSum)
        Else
            Return "TimeEntryFail:Update:Time Entries with date prior to the closing date are not permitted."
        End If

        If retVal Then
            ' Only the exact text "Data updated successfully." (any case) counts as success. Any
            ' other message is returned as a failure.
            If voObject1.ReturnMessage.Trim.ToUpper = "DATA UPDATED SUCCESSFULLY." Then
                Return "TimeEntrySuccess:Update:" & voObject1.TEID.ToString
            Else
                Return "TimeEntryFail:Update:" & voObject1.ReturnMessage.Trim
            End If
        Else
            Return "TimeEntryFail:Update:" & voObject1.ErrorMessage.Trim
        End If

    End Function

    ''' <summary>
    ''' Computes time-card permission flags into Session and ViewState. Everything first gets
    ''' permissive defaults, and a few restriction flags start False. For SUPERVISOR the defaults
    ''' stand. Otherwise a pipe-separated security string for module 8 is read, and when security is
    ''' on, each bit can clear a permission or set a restriction. Module 31 then drives
    ''' gi_AllowProjectControl.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim holdSBit As String = ""
        Dim SBit() As Byte
        Dim Index As Int16
        Dim UpperBound As Int16
        Dim CurrentBit As Int16
        Dim TimeCardSBit() As Byte

        ' ReDim 38 gives 39 slots, indices 0 to 38.
        ReDim SBit(38)
        Session("giAllowToUseTC") = True
        Session("Module_AllowToUse_SV_Only") = True
        Session("Module_AllowToUse_STC_Only") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("giTEAllowBatchChange") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("gi_TEShowClassification") = True
        Session("giTE_SkipEmployeeControl") = True
        Session("fbAllowCopyPate") = True
        Session("gi_TEHideCostRate") = False
        Session("gi_TEShowCustom_1") = True
        Session("gi_TEShowCustom_2") = True
        Session("gi_TEShowCustom_3") = True
        Session("giTE_ApplyPConEC") = False

        Session("giTE_SelfEditingOnly") = False

        ViewState("giTE_HideIncomeAccount") = False

        ViewState("giTE_HideExpenseAccount") = False

        Session("gi_TEAllow_RUD_ProjMgrOnly") = False


        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If

        ' Every bit starts at 1, so a position missing from the stored string counts as allowed.
        For Index = 0 To SBit.Length - 1
            SBit(Index) = CByte("1")
        Next

        holdSBit = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)


        ' Each Replace pass skips overlapping matches, so runs of empty slots need repeats.
        ' "0|||1" becomes "0|1||1" after one pass and "0|1|1|1" after two, and each empty slot
        ' then reads as 1.
        holdSBit = holdSBit.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' A string that starts with a pipe is assumed to end with one too, and both are dropped.
        ' "|1|0|" becomes "1|0".
        If Left(holdSBit, 1) = "|" Then
            holdSBit = Mid(holdSBit, 2, holdSBit.Length - 2)
        End If
        CurrentBit = 0
        UpperBound = Len(Trim(holdSBit)) - 1
        ' Each value is one character followed by a pipe, so every second character is read.
        ' "1|0|1" sets SBit(0)=1, SBit(1)=0 and SBit(2)=1.
        For Index = 0 To UpperBound Step 2
            ' The slot is reset to 1 first, so a non-digit character that CByte rejects leaves 1.
            ' A position past index 38 throws, the error is caught and it is ignored.
            Try
                SBit(CurrentBit) = CByte("1")
            Catch
            End Try
            Try
                SBit(CurrentBit) = CByte(holdSBit.Substring(Index, 1))
            Catch
            End Try
            CurrentBit = CurrentBit + 1
        Next
        ' With gb_SecurityOn not True, the bits are never applied and every default from above
        ' stands.
        If Session("gb_SecurityOn") = True Then

            ' For most bits, 0 removes a permission. Bits 26 and 34 to 38 work the other way: 1
            ' switches a restriction on. Bits 5, 23, 24, 25 and 33 are not read here.
            If SBit(0) = 0 Then Session("giAllowToUseTC") = False

            If SBit(1) = 0 Then Session("giTEAllowUpdate") = False
            If SBit(2) = 0 Then Session("giTEAllowDelete") = False
            If SBit(3) = 0 Then Session("giTEAllowAddNew") = False
            If SBit(4) = 0 Then Session("giTERUDNUrTEs") = False
            If SBit(6) = 0 Then Session("giAllowToApproveTEs") = False
            If SBit(7) = 0 Then Session("giAllowBN_NB") = False

            If SBit(8) = 0 Then Session("giTEAllowBatchChange") = False

            If SBit(9) = 0 Then Session("giTEAccesTopEval") = False
            If SBit(10) = 0 Then Session("giTEAllowPrint") = False

            If SBit(11) = 0 Then Session("fbAllowCopyPate") = False
            If SBit(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
            If SBit(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
            If SBit(14) = 0 Then Session("giTEAllowMemo") = False
            If SBit(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
            If SBit(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If SBit(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            If SBit(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If SBit(19) = 0 Then Session("gi_TEAllow_OT") = False
            If SBit(20) = 0 Then Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            If SBit(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
            If SBit(26) = 1 Then Session("gi_TEHideCostRate") = True
            If SBit(27) = 0 Then Session("gi_TEShowClassification") = False
            If SBit(28) = 0 Then Session("gi_TEShowCustom_1") = False
            If SBit(29) = 0 Then Session("gi_TEShowCustom_2") = False
            If SBit(30) = 0 Then Session("gi_TEShowCustom_3") = False
            If SBit(31) = 0 Then Session("Module_AllowToUse_SV_Only") = False
            If SBit(32) = 0 Then Session("Module_AllowToUse_STC_Only") = False
            If SBit(34) = 1 Then Session("giTE_ApplyPConEC") = True
            If SBit(35) = 1 Then Session("giTE_SelfEditingOnly") = True
            If SBit(36) = 1 Then ViewState("giTE_HideIncomeAccount") = True
            If SBit(37) = 1 Then ViewState("giTE_HideExpenseAccount") = True
            If SBit(38) = 1 Then Session("gi_TEAllow_RUD_ProjMgrOnly") = True
            ' BAS and LITE product flavours always skip employee control. Otherwise bit 22
            ' decides, with 0 giving False.
            If TimeLockRegLic.gs_ProdFlavor = "BAS" Or TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(SBit(22))
            End If
        End If

        ' Same permission test as Page_Load, now on the freshly computed flags. The response ends
        ' if either is False.
        If Session("giAllowToUseTC") = False OrElse Session("Module_AllowToUse_SV_Only") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Module 31 is parsed the same way into five slots. Only bits 0 and 1 are read, and either
        ' being 0 sets gi_AllowProjectControl False. It is never set True here, so an earlier True
        ' remains.
        ReDim TimeCardSBit(4)
        For Index = 0 To TimeCardSBit.Length - 1
            TimeCardSBit(Index) = CByte("1")
        Next
        holdSBit = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)

        holdSBit = holdSBit.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(holdSBit, 1) = "|" Then
            holdSBit = Mid(holdSBit, 2, holdSBit.Length - 2)
        End If
        CurrentBit = 0
        UpperBound = Len(Trim(holdSBit)) - 1
        For Index = 0 To UpperBound Step 2
            Try
                TimeCardSBit(CurrentBit) = CByte("1")
            Catch
            End Try
            Try
                TimeCardSBit(CurrentBit) = CByte(holdSBit.Substring(Index, 1))
            Catch
            End Try
            CurrentBit = CurrentBit + 1
        Next
        If TimeCardSBit(0) = 0 Then Session("gi_AllowProjectControl") = False
        If TimeCardSBit(1) = 0 Then Session("gi_AllowProjectControl") = False

    End Sub

    ''' <summary>
    ''' Must run after fp_GetTimeCardUserSecurity. Six session flags are stored as strings under
    ''' their own key names and serialized into the hidden field for client script, for example
    ''' {"giTEAllowUpdate":"True",...}.
    ''' </summary>
    Private Sub fp_BuildClientSideSecurityJsonArray()
        Dim values As New Dictionary(Of String, String)()

        values.Add("giTEAllowUpdate", Session("giTEAllowUpdate"))
        values.Add("giTEAllowAddNew", Session("giTEAllowAddNew"))
        values.Add("gi_TEAllowBilledEdit", Session("gi_TEAllowBilledEdit"))
        values.Add("giTEAllowMemo", Session("giTEAllowMemo"))
        values.Add("gi_TEAllowPostedEdit", Session("gi_TEAllowPostedEdit"))
        values.Add("gi_TEAllowDescriptionEdit", Session("gi_TEAllowDescriptionEdit"))

        Dim resSerialized As String
        Dim javaScriptSerializer As New JavaScriptSerializer()
        resSerialized = javaScriptSerializer.Serialize(values)
        Me.HiddenSecuritybits.Value = resSerialized
    End Sub

    <System.Web.Services.WebMethod(True)> _
    Public Shared Function UpdateEvent(icEvent As ImproperCalendarEvent) As String
        Dim message As String

        Try
            Dim service As ExchangeService = CoreEWS.ConnectToExchangeService()
            Dim appointment As Appointment = Appointment.Bind(service, New ItemId(icEvent.id))
            appointment.Subject = gf_CleanString(HttpUtility.HtmlDecode(icEvent.title.Trim()))
            appointment.Body.BodyType = BodyType.Text
            appointment.Body = gf_CleanString(HttpUtility.HtmlDecode(icEvent.description.Trim()))
            ' The concatenated "date time" strings convert implicitly to DateTime. An unparsable
            ' pair throws into the Catch below.
            appointment.Start = (icEvent.startDate & " " & icEvent.startTime)
            appointment.End = (icEvent.endDate & " " & icEvent.endTime)
            appointment.ItemClass = "IPM.Appointment"
            appointment.IsResponseRequested = False
            appointment.Update(ConflictResolutionMode.AlwaysOverwrite, SendInvitationsOrCancellationsMode.SendToNone)
            message = "Updated event with id:" & Convert.ToString(icEvent.id) & ": title:" & Convert.ToString(icEvent.title) & ": description:" & Convert.ToString(icEvent.description) & ": duration:" & Convert.ToString(icEvent.duration)
        Catch ex As Exception
            message = HttpUtility.JavaScriptStringEncode(ex.Message)
        End Try

        Return message
    End Function

    <System.Web.Services.WebMethod(True)> _
    Public Shared Function UpdateEventTime(ByVal icEvent As ImproperCalendarEvent) As String
        Dim message As String

        Try
            Dim service As ExchangeService = CoreEWS.ConnectToExchangeService()
            Dim appointment As Appointment = Appointment.Bind(service, New ItemId(icEvent.id))
            appointment.Start = icEvent.startDate
            appointment.End = icEvent.endDate
            appointment.IsResponseRequested = False
            appointment.Update(ConflictResolutionMode.AlwaysOverwrite, SendInvitationsOrCancellationsMode.SendToNone)
            message = "Updated event with id:" & Convert.ToString(icEvent.id)
        Catch ex As Exception
            message = HttpUtility.JavaScriptStringEncode(ex.Message)
        End Try

        Return message
    End Function

    <System.Web.Services.WebMethod(True)> _
    Public Shared Function SendToBillQuickDatabase(improperEvent As ImproperCalendarEvent) As String
        Dim teExists As Boolean = False

        If improperEvent.teid <> "" Then
            teExists = gf_IsGuidValueExists("TimeEntry", "TEID", improperEvent.teid)
        End If

        ' Saved before the entry itself, so the checkbox state persists even when the save or
        ' update fails.
        fp_SaveDisplaySettings(improperEvent.chkMatchByName)

        If improperEvent.teid = "" OrElse teExists = False Then

            ' An unknown non-empty teid is also sent as pTEID. The insert path still creates a new
            ' entry and writes its new TEID onto the appointment.
            Return SaveTimeEntry(improperEvent.id, _
                                 improperEvent.teid, _
                                 improperEvent.tedate, _
                                 improperEvent.employee_id, _
                                 improperEvent.activity_id, _
                                 improperEvent.duration, _
                                 improperEvent.project_id, _
                                 improperEvent.description, _
                                 improperEvent.notes, _
                                 improperEvent.startTime, _
                                 improperEvent.endTime, _
                                 improperEvent.billable, _
                                 improperEvent.approved, _
                                 improperEvent.startDate, _
                                 improperEvent.endDate)
        Else
            ' otherwise, call UpdateTimeEntry
            Return UpdateTimeEntry(improperEvent.id, _
                                   improperEvent.teid, _
                             improperEvent.tedate, _
                             improperEvent.employee_id, _
                             improperEvent.activity_id, _
                             improperEvent.duration, _
                             improperEvent.project_id, _
                             improperEvent.description, _
                             improperEvent.notes, _
                             improperEvent.startTime, _
                             improperEvent.endTime, _
                             improperEvent.billable, _
                             improperEvent.approved, _
                             improperEvent.startDate, _
                             improperEvent.endDate)
        End If
    End Function
End Class
