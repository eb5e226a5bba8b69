Imports System
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web
Imports System.Configuration
Imports System.Globalization

Partial Public Class WebiTimer
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Event Leave As System.EventHandler
    ''' <summary>
    ''' Created anew in Page_Load on every request, before control events fire, so
    ''' txtempProj_TextChanged can reuse it. The database type follows Session("gs_DataProvider"):
    ''' "JET" selects Access and any other value selects SQL.
    ''' </summary>
    Private obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables

#End Region


    '' declare global variables
    Public gs_DataProvider As String = "JET"

    Dim fs_LastTotProjID As String = String.Empty
    Dim fs_CurrProjName As String = String.Empty
    Dim fs_CurrProjFS As String = String.Empty
    Dim fs_CurrProjectConType As String = String.Empty
    Dim fs_CurrProjectConAmt As String = String.Empty
    Dim fs_CurrCalc_TotalLaborBillAmtWOExtra As String = String.Empty
    Dim fs_CurrCalc_TotNonReimbExpCost As String = String.Empty
    Dim fs_BillRateFromEmp As String = String.Empty
    Dim fs_CostRateFromEmp As String = String.Empty
    Dim fdbl_TimeIncr As Double
    Dim fs_lasttime As String = String.Empty
    ''' <summary>
    ''' Page-level copy of the overtime-rate exemption, decided in saveTimeEntry and passed to the
    ''' TimeEntry object. It starts False on each request because the page instance is rebuilt.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

    '' Data tables
    Friend WithEvents f_dsTimeEntry As New DataSet
    Friend WithEvents f_daTimeEntry As OleDbDataAdapter
    Friend WithEvents f_TESelectCmd As OleDbCommand
    Friend WithEvents f_TEInsertCmd As OleDbCommand
    Friend WithEvents f_TEUpdateCmd As OleDbCommand
    Friend WithEvents f_TEDelCmd As OleDbCommand

    Friend WithEvents f_dsCommon As New DataSet
    Friend WithEvents f_daCommon As New OleDbDataAdapter

    ''' <summary>
    ''' Set in Page_Load on every request from a setting whose default is "-1", so it is True when
    ''' the setting is absent. saveTimeEntry passes it to TimeEntry.EvaluateTEBillableOnly.
    ''' </summary>
    Dim fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' Prepares the Timer page on each request. A full setup runs on first load or after a session
    ''' timeout: labels, settings, client handlers, both permission readers, control security and
    ''' the cached lookup tables. Settings, the DCAA flag, B-hours visibility and the adjust-time
    ''' rule are applied on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gp_HandleSessionTimeout(ViewState)
        ' Checked before anything else, so a user without Timer access gets only the permission
        ' message. Response.End stops the request, so none of the later steps run.
        If Session("MainSecurity_TIMER") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Stored in ViewState on every request. fp_LogTime and txtempproj2_TextChanged read it to
        ' refuse time for an employee other than the logged-in user. The setting defaults to "0",
        ' which is off.
        ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0", False, ""))

        lbl_ProjName.Text = Session("gs_Project_CusLabels_0") & " Name:"
        lbl_Activity.Text = Session("Activity_CustomLabel") & ":"

        ' Marks the Timer as open in this session. Fp_NavigateToHome removes the marker when the
        ' page closes.
        Session("IS_FRMTIMER_LOADED") = True
        '' Create Instance of GETDATATABLE class
        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        gp_AddGlobalClientVar(Me.Page)

        ' The setup block runs on a first load and again after a session timeout, since what it
        ' builds lives in Session. Order matters: fp_GetOtherSettings must run before
        ' fp_ControlAttributes, which reads the tax flags, and both permission readers must run
        ' before fp_SetSecurity, which consumes their Session flags.
        If Not Page.IsPostBack Or Session("SessionExpired") = True Then
            ' These five keys are reset together, so no employee, project, activity or filter
            ' value from an earlier visit carries into the first lookup.
            Context.Session("LastAjaxSenderID") = Nothing   ''Refresh AJAX ID Back to Default
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxActivityID") = Nothing

            fp_SetCustomLabels()
            ' Only a True value here allows saveTimeEntry to exempt the four leave activities from
            ' overtime rates. The default "0" keeps the exemption off.
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_IGNORE_OT", "0", False, ""))
            fp_GetOtherSettings()
            fp_ControlAttributes()
            fp_ControlStyleforMAC()

            ' Rates and taxes are blanked only on a true first load. After a session timeout on a
            ' postback, the values the user typed are kept.
            If Not Page.IsPostBack Then
                txtBR.Text = ""
                txtCR.Text = ""
                TxtTax1.Text = ""
                TxtTax2.Text = ""
                TxtTax3.Text = ""
            End If
            ' Besides setting the Timer flags, this reader ends the response when Timer use is
            ' denied for this user.
            fp_GetTimerUserSecurity(Session("gs_UserID"))
            fp_GetTimeCardUserSecurity(Session("gs_UserID")) '' Enables/Disables buttons based on user security for TC screen
            fp_SetSecurity()

            '' get only todays date
            If Not Page.IsPostBack Then
                ' The date is rendered in the server culture. saveTimeEntry parses it back with
                ' CDate, so both steps depend on the same culture.
                txtDate.Text = Today
            End If

            ' Here the lookup helper is configured from Session values. txtempProj_TextChanged
            ' configures it from the text boxes instead. ProjectFieldNames shows each project as
            ' its ID, the " |. " separator, then the name.
            obj_GetDataTable.CurrentEmployeeID = Session("TCSV_CurrentEmployeeID")
            obj_GetDataTable.CurrentProjectID = Session("TCSV_CurrentProjectID")
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' Lookup results are capped at 1000 rows when the session has no MaximumRecords value.
            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control is on when gf_GetProjectCtrlItems returns any non-blank text for the
            ' entered project. On a first load the project box is normally empty.
            If gf_GetProjectCtrlItems(1, txtempProj.Text.Trim(), Session("cnGlobal")).Trim() <> "" Then
                obj_GetDataTable.ProjectControl = True
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            obj_GetDataTable.SkipEmployeeControl = Session("giTimer_SkipEmployeeControl")
            obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTimer_ApplyPConEC")
            obj_GetDataTable.GetAllEmployeeData = Session("giTimerEmpData")
            obj_GetDataTable.EmployeeManagerSecurity = False
            ' The three active-record tables are cached in Session under fixed keys for the AJAX
            ' lookups. txtempProj_TextChanged rebuilds the same three keys when the project or the
            ' filter changes.
            Session("TimerEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)
            Session("TimerProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)
            Session("TimerActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)

            ''set reminder time 
            If Not Page.IsPostBack Then
                ' The reminder beep and time are restored from Session only when the reminder box
                ' is checked.
                If chkRem.Checked Then
                    txtBeep.Text = Session("txtBeep")
                    txtTime.Text = Session("txttime")
                End If
            End If
            ''Get the time increment from globalasax.,need to do only once
            If Session("MinTimeIncrement") = "" Then
                ' This fallback is in hours. The line below multiplies it by 60 for the client
                ' field, so 0.25 becomes 15 minutes, replacing the hours value that
                ' fp_GetOtherSettings wrote there.
                Session("MinTimeIncrement") = 0.25
            End If

            ''text will be used at stop button event and gf_TotalizeTime, if needed. need for calculation
            txtMinTimeIncrement.Text = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))) * 60

            '' Initialize UserID and UserPwd from Session variable
            Me.ViewState.Add("UserID", Session("gs_UserID"))
            Me.ViewState.Add("UserPwd", Session("gs_UserPassword"))

        End If

        ' Read on every request, not just during setup, so a postback that logs time sees the
        ' current value. An unset setting becomes True.
        fb_EvaluateTEBillableOnly = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, ""))

        ' Both controls follow the hide-B-hours flag from fp_GetTimerUserSecurity. That flag stays
        ' True unless slot 7 of the Timer access string is 0.
        chkBhrs.Visible = Session("giTimerHideBHrs")
        txtBhrs.Visible = Session("giTimerHideBHrs")
        If Not chkBhrs.Checked Then
        Else
            ' When the B-hours box is checked, the hours text box is forced visible through its
            ' CSS visibility style.
            txtBhrs.Style("visibility") = "visible"
        End If

        ' Repeats the adjust-time rule from fp_SetSecurity on every request, including postbacks
        ' where fp_SetSecurity does not run: txtTime ignores keystrokes and the adjust link is
        ' disabled on the client. Because the script uses the same type and key as in
        ' fp_SetSecurity, only the first registration in a request is emitted.
        If Session("giTimerAllowAjust") = False Then
            txtTime.Attributes.Add("onkeypress", "javascript:return false;")
            txtTime.BackColor = System.Drawing.Color.AliceBlue
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> document.getElementById('lnk1').disabled=true; </script>")
        Else
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> document.getElementById('lnk1').disabled=false; </script>")
            txtTime.Attributes.Remove("onkeypress")
        End If


        ' Passes the culture's short date pattern to client script in lower case with a two-digit
        ' year. For example, "M/d/yyyy" becomes "m/d/yy".
        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")


    End Sub

    ''' <summary>
    ''' Applies captions from the custom label setup. The B-hours caption, and its copy in
    ''' Session("B-Hrs"), change only when a non-empty label is configured, so an empty lookup
    ''' leaves both as they were.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        Dim ls_CustomField6 As String = String.Empty ''Hours
        '' settings specified at Setup->Custom Labels
        ls_CustomField6 = gf_GetSingleCustomLabelSetting("Time Entry", "B-Hrs", "cFieldCaption", "")
        '' if no value found then use existing Custom label
        If Not (ls_CustomField6 = "") Then
            chkBhrs.Text = ls_CustomField6
            Session("B-Hrs") = ls_CustomField6
        End If

        lbl_Project.Text = Session("gs_Project_CusLabels_0") & ":"
        chkFlag1.Text = Session("TECustomLabelFlag1")
        chkFlag2.Text = Session("TECustomLabelFlag2")
        chkFlag3.Text = Session("TECustomLabelFlag3")

    End Sub

    ''' <summary>
    ''' Loads company and per-user settings into Session and applies tax field visibility. It must
    ''' run before fp_ControlAttributes, which wires the tax handlers only when the ShowTax flags
    ''' set here are True.
    ''' </summary>
    Private Sub fp_GetOtherSettings()

        ' Project control defaults to on. It is re-evaluated only when a project ID is already
        ' entered.
        Session("UseProjectCtrl") = True
        If txtempProj.Text <> "" Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim(), Session("cnGlobal"))
        End If

        ' Unlike the company-wide reads, this call passes True with the upper-cased user ID. An
        ' unset value reads as "False", which hides both the box and its label. saveTimeEntry
        ' reads the same flag to decide what a blank tax box sends.
        Session("ShowTax1FieldforTE") = gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", "False", True, UCase(Session("gs_UserID")))
        If Session("ShowTax1FieldforTE") = True Then
            SetVisibilityCssStyle(TxtTax1, True)
            lbl_tax1.Visible = True
        Else
            SetVisibilityCssStyle(TxtTax1, False)
            lbl_tax1.Visible = False
        End If

        Session("ShowTax2FieldforTE") = gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", "False", True, UCase(Session("gs_UserID")))
        If Session("ShowTax2FieldforTE") = True Then
            SetVisibilityCssStyle(TxtTax2, True)
            lbl_tax2.Visible = True
        Else
            SetVisibilityCssStyle(TxtTax2, False)
            lbl_tax2.Visible = False
        End If

        Session("ShowTax3FieldforTE") = gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", "False", True, UCase(Session("gs_UserID")))
        If Session("ShowTax3FieldforTE") = True Then
            SetVisibilityCssStyle(TxtTax3, True)
            lbl_tax3.Visible = True
        Else
            SetVisibilityCssStyle(TxtTax3, False)
            lbl_tax3.Visible = False
        End If

        '' Need the following override setting for Time Card date validation
        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        ' Both limits default to 365 days. saveTimeEntry uses them only for users without the
        ' adjust-date permission and applies CInt to them, so they must be whole numbers.
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

        ''' Now define the MinTimeIncrement from globalasax to ScreenLevel.  The same as Timer Screen, so called for just once only
        Session("MinTimeIncrement") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        ' The value is converted to the local decimal format before storage. In the setup block,
        ' Page_Load then replaces the text box value with the same amount in minutes.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        txtMinTimeIncrement.Text = Session("MinTimeIncrement")
    End Sub
    Private Sub lnkClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        fp_Clear()
    End Sub
    ''' <summary>
    ''' Resets the entry fields for a new timing. With On Error Resume Next, a failing assignment is
    ''' skipped and the rest still run. The billable box and the rate and tax boxes are left
    ''' unchanged.
    ''' </summary>
    Private Sub fp_Clear()
        ''clears all the controls
        'these are set to false because only one of these fields can be true at any point of time
        On Error Resume Next
        chkXtra.Checked = False
        chkOT.Checked = False
        chkRem.Checked = False
        txtTEMemo.Text = ""
        txtBhrs.Text = ""

        ''Enable Save and stop buttons only if security allows logging, else disable
        lnkLog.Enabled = Session("giTimerAllowLog")
        ' Start and Stop are re-enabled unconditionally here. fp_SetSecurity, by contrast,
        ' disables them when logging is not allowed.
        lnkStart.Enabled = True
        lnkStop.Enabled = True

        ''Clear the time only; do not clear the billable checkbox
        txtTime.Text = "0"

        chkFlag1.Checked = False
        chkFlag2.Checked = False
        chkFlag3.Checked = False

        'this is to reset ellapsted time
        time.Text = "00:00:00"

    End Sub

    ''' <summary>
    ''' Entry point of the Log button. The checks and the save run in fp_LogTime.
    ''' </summary>
    Private Sub lnkLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLog.Click
        ''# Call the function
        fp_LogTime()

    End Sub

    ''' <summary>
    ''' Builds a TimeEntry from the form and inserts it. The checks run in order, and any rejection
    ''' returns False before the insert: closing date, then date-range limits, then a required memo.
    ''' Required IDs, negative hours and zero hours are checked earlier in fp_LogTime, which calls
    ''' this.
    ''' </summary>
    Private Function saveTimeEntry() As Boolean
        ''this will apply to all GR,SICK.O/T & VAC standard activities even if their names are changed in the AC table
        Dim i_DateDiff As Integer
        txtBufferState.Value = "0"

        Dim ls_Hrs As String = ""
        Dim ls_dateValue As String = ""
        ' The date's day, month and year are split out and rebuilt by gf_ConvertDateToString. That
        ' string is compared below and stored as TEDate.
        ls_dateValue = gf_ConvertDateToString(CStr(CDate(txtDate.Text).Day), _
                                               CStr(CDate(txtDate.Text).Month), _
                                               CStr(CDate(txtDate.Text).Year))


        '' Date should not be earlier than Closing Date
        If (CDate(ls_dateValue) <= Session("gs_ClosingDate")) Then
            ' Entries dated on or before the closing date are refused whatever the user's
            ' permissions.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Timer','Time Entry with date prior to the closing date is not permitted.'); </script>")
            Return False
        End If

        ' Counts days from the entry date to today: past dates give a positive number and future
        ' dates a negative one. For example, an entry dated the 1st, logged on the 10th, gives 9.
        i_DateDiff = DateDiff(DateInterval.Day, CDate(ls_dateValue), _
                              CDate(Now.ToShortDateString()))

        ' The limits apply only to users without the adjust-date permission. With both limits at
        ' 365: 400 days back fails the Case > 0 test, 30 days ahead (-30) passes the Case < 0
        ' test, and today (0) always passes.
        If Session("giTimerAllowAdjustDate") = False Then
            Dim days As Integer = CInt(Session("DATE_ENT_OLDER"))   '' use the defined override setting
            Dim daysfuture As Integer = CInt(Session("DATE_ENT_GREATER"))
            Dim s_DatetimeOlder As String = ""
            Dim s_Datetimenew As String = ""
            Select Case i_DateDiff
                Case Is = 0
                Case Is > 0
                    If i_DateDiff > days Then
                        s_DatetimeOlder = "Your security settings restrict you from recording a time entry "
                        s_DatetimeOlder += "that is more than " & days & " days old."
                        Page.ClientScript.RegisterStartupScript(GetType(WebiTimer), "Alert1Message", "<script language=Javascript>" & "alert('" & s_DatetimeOlder & "') </script>")
                        Return False
                    End If

                Case Is < 0
                    If Not ((-i_DateDiff) <= daysfuture) Then
                        s_Datetimenew = "Your security settings restrict you from recording a time entry "
                        s_Datetimenew += "that is more than " & daysfuture & " days in advance."

                        Page.ClientScript.RegisterStartupScript(GetType(WebiTimer), "Alert1Message", "<script language=Javascript>" & "alert('" & s_Datetimenew & "') </script>")
                        Return False
                    End If
            End Select
        End If


        Dim ls_Activity As String
        ls_Activity = txtActivity.Text

        '' ActivityIDs assigned by SalesForce customer for standard activities (GR,O/T,VAC,SICK) could have been not named "GR", "O/T", "VAC", "SICK"
        '' so now we look for those IDs in settings.If not found, we check for default values spec'd below.
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' The exemption applies only when all three hold: the activity equals one of the four
        ' configured leave IDs (GEN:VAC, GEN:SICK, GEN:HOL or GEN:COMP when a setting is absent),
        ' the overtime box is checked, and the company setting loaded in Page_Load is True.
        ' Otherwise only the page field is set to False, and the Session value is left as it was.
        If (ls_Activity = Session("gs_DefaultGENVAC") Or ls_Activity = Session("gs_DefaultGENSICK") _
           Or ls_Activity = Session("gs_DefaultGENHOL") Or ls_Activity = Session("gs_DefaultGENCOMP")) _
           And chkOT.Checked _
           And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        Dim TE As BQWS_TimeEntry.TimeEntry
        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        ' The overtime permission comes from slot 19 of the Time Card access string, read in
        ' fp_GetTimeCardUserSecurity.
        TE.AllowOverTime = Session("gi_TEAllow_OT")
        TE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        ' Each table is loaded by exact ID with single quotes doubled. An ID with no match yields
        ' an empty table, and the later activity-row checks test for that.
        TE.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        TE.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & txtempproj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        TE.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & txtempProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)

        ' The description is sent only with the description-edit permission, Time Card slot 17.
        ' Without it, TE.Description is not set here.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            ' This permission is passed from a previous Screen via session variable
            If txtTEDescription.Text <> String.Empty AndAlso txtTEDescription.Text.Length > 100 Then
                txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)  ''Can contain up to 100 characters only
            End If
            TE.Description = txtTEDescription.Text
        End If

        TE.GeneralTimeEntry = New BQWS_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))
        TE.GetCorrectRates = New BQWS_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))
        TE.IsOverTime = chkOT.Checked
        ' CInt of a Boolean gives -1 for True and 0 for False. Billable uses the same encoding
        ' below.
        TE.ExtraWork = CInt(chkXtra.Checked)

        ' When the user may not set Billable, the value is derived: first from the activity's
        ' ActivityBillable, then replaced by an employee-control or project-control flag if one is
        ' returned. When the box is enabled, its state is sent as -1 or 0.
        If chkBillable.Enabled = False Then ' Billable disabled
            Dim ls_BillableFromControlSettings As String = ""
            Dim ls_ProjectControlOFF As String = ""

            If Not TE.ActivityTable Is Nothing AndAlso TE.ActivityTable.Rows.Count > 0 Then TE.Billable = TE.ActivityTable.Rows(0)("ActivityBillable")
            Dim lr_ProjRows As System.Data.DataRow() = TE.ProjectTable.Select("ProjectID='" & Replace(txtempProj.Text.Trim(), "'", "''") & "'")
            If lr_ProjRows.Length > 0 Then ls_ProjectControlOFF = lr_ProjRows(0)("ProjectControlOff") & ""
            ' Which control table decides depends on the Time Card skip-employee-control flag.
            ' When that flag is False, the employee control is consulted. Otherwise the project
            ' control is consulted, unless the project row has ProjectControlOff set to "-1". An
            ' empty result keeps the activity's value.
            If Session("giTE_SkipEmployeeControl") = False Then ''NOTE: Money uses EMPLOYEE_CONTROL setting, not PROJECT_CONTROL. Its Skip Employee Control that differentiates EMPLOYEE_CONTROL from PROJECT_CONTROL. 
                ''We need to pass the project ID provided by the tex box provided it belongs to the employee 
                ls_BillableFromControlSettings = gf_GetControlBillableFlag("EMPLOYEECONTROL", txtempproj2.Text.Trim(), ls_Activity, 2)
            ElseIf ls_ProjectControlOFF <> "-1" Then
                ls_BillableFromControlSettings = gf_GetControlBillableFlag("PROJECTCONTROL", txtempProj.Text.Trim(), ls_Activity, 2)
            End If
            If ls_BillableFromControlSettings <> "" Then
                TE.Billable = CInt(ls_BillableFromControlSettings)
            End If
        Else
            TE.Billable = CInt(chkBillable.Checked)
        End If

        'set tax values
        If TxtTax1.Text <> "" Then
            ' Each tax has three cases: a typed value is converted to the local decimal format, a
            ' hidden field sends 0, and a shown but blank field sends the fixed value 1234567890.
            TE.Tax1 = gf_ConvertUSNumToGlobalDecimal(TxtTax1.Text)
        Else
            If Session("ShowTax1FieldforTE") = False Then
                TE.Tax1 = 0
            Else
                TE.Tax1 = 1234567890 ''use control level setting if taxdesc1&taxrate1 were null in PROJ tbl
            End If
        End If
        If TxtTax2.Text <> "" Then
            TE.Tax2 = gf_ConvertUSNumToGlobalDecimal(TxtTax2.Text)
        Else
            If Session("ShowTax2FieldforTE") = False Then
                TE.Tax2 = 0
            Else
                TE.Tax2 = 1234567890 ''use control level setting if taxdesc2&taxrate2 were null in PROJ tbl
            End If
        End If
        If TxtTax3.Text <> "" Then
            TE.Tax3 = gf_ConvertUSNumToGlobalDecimal(TxtTax3.Text)
        Else
            If Session("ShowTax3FieldforTE") = False Then
                TE.Tax3 = 0
            Else
                TE.Tax3 = 1234567890 ''use control level setting if taxdesc3&taxrate3 were null in PROJ tbl
            End If
        End If

        Dim TSV As Integer = gf_TimeSlotValue(txtStartTime.Text.Trim(), CStr(Session("MinTimeIncrement")))
        Dim TSP As Integer = gf_TimeSlotValue(Now().ToLongTimeString(), CStr(Session("MinTimeIncrement")))

        ' The start time is today's date joined to the typed start time. The stop time is only the
        ' current server clock time, with no date.
        TE.StartTime = (Now().ToShortDateString() & " " & txtStartTime.Text.Trim()).ToString()
        TE.StopTime = Now.ToLongTimeString()
        If txtBR.Text <> "" Then
            TE.BillRate = gf_ConvertUSNumToGlobalDecimal(txtBR.Text)
        End If
        If txtCR.Text <> "" Then
            TE.CostRate = gf_ConvertUSNumToGlobalDecimal(txtCR.Text)
        End If

        TE.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        ' aHours holds the timer's adjusted value. It is replaced below when B-hours pricing is
        ' on.
        TE.aHours = gf_ConvertUSNumToGlobalDecimal(txtTime.Text)

        ''Do not allow the Actual hours to get entered more than the adjusted hours. If asked to store the /B time , use the /B value in place of the Actual hrs
        If chkBhrs.Checked Then
            ' With B-hours checked, a blank B-hours box falls back to the timer value, so TEHours
            ' is never empty.
            TE.TEHours = gf_ConvertUSNumToGlobalDecimal(IIf(txtBhrs.Text = "", txtTime.Text, txtBhrs.Text))
        Else
            TE.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTime.Text)
        End If

        ' Normalises the increment again in case the session lost it. "0.25" hours is the same
        ' fallback Page_Load uses.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        TE.MinimumTimeIncrement = Session("MinTimeIncrement")

        Dim ls_BHrsPricingMethod As String = ""
        ' A non-numeric setting is treated as 0, which selects the total-hours method below.
        ls_BHrsPricingMethod = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
        If Not IsNumeric(ls_BHrsPricingMethod) Then ls_BHrsPricingMethod = 0
        ' global setting for 1.bill rate applied tototal hrs or Bhrs. when diff Actual vs.Adusted hrs
        ' if NOT enabled, default action is apply bill rate to Total hours vs. Billable hours which is efault logic
        If CInt(ls_BHrsPricingMethod) = 0 Then
            TE.EvaluateApplyToBHoursOnly = False
        Else ''            ''apply bill rate to Billable Hours Method.
            ' In B-hours mode, aHours is recomputed from the elapsed display "hh:mm:ss" and the
            ' seconds are ignored. For example, "01:45:30" gives hours 1, the colon at position 3
            ' and minutes "45", which is 0.75, so aHours is 1.75. The first two characters must be
            ' the hours.
            TE.EvaluateApplyToBHoursOnly = True
            Dim ls_workinghr As Object
            Dim ls_Workingmins As Object
            Dim B As Short
            ls_workinghr = Val(Left(time.Text, 2))
            B = InStr(1, time.Text, ":") ''get the position of : semicolan
            ls_Workingmins = Val(Mid(time.Text, B + 1, 2))
            ls_Workingmins = (ls_Workingmins / 60)
            ls_workinghr = CDbl(ls_workinghr) + CDbl(ls_Workingmins)
            TE.aHours = FormatNumber((ls_workinghr), 2)
        End If

        TE.ApprovedBy = UCase(Session("gs_UserID"))
        TE.TEDate = ls_dateValue

        TE.Memo = txtTEMemo.Text

        Dim li_ActivityProjectMemoRequired As Integer
        ' Takes the maximum over project rows with this ID. No match gives DBNull, which & "" and
        ' Val turn into 0, so no memo is required.
        li_ActivityProjectMemoRequired = CInt(Val(TE.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & txtempProj.Text & "'") & ""))

        ' A required but empty memo is filled from the activity's default memo, converted from RTF
        ' to text. Only when that is also empty is the entry refused.
        If li_ActivityProjectMemoRequired <> 0 AndAlso _
            txtTEMemo.Text.Trim() = "" Then   ''Memo Field is required
            If TE.ActivityTable.Rows(0).Item("AC_Memo") & "" <> "" Then
                txtTEMemo.Text = CRTF2Text(TE.ActivityTable.Rows(0).Item("AC_Memo").ToString())
            Else
                Alert.Show("Memo is a required field.", "", False, "", Me.Page.Title)  '' msgboxes are not allowed, so use this class instead
                Return False
            End If
        End If

        ' Memo on Journal Entry
        If Not CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")) Then
            ' The journal memo setting defaults to off ("0"), while the invoice memo setting below
            ' defaults to on ("-1").
            TE.ShowMemoOnJournal = False
        Else
            TE.ShowMemoOnJournal = True
        End If

        ' Memo on Invoices
        If Not CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")) Then
            TE.ShowMemoOnInvoice = False
        Else
            TE.ShowMemoOnInvoice = True
        End If

        If chkFlag1.Checked Then
            ' Flags are sent as -1 when set and 0 when clear.
            TE.Flag1 = -1
        Else
            TE.Flag1 = 0
        End If

        If chkFlag2.Checked Then
            TE.Flag2 = -1
        Else
            TE.Flag2 = 0
        End If

        If chkFlag3.Checked Then
            TE.Flag3 = -1
        Else
            TE.Flag3 = 0
        End If

        ' Account and class IDs use the project's values and fall back to the activity's when the
        ' project field is blank. Other1 to Other6 always come from the activity. The whole block
        ' is skipped when no activity row was found.
        If TE.ActivityTable IsNot Nothing AndAlso TE.ActivityTable.Rows.Count > 0 Then
            If TE.ProjectTable.Rows(0)("IncomeAccountID") & "" <> "" Then
                TE.TEIncomeAccountID = TE.ProjectTable.Rows(0)("IncomeAccountID") & ""
            Else
                TE.TEIncomeAccountID = TE.ActivityTable.Rows(0)("IncomeAccountID") & ""
            End If
            If TE.ProjectTable.Rows(0)("ExpenseAccountID") & "" <> "" Then
                TE.TEExpenseAccountID = TE.ProjectTable.Rows(0)("ExpenseAccountID") & ""
            Else
                TE.TEExpenseAccountID = TE.ActivityTable.Rows(0)("ExpenseAccountID") & ""
            End If
            If TE.ProjectTable.Rows(0)("ClassID").ToString() <> "" Then
                TE.ClassID = TE.ProjectTable.Rows(0)("ClassID").ToString()
            Else
                TE.ClassID = TE.ActivityTable.Rows(0)("ClassID").ToString()
            End If
            TE.Other1 = TE.ActivityTable.Rows(0)("Other1") & ""
            TE.Other2 = TE.ActivityTable.Rows(0)("Other2") & ""
            TE.Other3 = TE.ActivityTable.Rows(0)("Other3") & ""
            TE.Other4 = TE.ActivityTable.Rows(0)("Other4") & ""
            TE.Other5 = TE.ActivityTable.Rows(0)("Other5") & ""
            TE.Other6 = TE.ActivityTable.Rows(0)("Other6") & ""
        End If

        ' Classification takes two passes: the first result is passed to gf_GetClassification with
        ' the project and employee IDs, which returns the final value.
        TE.TEClassification = gf_CheckSFSClassification(txtempProj.Text.Trim(), txtActivity.Text.Trim(), txtempproj2.Text.Trim())
        TE.TEClassification = gf_GetClassification(TE.TEClassification, txtempProj.Text.Trim(), txtempproj2.Text.Trim())

        txtBufferState.Value = "0"
        ' A result of -1 clears the adjusted time and the elapsed display, so the next timing
        ' starts at zero. Either result shows TimeEntry's ReturnMessage.
        Dim i_success As Integer = TE.InsertTimeEntry("")
        If i_success = -1 Then
            lblStatus.Text = "Status: " & TE.ReturnMessage '' tell user what happened
            txtTime.Text = 0
            time.Text = "00:00:00" 'THIS IS THE TIME DISP
        Else
            lblStatus.Text = "Status: " & TE.ReturnMessage
        End If

    End Function

    ''' <summary>
    ''' Inserts or updates a per-user parameter in BQSTable. The key joins a fixed prefix, the
    ''' upper-cased user ID and the upper-cased parameter name with underscores. For example, user
    ''' abc with parameter Color gives BQWS2009_ABC_COLOR.
    ''' </summary>
    Sub gf_WriteSettings(ByRef pcnGlobal As OleDbConnection, _
                         ByVal UserID As String, _
                         ByVal ParamName As String, _
                         ByVal pValue As String)

        Dim ls_SQL As String = String.Empty
        Dim ls_ParamName As String = String.Empty
        Dim lvar_RecCount As Long = 0 'New variant
        ls_ParamName = ""
        lvar_RecCount = 0 'Reset the count on each occurance

        'get user sellected parameter name
        ls_ParamName = ("BQWS2009" & "_" & UserID.ToUpper() & "_" & ParamName.ToUpper()).Replace("'", "''")

        'get number of RecCount objects
        ls_SQL = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & ls_ParamName & "';"
        ' A failing count query is swallowed and Err cleared, which leaves the count at 0, so an
        ' INSERT is attempted.
        On Error Resume Next
        lvar_RecCount = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"), "Number")
        Err.Clear()

        'See if user has information in the table
        'if so, update
        pValue = gf_CleanString(pValue)

        ' A count of one or more updates every row with the key; otherwise a row is inserted. The
        ' check comes after gf_CleanString, so a value of only spaces is stored as NULL, just like
        ' an empty one.
        If lvar_RecCount > 0 Then
            If Not pValue = "" Then
                ls_SQL = "UPDATE BQSTable SET ParamValue ='" & pValue & "' WHERE ParamName = '" & ls_ParamName & "'"
            Else
                ls_SQL = "UPDATE BQSTable SET ParamValue = NULL WHERE ParamName = '" & ls_ParamName & "'"
            End If
        Else
            If Not pValue = "" Then
                ls_SQL = "INSERT INTO BQSTable (ParamValue ,ParamName) " & _
                     "VALUES ('" & pValue & "','" & ls_ParamName & "')"
            Else
                ls_SQL = "INSERT INTO BQSTable (ParamValue ,ParamName) " & _
                     "VALUES ( NULL ,'" & ls_ParamName & "')"
            End If
        End If

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL)
    End Sub
    ''' <summary>
    ''' Trims the input and doubles each single quote so the result can sit inside a quoted SQL
    ''' literal. For example, " it's " becomes "it''s".
    ''' </summary>
    Function gf_CleanString(ByVal sInput As String) As String
        Dim sOutput As String = String.Empty
        Dim i As Integer
        sInput = Trim(sInput)

        For i = 1 To Len(Trim(sInput)) Step 1
            If Mid(sInput, i, 1) = "'" Then
                sOutput = sOutput & "''"
            Else
                sOutput = sOutput & Mid(sInput, i, 1)
            End If
        Next i

        gf_CleanString = sOutput
    End Function

    ''' <summary>
    ''' Applies the Session permissions to the controls. The first block runs only when security is
    ''' on and the user is not SUPERVISOR; with security off, the controls keep their designer
    ''' state. SUPERVISOR always gets the New button wired below.
    ''' </summary>
    Private Sub fp_SetSecurity()
        If Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            ' saveTimeEntry reads this Enabled state to decide whether Billable comes from the box
            ' or is derived.
            If Session("giTimerAllowBillCol") = False Then '' Billable disabled
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If

            ''These are enabled when the page loads/is reset by clear all click event 
            If Session("giTimerAllowLog") = False Then
                lnkLog.Enabled = False
                lnkStart.Enabled = False
                lnkStop.Enabled = False
            Else
                ''Enable Save and stop buttons only if security allows logging, else disable
                lnkLog.Enabled = Session("giTimerAllowLog")
                lnkStart.Enabled = True
                lnkStop.Enabled = True
            End If

            ' The hide-cost-rate check comes after this block, so it can hide the cost rate even
            ' when bill and cost rates are shown.
            If Session("gi_TEShowBill_CostRates") = False Then
                SetVisibilityCssStyle(txtBR, False)       ''Part of Billing Column.(Markup,Bill Rate),TC, Timer
                SetVisibilityCssStyle(txtCR, False)       ''Part of Billing Column TC, Timer
                SetVisibilityCssStyle(lbl_BR, False)
                SetVisibilityCssStyle(lbl_CR, False)
            Else
                SetVisibilityCssStyle(txtBR, True)
                SetVisibilityCssStyle(txtCR, True)
                SetVisibilityCssStyle(lbl_BR, True)
                SetVisibilityCssStyle(lbl_CR, True)
            End If

            If Session("gi_TEHideCostRate") = True Then                 ''TC, Timer
                SetVisibilityCssStyle(txtCR, False)                     ''Part of Billing Column
                SetVisibilityCssStyle(lbl_CR, False)                    ''Part of Billing Column
            End If


            ''Disable ajust and reminder button
            If Session("giTimerAllowAjust") = False Then
                ' Page_Load reapplies the same rule on every request. On a fresh load this copy
                ' runs first, so its script registration is the one that gets emitted.
                txtTime.Attributes.Add("onkeypress", "javascript:return false;")
                txtTime.BackColor = System.Drawing.Color.AliceBlue
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " + _
                                                                                       vbTab + "document.getElementById('lnk1').disabled=true; " + _
                                                                                       "</script>")
            Else
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " + _
                                                                                       vbTab + "document.getElementById('lnk1').disabled=false; " + _
                                                                                       "</script>")
                txtTime.Attributes.Remove("onkeypress")
            End If

            ' With multiple timers allowed, the New button opens another Timer page in a new
            ' window. Its client handler returns false, so no postback occurs.
            If Session("giAllowMutipleTimer") = False Then  ''New Button
                lnkNew.Enabled = False
                lnkNew.Attributes.Remove("onclick")
            Else
                lnkNew.Enabled = True
                lnkNew.Attributes.Add("onclick", "javascript:var Nwnd = window.open('../wbFrmMain.aspx?pageLink=TimeExpense/WbfrmTimer.aspx&currentTabStrip=ts_time&pagetitle=Timer&currentBtn=btntime&currentTabButton=tab_timer','','status=0,top=20,left=70,toolbar=0,width=1000,height=800,scrollbars=1,resizable=1');Nwnd.focus(); return false;")
            End If
        End If

        If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then ''Session variable set by Login Screen. Note also caps
            lnkNew.Enabled = True
            lnkNew.Attributes.Add("onclick", "javascript:var Nwnd = window.open('../wbFrmMain.aspx?pageLink=TimeExpense/WbfrmTimer.aspx&currentTabStrip=ts_time&pagetitle=Timer&currentBtn=btntime&currentTabButton=tab_timer','','status=0,top=20,left=70,toolbar=0,width=1000,height=800,scrollbars=1,resizable=1');Nwnd.focus(); return false;")
        End If

    End Sub

    ''' <summary>
    ''' Builds a client script that requests Reconnect.aspx through an image at intervals of the
    ''' session timeout minus 30 seconds. For example, a 20-minute timeout gives 1,170,000 ms. count
    ''' is increased before the count &lt; max test, so at most four requests are made.
    ''' </summary>
    Private Sub AddKeepAlive()
        Dim pageTimeout As Integer
        pageTimeout = (Session.Timeout * 60000) - 30000         ' #in milli seconds
        Dim strScript As String = String.Empty
        strScript = " " + _
                    "<script type='text/javascript'> " + vbCrLf + _
                    " //Number of Reconnects " + vbCrLf + _
                    " var count=0;" + _
                    "  //Maximum reconnects setting " + vbCrLf + _
                    " var max = 5; " + vbCrLf + _
                    " function Reconnect(){ " + vbCrLf + _
                    " count++; " + vbCrLf + _
                    " if (count < max) " + vbCrLf + _
                    " { " + vbCrLf + _
                    " window.status = 'Link to Server Refreshed ' + count.toString() + ' time(s)' ; " + vbCrLf + _
                    " var img = new Image(1,1); " + vbCrLf + _
                    " img.src = 'Reconnect.aspx'; " + vbCrLf + _
                    " } " + vbCrLf + _
                    " } " + vbCrLf + _
                    " window.setInterval(""Reconnect()""," + pageTimeout.ToString + "); " + vbCrLf + _
                    " //Set to length required " + vbCrLf + _
                    " </script>"

        Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Reconnect", strScript)
    End Sub

    ''' <summary>
    ''' Wires the client-side handlers. The three lookup boxes drive the shared autocomplete list,
    ''' Start and Stop run the client stopwatch, and the rate, tax and B-hours boxes validate on
    ''' blur.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event);")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtActivity');")
        txtempProj.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event);")
        txtempProj.Attributes.Add("autocomplete", "off")
        txtempProj.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtempProj');")
        txtempproj2.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event);")
        txtempproj2.Attributes.Add("autocomplete", "off")
        txtempproj2.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtempproj2');")

        chkBhrs.Attributes.Add("onclick", "javascript:onClickBhrs();")

        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/timer.htm','false');return false;")

        txtTime.Attributes.Add("onchange", "javascript:IsNumeric2(this);") ''Line added for Adjust hours

        lnkStart.Attributes.Add("onclick", "javascript:return stopWatch.start();")
        lnkStop.Attributes.Add("onclick", "javascript:return stopWatch.stop();")

        txtBR.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate');")
        txtCR.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate');")
        txtBhrs.Attributes.Add("onblur", "javascript:CheckNumeric(this);")

        If Session("ShowTax1FieldforTE") = True Then
            TxtTax1.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
            TxtTax1.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        End If

        If Session("ShowTax2FieldforTE") = True Then
            TxtTax2.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
            TxtTax2.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        End If

        If Session("ShowTax3FieldforTE") = True Then
            TxtTax3.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
            TxtTax3.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        End If

        ' Cancelling every key press keeps the project name box display-only.
        ' txtempProj_TextChanged fills it.
        txtProjectName.Attributes.Add("onKeyDown", "javascript:return false;")

    End Sub

    ''' <summary>
    ''' Hides the hour, minute and second labels through the CSS visibility style, so they still
    ''' take up their layout space.
    ''' </summary>
    Private Sub fp_ControlStyleforMAC()
        lbHrs.Style("visibility") = "hidden"
        lbMins.Style("visibility") = "hidden"
        lbSecs.Style("visibility") = "hidden"
        lblHrs.Style("visibility") = "hidden"
        lblMins.Style("visibility") = "hidden"
        lblSecs.Style("visibility") = "hidden"
    End Sub

    ''' <summary>
    ''' Reads the Timer permissions (security group 23) into Session flags. All flags start True,
    ''' and SUPERVISOR returns with them unchanged. For other users the access string is parsed into
    ''' one byte per slot. A 0 in a slot turns its flag off, except slot 8, whose value becomes the
    ''' skip-employee-control flag directly.
    ''' </summary>
    Private Function fp_GetTimerUserSecurity(ByVal UID As String) As Boolean

        Dim li_CurrentGroup As Short
        Dim ls_Access As String = String.Empty
        Dim ldyna_SecurityArray(11) As Byte
        Dim li_SecurityCounter As Short
        '-----------------------------------------------
        'capabilities
        '0-Allow Timer to be Used                                  
        '1-Allow Time Logging                                      
        '2-Allow Multiple Timer Tabs                               
        '3-Have Access to The Timer and Log Expense Screens For All Employees to choose from 
        '4-Access to the Billable Column                           
        'Reserved For Customer Specific Changes Below:            ''
        '5-Access Adjust Time Feature
        '6-Access Adjust Date Feature
        '7-Hide the Actual Hours Feature
        '8-Employee Control
        '9-Project Control on Employee Control Security
        '10-Self Editing Only in Calendar Appt screens
        '-----------------------------------------------

        '''for Supervisor we do not want the security settings to be checked either for the page or for the buttons.
        '''No controls on the frm should be hidden/disbled for Supervisor irrespective of their security settings.

        Session("giTimerAllowRun") = True
        Session("giTimerAllowLog") = True
        Session("giAllowMutipleTimer") = True
        Session("giTimerEmpData") = True
        Session("giTimerAllowBillCol") = True
        ' Reserved For Customer Specific Changes Below:                             '
        Session("giTimerAllowAjust") = True
        Session("giTimerAllowAdjustDate") = True
        Session("giTimerHideBHrs") = True
        Session("giTimer_SkipEmployeeControl") = True
        Session("giTimer_ApplyPConEC") = True
        ViewState("giTimer_SelfEditingOnly") = True '' Used to control permission in Calendar Appt screens
        If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            Exit Function
        End If

        Dim i As Short
        ' CStr("1") converts to the Byte 1, so every slot starts at 1. That leaves the slot's flag
        ' True unless the access string supplies a 0.
        For i = 0 To ldyna_SecurityArray.Length - 1 Step 1
            ldyna_SecurityArray(i) = CStr("1")  ' Set All To Deny Access
        Next

        ls_Access = gf_GetSecuritySettings(23, UID, Session("cnGlobal"), True, False)

        ' An empty slot between two separators becomes 1. Replace does not match overlapping
        ' pairs, so it is repeated: "0|||0" becomes "0|1||0" after one pass and "0|1|1|0" after
        ' the next.
        ls_Access = ls_Access.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' The string is read at every second character, one slot per step. For example, "1|0|1"
        ' fills slots 0, 1 and 2 with 1, 0 and 1. Past the twelfth slot the index is out of range,
        ' and the Try blocks drop the value. A character that is not a digit cannot convert to
        ' Byte, so that slot keeps 1.
        For i = 0 To Len(Trim(ls_Access)) - 1 Step 2
            Try
                ldyna_SecurityArray(li_SecurityCounter) = CStr("1")  ' Set All To Deny Access
            Catch Err As Exception
            End Try
            Try
                ldyna_SecurityArray(li_SecurityCounter) = CStr(ls_Access.Substring(i, 1))
            Catch ex As Exception
            End Try
            li_SecurityCounter = li_SecurityCounter + 1
        Next


        If Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            If ldyna_SecurityArray(0) = CStr(0) Then
                ''* Allow Timer to be Used
                Session("giTimerAllowRun") = False
            End If

            If ldyna_SecurityArray(1) = CStr(0) Then
                '* Allow Logging
                Session("giTimerAllowLog") = False
            End If

            If ldyna_SecurityArray(2) = CStr(0) Then
                '* Allow Multiple Timers
                Session("giAllowMutipleTimer") = False
            End If

            If ldyna_SecurityArray(3) = CStr(0) Then
                '* Have Access to All Employees Timers
                Session("giTimerEmpData") = False
            End If

            If ldyna_SecurityArray(4) = CStr(0) Then
                '* Allow Access to Billable Column of Journal
                Session("giTimerAllowBillCol") = False
            End If

            If ldyna_SecurityArray(5) = CStr(0) Then
                '* Allow User to Make Manuall Adjustments to The Timer Total
                Session("giTimerAllowAjust") = False        ''Access Adjust Time Feature
            End If

            If ldyna_SecurityArray(6) = CStr(0) Then
                ''Access Adjust Date Feature
                '* Allow User to Make Manuall Adjustments to The date total 
                Session("giTimerAllowAdjustDate") = False
            End If

            If ldyna_SecurityArray(7) = CStr(0) Then
                ''Hide the Actual Hours Feature
                Session("giTimerHideBHrs") = False
            End If

            ''gi_AllowProjectControl is set in Project_Control_Log_Timer.aspx.vb Page_Load
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giTimer_SkipEmployeeControl") = True   ' Regardless of what security is for new Feature:
            Else
                ' CBool of the byte is True for any non-zero value, so employee control is skipped
                ' unless slot 8 is 0. The BAS and LITE product flavors always skip it.
                Session("giTimer_SkipEmployeeControl") = CBool(ldyna_SecurityArray(8))
            End If

            If ldyna_SecurityArray(9) = CStr(0) Then
                Session("giTimer_ApplyPConEC") = False
            End If

            If ldyna_SecurityArray(10) = CStr(0) Then
                ViewState("giTimer_SelfEditingOnly") = False ''Only Employee's Own Appointment can be edited in Calendar Appt screens
            End If

            ' If Timer use is denied, the permission message is written and the request ends here.
            If Session("giTimerAllowRun") = False Then
                'No access to use timer
                'We shouldn't get to this point unless someone enters the Timer by typing in the URL
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
        End If

    End Function
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Cleans up when the page closes. The overtime exemption, the reminder values and the four
    ''' leave-activity IDs are removed only when neither Time Card load flag is present in Session.
    ''' The Timer's own flag is always removed before the client script navigates away.
    ''' </summary>
    Private Sub Fp_NavigateToHome()

        If Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTC2_LOADED") Is Nothing Then
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")

            Session.Remove("txtBeep")
            Session.Remove("txttime")

            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("gs_DefaultGENSICK")
        End If

        Session.Remove("IS_FRMTIMER_LOADED")
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")

    End Sub

    ''' <summary>
    ''' Runs for both a project change and the filter toggle. It reconfigures the lookup helper from
    ''' the current text boxes, rebuilds the three cached AJAX tables, and may pre-fill the employee
    ''' box.
    ''' </summary>
    Protected Sub txtempProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtempProj.TextChanged,
                                                                                                      chkFilters.CheckedChanged
        obj_GetDataTable.CurrentEmployeeID = txtempproj2.Text
        obj_GetDataTable.CurrentProjectID = txtempProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        ' A few lines down, this True is replaced by Session("UseProjectCtrl"), which is refreshed
        ' only when a project is entered.
        obj_GetDataTable.ProjectControl = True

        If txtempProj.Text <> "" Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim(), Session("cnGlobal"))
        End If
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giTimer_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTimerEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = False
        Session("TimerEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)
        Session("TimerProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)
        Session("TimerActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)

        txtempproj2.Focus()
        ' Under project control with exactly one eligible employee, that employee's ID is filled
        ' in by keeping the text before " |. ". For example, "E01 |. Name" gives "E01". Otherwise,
        ' a user without all-employee access gets their own ID.
        If obj_GetDataTable.ProjectControl = True _
           AndAlso Session("TimerEmpVenTableAJAX").Rows.Count = 1 Then
            txtempproj2.Text = Session("TimerEmpVenTableAJAX").Rows(0).Item(0).ToString
            txtempproj2.Text = txtempproj2.Text.Substring(0, txtempproj2.Text.IndexOf(" |. "))
        ElseIf Session("giTimerEmpData") = False And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
            txtempproj2.Text = Session("gs_UserID").ToString().Trim()
        End If

        If Not txtempProj.Text.Trim() = "" Then
            ' The name is fetched using the quote-escaped project ID. With no project entered, the
            ' previous name stays.
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtempProj.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal"))
        End If
        ' The list button's query string is rebuilt with the new IDs. Page_PreRender overwrites it
        ' again before rendering.
        lstEmp.Attributes.Add("onclick", "javascript:GetFullList('frm=tmr&txtBx=2&ReqObj=1&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & txtempproj2.Text & "&CRul=True" & "&cPID=" & txtempProj.Text & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2&flts=" & chkFilters.Checked & "','divFullList','txtempproj2')")

    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so the list buttons' query strings carry the IDs as they
    ''' stand at the end of the request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        If Session("gs_UserID") <> "" And _
           Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
            ' Users without all-employee access are locked to their own ID. The box is disabled,
            ' so it cannot be changed on the client.
            If Session("giTimerEmpData") = False Then
                txtempproj2.Text = Session("gs_UserID")
                txtempproj2.ReadOnly = True
                txtempproj2.Enabled = False
                txtempProj.ReadOnly = False
            End If
            ' Reset to True, then narrowed by the entered project's setting. The result feeds the
            ' PC= parameter of the list buttons.
            Session("UseProjectCtrl") = True
            If Not Session("UseProjectCtrl") Is Nothing Then
                If txtempProj.Text <> "" Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim(), Session("cnGlobal"))
                End If
                If Session("UseProjectCtrl") = True Then
                End If
            End If
        End If

        txtTEDescription.Attributes.Add("onblur", "javascript:checklength(this, '100');CleanStringTimeExpense(this);")
        lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=tmr&txtBx=2&ReqObj=0&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & txtempproj2.Text & "&CRul=True" & "&cPID=" & txtempProj.Text & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTimer_SkipEmployeeControl") & "','divFullList','txtempProj');")
        lstEmp.Attributes.Add("onclick", "javascript:GetFullList('frm=tmr&txtBx=2&ReqObj=1&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & txtempproj2.Text & "&CRul=True" & "&cPID=" & txtempProj.Text & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2&flts=" & chkFilters.Checked & "','divFullList','txtempproj2');")
        lstActivity.Attributes.Add("onclick", "javascript:GetFullList('frm=tmr&txtBx=3&ReqObj=&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & txtempproj2.Text & "&CRul=True" & "&cPID=" & txtempProj.Text & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giTimer_ApplyPConEC") & "','divFullList','txtActivity');")
        btnInfo.Attributes.Add("onclick", "javascript:hideMore('" & Session("gi_TEShowBill_CostRates") & "','" & Session("ShowTax1FieldforTE") & "','" & Session("ShowTax2FieldforTE") & "','" & Session("ShowTax3FieldforTE") & "','" & Session("gi_TEHideCostRate") & "')")

        ' The client variable is the inverse of the permission: false when logging is allowed and
        ' true when it is not. Because Response.Write runs at this stage, the script comes before
        ' the rendered page markup.
        Response.Write("<script language=Javascript>var giTimerAllowLog = " & IIf(Session("giTimerAllowLog"), "false", "true") & ";</script>")
    End Sub
    ''' <summary>
    ''' Checks the entry before saving, in this order: required IDs; negative hours and zero hours,
    ''' each refused unless a company setting (default "0") allows it; then the DCAA rule. Each
    ''' failure sets a status or shows an alert and exits without calling saveTimeEntry.
    ''' </summary>
    Private Sub fp_LogTime()
        Dim blnSuccess As Boolean

        txtBufferState.Value = "0"
        ' For a user without all-employee access, the employee ID is forced to their own,
        ' replacing whatever was posted.
        If Session("gs_UserID") <> "" AndAlso _
           Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" AndAlso _
           Session("giTimerEmpData") = False Then
            txtempproj2.Text = Session("gs_UserID")
        End If
        If txtActivity.Text.Trim.Equals(String.Empty) Or _
           txtempProj.Text.Trim.Equals(String.Empty) Or _
           txtempproj2.Text.Trim.Equals(String.Empty) Then
            lblStatus.Text = "<Font color = red> All Fields are Required.</font>"
            Exit Sub
        End If

        ' An empty time counts as 0, so when zero-hour entries are disallowed, a blank or "0"
        ' timer is refused.
        Dim dou_LocalTime As Double = CDbl(IIf(txtTime.Text.Length > 0, gf_ConvertUSNumToGlobalDecimal(txtTime.Text), 0))
        Dim blnNegativeEntry As Boolean = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
        If Not blnNegativeEntry And dou_LocalTime < 0 Then
            lblStatus.Text = "<Font color = red> Negative Time Entry Not Allowed.</font>"
            Exit Sub
        End If

        Dim blnAllowZeroHourEntry As Boolean = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))
        If Not blnAllowZeroHourEntry AndAlso dou_LocalTime = 0 Then
            lblStatus.Text = "<Font color = red> Zero Hour Time Entry Not Allowed.</font>"
            Exit Sub
        End If

        ''DCAA: Logic added to Avoid other user log time on DCAA
        If ViewState("DCAA_Compliant") = True And _
           Session("gs_UserID") <> txtempproj2.Text Then

            ' When DCAA compliance is on, logging for any employee other than the logged-in user
            ' clears the employee box and stops here.
            lstEmp.Attributes.Remove("onclick")
            txtempproj2.Text = ""
            Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot log time", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        blnSuccess = saveTimeEntry()    '-----> Log time
    End Sub

    '' Note that While the notes below reference the Time Card Screen, the attached code here contains
    ''  timer-specific modifications.  

    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)

        ' Reads the Time Card permissions (security group 8) and the bulk-approval permissions
        ' (group 31) into Session. Every flag defaults to True except gi_TEHideCostRate, and
        ' SUPERVISOR returns before any parsing. Slots 5, 8 and 11 are read into the array, but no
        ' flag depends on them.
        Dim li_CurrentGroup As Short
        Dim ls_Access As String = ""

        Dim ldyna_SecurityArray(42) As Byte
        Dim li_SecurityCounter As Short

        ' 0-Allow Access to Time Card Screen
        ' 1-Allow Updating
        ' 2-Allow Deleting
        ' 3-Allow Adding New Time Entries
        ' 4-See All Employees Time Entries and approvals pending by other employees
        ' 5-Access list button to see and select from list of approved time entries
        ' 6-Allow Approving Time Entries.  Also access bulk approval button
        ' 7-Allow Supervisors to undo approvals that have been approved
        ' 8-UNUSED
        ' 9-Access Top/Evaluate/Bottom Buttons
        '10-Allow Print (removed)
        '11-UNUSED
        '12-Adjust Entry Date
        '13-Update Processed Time
        '14-Access Memo Tab
        '15-Show Bill/Cost Rates
        '16-Access Process Button (now called Post)
        '17-Customized Description
        '18-Allow the ability to Add,Edit,Delete of RUD&T on employee's Time Entries
        '19-Allow the Regular Time/OT/ECTO/extraWork/NonBillable selection option Enable/Disable
        '20-Select multiple date Option While submitting
        '21-Allow Approve own TE 
        '22-Allow Access to Skip EmployeeControl setting
        Session("giAllowToUseTC") = True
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
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("giTE_SkipEmployeeControl") = True
        ' Reserved For Customer Specific Changes Below:
        '26-Hide Cost Rate and the Cost Rate Label - This is used on FrmTimeCard2
        Session("gi_TEHideCostRate") = False


        If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            Exit Sub ''Admin alwasy has access
        End If

        Dim i As Short
        For i = 0 To ldyna_SecurityArray.Length - 1 Step 1
            ldyna_SecurityArray(i) = CStr("1")  ' Set All To Deny Access
        Next

        ls_Access = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)

        ' Fills empty slots with 1, as in fp_GetTimerUserSecurity.
        ls_Access = ls_Access.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' A leading separator is removed together with the last character. For example, "|1|0|1|"
        ' becomes "1|0|1".
        If Left(ls_Access, 1) = "|" Then ls_Access = Mid(ls_Access, 2, ls_Access.Length - 2)

        ' Uses the same every-second-character parse as the Timer reader. Up to 43 slots fit
        ' before values are dropped.
        For i = 0 To Len(Trim(ls_Access)) - 1 Step 2
            Try
                ldyna_SecurityArray(li_SecurityCounter) = CStr("1")  ' Set All To Deny Access
            Catch
            End Try
            Try
                ldyna_SecurityArray(li_SecurityCounter) = CStr(ls_Access.Substring(i, 1))
            Catch
            End Try
            li_SecurityCounter = li_SecurityCounter + 1
        Next

        If Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            If ldyna_SecurityArray(0) = CStr(0) Then
                Session("giAllowToUseTC") = False
            End If

            If ldyna_SecurityArray(1) = CStr(0) Then
                Session("giTEAllowUpdate") = False
            End If

            If ldyna_SecurityArray(2) = CStr(0) Then
                Session("giTEAllowDelete") = False
            End If

            If ldyna_SecurityArray(3) = CStr(0) Then
                Session("giTEAllowAddNew") = False
            End If

            If ldyna_SecurityArray(4) = CStr(0) Then
                Session("giTERUDNUrTEs") = False
            End If

            If ldyna_SecurityArray(6) = CStr(0) Then
                Session("giAllowToApproveTEs") = False
            End If

            If ldyna_SecurityArray(7) = CStr(0) Then
                Session("giAllowBN_NB") = False
            End If

            If ldyna_SecurityArray(9) = CStr(0) Then
                Session("giTEAccesTopEval") = False
            End If

            If ldyna_SecurityArray(10) = CStr(0) Then
                Session("giTEAllowPrint") = False
            End If

            If ldyna_SecurityArray(12) = CStr(0) Then
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If

            If ldyna_SecurityArray(13) = CStr(0) Then
                Session("gi_TEAllowBilledEdit") = False
            End If

            If ldyna_SecurityArray(14) = CStr(0) Then
                Session("giTEAllowMemo") = False
            End If

            If ldyna_SecurityArray(15) = CStr(0) Then
                Session("gi_TEShowBill_CostRates") = False
            End If
            ' Converted to use Access Post Permission instead of Process
            If ldyna_SecurityArray(16) = CStr(0) Then
                Session("gi_TEAllowPostedEdit") = False
            End If

            If ldyna_SecurityArray(17) = CStr(0) Then
                Session("gi_TEAllowDescriptionEdit") = False
            End If

            If ldyna_SecurityArray(18) = CStr(0) Then
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If
            If ldyna_SecurityArray(19) = CStr(0) Then
                Session("gi_TEAllow_OT") = False
            End If
            If ldyna_SecurityArray(20) = 0 Then
                Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            End If
            If ldyna_SecurityArray(21) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If

            ''Skip EmployeeControl Setting
            ''''START''''       TimeCard Specific              '''''''''START''''''''''
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                ' A non-zero slot 22 means skip and 0 means apply employee control. BAS and LITE
                ' always skip. saveTimeEntry reads this flag to choose the billable control
                ' source.
                Session("giTE_SkipEmployeeControl") = CBool(ldyna_SecurityArray(22))
            End If

            ' This slot turns a flag on with 1 instead of off with 0. Slots past the end of the
            ' access string keep the default 1, so an access string shorter than 27 slots hides
            ' the cost rate.
            If ldyna_SecurityArray(26) = 1 Then
                Session("gi_TEHideCostRate") = True
            End If
        End If

        '-----------------------------
        '0-Allow Bulk Approval
        '1-Allow Bulk Offset
        '2-Allow Bulk Approve selected entry
        Dim ldyna_BApprovals(4) As Byte

        ''Set All To Deny Access
        For i = 0 To ldyna_BApprovals.Length - 1
            ' All five bulk-approval slots start at 1, as in the other readers.
            ldyna_BApprovals(i) = CStr("1")
        Next

        ls_Access = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)

        ls_Access = ls_Access.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If Left(ls_Access, 1) = "|" Then ls_Access = Mid(ls_Access, 2, ls_Access.Length - 2)

        ' The counter is reset because the previous loop advanced it. Group 31 is parsed the same
        ' way.
        li_SecurityCounter = 0

        For i = 0 To Len(Trim(ls_Access)) - 1 Step 2
            Try
                ldyna_BApprovals(li_SecurityCounter) = CStr("1")  ' Set All To Deny Access
            Catch ex As Exception
            End Try
            Try
                ldyna_BApprovals(li_SecurityCounter) = CStr(ls_Access.Substring(i, 1))
            Catch ex As Exception
            End Try
            li_SecurityCounter = li_SecurityCounter + 1
        Next

        '--------------------------------------------------------------------------
        If ldyna_BApprovals(0) = CStr(0) Then ' * Allow User To Access Bulk Approval
            ' A 0 in either slot 0 or slot 1 turns this permission off. Nothing here sets it True,
            ' so when both slots are 1 it keeps whatever value it already had.
            Session("gi_AllowProjectControl") = False
        End If

        If ldyna_BApprovals(1) = CStr(0) Then ' * Allow User To Access Bulk Offset
            Session("gi_AllowProjectControl") = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the DCAA rule as soon as the employee box changes. fp_LogTime repeats the same test
    ''' before saving.
    ''' </summary>
    Protected Sub txtempproj2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtempproj2.TextChanged
        If ViewState("DCAA_Compliant") = True And _
           Session("gs_UserID") <> txtempproj2.Text Then

            lstEmp.Attributes.Remove("onclick")
            txtempproj2.Text = ""
            Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot log time", "", False, "", Me.Page.Title)
            Exit Sub
        End If
    End Sub
End Class
