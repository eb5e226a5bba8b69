Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls.HtmlControl
Imports System.Globalization.CultureInfo
Imports System.Threading.Thread
Imports System.Data
Imports System.Math
Imports BaseObjects
Imports Objects2015
Imports mdlGDataAccess
Imports BQInstance
Imports mdlWebUI
Imports mdlCCL
Imports System.Xml.XPath
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports Jayrock.JsonRpc

''' <summary>
''' this page Does the
'''   Maint PTO Requests,Review PTO Requests,PTO Mass Review,
'''    PTO Calendar,Search PTO,This page gets called from  "Maint PTO Requests",
'''    "Review PTO Requests","PTO Calendar","Search PTO",PTO Mass Review,PTO Analysis ,Employee Security Tab ,
'''    Supervisor Security Tab,WebUser Security Tab
''' </summary>
''' <remarks></remarks>
Partial Public Class PTO_PTORequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only by chkShowEmployeesOnly_CheckedChanged and read in fp_AddControlAttributes during
    ''' PreRender. A new page instance is built for each request, so it starts False on every
    ''' postback unless the checkbox's changed event fires in that same request.
    ''' </summary>
    Dim Emponly As Boolean = False
    ''' <summary>
    ''' Two guards run before anything else. Response.End stops the request, so a session whose
    ''' stored ID no longer matches the current SessionID, or a session without the PTO main right,
    ''' never reaches the page initialisation below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage("")
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_PTO") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Reset to 0 on every load. The onfocus script on txtEmpFrom posts back only while this
        ' value is 1, so the client must set it again after each round trip for that postback to
        ' happen.
        Me.HiddenField1.Value = 0
        'add global variable
        Call mdlWebUI.gp_AddGlobalClientVar(Me.Page)
        ' The order matters on first load. The PTO rights are loaded into ViewState before
        ' fp_ImplementSecurities and fp_FillEmployeeID read them. The period index is set before
        ' fp_FillPTOUsageDatedd reads the selected value. The panel dates it writes are then read
        ' by GetPTOUsageInfo.
        If Not Page.IsPostBack Then
            fp_getUserSecurityPTO()
            fp_ImplementSecurities()
            ddPTOPeriod.SelectedIndex = 4
            fp_FillEmployeeID()
            txtDate.Text = Now.ToShortDateString
            ' Both time-off dates start on today. GetPTOUsageInfo therefore counts one work day on
            ' a weekday and none on a Saturday or Sunday, which makes the initial hours zero at a
            ' weekend.
            txtTimeOffFrom.Text = Today.Date
            txtTimeOffTo.Text = Today.Date
            fp_FillPTOUsageDatedd()
            GetPTOUsageInfo()
            mdlGProc.gp_MessageAlert(10, Me.Page, False)
            Me.chkShowEmployeesOnly.Text = "Show " & Session("gs_Employee_CusLabels_0") & "s Only"
        End If
        'currentDateString variable to take format for different culture other than end user
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        ' This gives the client a lower-case short-date pattern with a two-digit year. For
        ' example, "MM/dd/yyyy" becomes "mm/dd/yyyy" and then "mm/dd/yy".
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub 'Page_Load
    ''' <summary>
    ''' Turns the selected period into a From/To range and writes it into txtPnlDateFrom and
    ''' txtPnlDateTo, which GetPTOUsageInfo then uses as the TimeEntry date filter. The two boxes
    ''' are editable only for CUSTOM.
    ''' </summary>
    Private Sub fp_FillPTOUsageDatedd()

        Dim StartDate As Date
        Dim EndDate As Date
        Dim NumDate As Integer

        StartDate = Now.Date
        EndDate = Now.Date
        Me.txtPnlDateFrom.Enabled = False
        Me.txtPnlDateTo.Enabled = False
        ' Most cases reach the first of a month by subtracting (day of month − 1) days, and reach
        ' the last day by adding one month and subtracting one day.
        Select Case Me.ddPTOPeriod.SelectedValue.ToString.ToUpper
            Case "ALL"
                ' ALL writes its fixed range straight into the boxes, and the closing If skips it,
                ' so StartDate and EndDate are not used for this case.
                Me.txtPnlDateFrom.Text = CDate("1/1/1970").Date
                Me.txtPnlDateTo.Text = CDate("1/1/2099").Date
            Case "THIS MONTH"
                ' Example: on 17 March, NumDate is 16, so the start is 1 March. Adding one month
                ' gives 1 April, and one day back gives 31 March.
                StartDate = Today
                EndDate = Today
                NumDate = (CInt(Val(DatePart(DateInterval.Day, StartDate))) - 1)
                StartDate = DateAdd(DateInterval.Day, -1 * NumDate, StartDate)
                EndDate = DateAdd(DateInterval.Month, 1, StartDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            Case "LAST MONTH"
                'get first day of the month
                StartDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                EndDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                NumDate = (CInt(Val(DatePart(DateInterval.Day, StartDate))) - 1)
                StartDate = DateAdd(DateInterval.Day, -1 * NumDate, StartDate)
                EndDate = DateAdd(DateInterval.Month, 1, StartDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' The start is a fixed early date, and the end is the last day of the previous month.
            ' The range covers everything up to the close of last month.
            Case "AS OF LAST MONTH"
                StartDate = CDate(mdlGProc.gf_ConvertDateToString("1", "1", "1970"))
                EndDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                NumDate = (CInt(Val(DatePart(DateInterval.Day, EndDate))) - 1)
                EndDate = DateAdd(DateInterval.Day, -1 * NumDate, EndDate)
                EndDate = DateAdd(DateInterval.Month, 1, EndDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            Case "THIS YEAR TO DATE"
                ' Subtracting (DayOfYear − 1) days from today lands on 1 January. For example, day
                ' 76 goes back 75 days.
                StartDate = DateAdd(DateInterval.Day, -(Today.DayOfYear) + 1, Today)
                ' The short-date string is converted back to a Date on assignment, so the range
                ' ends today at midnight.
                EndDate = Now.ToShortDateString()
            Case "THIS YEAR"
                StartDate = DateAdd(DateInterval.Day, -(Today.DayOfYear) + 1, Today)
                EndDate = DateAdd(DateInterval.Month, 12, StartDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            Case "THIS FISCAL YEAR TO DATE"
                ' The fiscal-year start comes from the session. The full fiscal year runs twelve
                ' months less one day, for example 1 July through 30 June.
                StartDate = CDate(Session("gs_CoFYBeginDate"))
                EndDate = Now.ToShortDateString()
            Case "THIS FISCAL YEAR"
                StartDate = CDate(Session("gs_CoFYBeginDate"))
                EndDate = DateAdd(DateInterval.Month, 12, StartDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' This is built like LAST MONTH, with the start then moved one more month back. On 17
            ' May the range is 1 March to 30 April.
            Case "LAST 2 MONTHS"
                StartDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                EndDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                NumDate = (CInt(Val(DatePart(DateInterval.Day, StartDate))) - 1)
                StartDate = DateAdd(DateInterval.Day, -1 * NumDate, StartDate)
                EndDate = DateAdd(DateInterval.Month, 1, StartDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
                StartDate = CDate(DateAdd(DateInterval.Month, -1, StartDate).ToString)
            ' This is the same as LAST 2 MONTHS but moves the start two months back. On 17 May the
            ' range is 1 February to 30 April.
            Case "LAST 3 MONTHS"
                StartDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                EndDate = CDate(DateAdd(DateInterval.Month, -1, Now.Date).ToString)
                NumDate = (CInt(Val(DatePart(DateInterval.Day, StartDate))) - 1)
                StartDate = DateAdd(DateInterval.Day, -1 * NumDate, StartDate)
                EndDate = DateAdd(DateInterval.Month, 1, StartDate)
                EndDate = DateAdd(DateInterval.Day, -1, EndDate)
                StartDate = CDate(DateAdd(DateInterval.Month, -2, StartDate).ToString)
            ' The user's typed dates are parsed and rebuilt through gf_ConvertDateToString, so the
            ' boxes are rewritten in that function's format by the closing If.
            Case "CUSTOM"
                Me.txtPnlDateFrom.Enabled = True
                Me.txtPnlDateTo.Enabled = True
                StartDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtPnlDateFrom.Text).Day, CDate(Me.txtPnlDateFrom.Text).Month, CDate(Me.txtPnlDateFrom.Text).Year)
                EndDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtPnlDateTo.Text).Day, CDate(Me.txtPnlDateTo.Text).Month, CDate(Me.txtPnlDateTo.Text).Year)
        End Select
        ' Every period except ALL writes the computed range back, which also normalises the CUSTOM
        ' entries.
        If Not (Me.ddPTOPeriod.SelectedValue.ToString.ToUpper = "ALL") Then
            Me.txtPnlDateFrom.Text = StartDate
            Me.txtPnlDateTo.Text = EndDate
        End If
    End Sub 'fp_FillPTOUsageDatedd

    ''' <summary>
    ''' Builds the two employee lookup tables used by the client-side autocomplete. The rights-based
    ''' filter is also kept in ViewState.
    ''' </summary>
    Private Sub fp_FillEmployeeID()
        ' Without the all-employees right, the filter limits the list either to the user alone or
        ' to the user plus employees whose EmpManager is the user. With that right, the filter is
        ' empty.
        If ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then

            If ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True Then
                ViewState("gs_EmpFilter") = " AND ((EmployeeID='" & Session("gs_UserID") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Session("gs_UserID") & "')) )"
            Else
                ViewState("gs_EmpFilter") = " AND (EmployeeID='" & Session("gs_UserID") & "') "
            End If
        Else
            ViewState("gs_EmpFilter") = ""
        End If

        Dim mdt_Data As DataTable = Nothing
        Dim ls_SQLStmt As String = ""
        Try

            ' Only the concatenation syntax differs by provider. The SQL branch wraps EmpFName in
            ' COALESCE so a missing first name still yields "ID |. ".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQLStmt = "SELECT  EmployeeID, EmployeeID + ' |. ' + COALESCE(EmpFName,'')  as ID "
            Else
                ls_SQLStmt = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
            End If
            ls_SQLStmt += " FROM Employee WHERE Status = 'Active' "
            ' Appending "" turns a missing ViewState entry into an empty string, so the statement
            ' still builds.
            ls_SQLStmt += ViewState("gs_EmpFilter") & ""
            ' When the checkbox is ticked, only rows with isSUB = 0 are listed. This applies to
            ' both tables built below.
            If Me.chkShowEmployeesOnly.Checked Then
                ls_SQLStmt += " AND isSUB = 0 "
            End If
            ls_SQLStmt += " ORDER BY EmployeeID;"
            ' This rights-filtered table is what txtEmpFrom's onkeyup handler names as
            ' 'PTOTableAjax', so the requester autocomplete offers only employees the user may
            ' request for.
            mdt_Data = mdlGDataAccess.gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQLStmt, 1, 10, Session("MaximumRecords"), True)
            Session("PTOTableAjax") = mdt_Data

            Dim mdt1 As New DataTable

            ' The filter was appended verbatim, so removing that exact text restores an unfiltered
            ' query. The isSUB condition and ORDER BY stay in place.
            If Not (ViewState("gs_EmpFilter") & "") = "" Then
                ls_SQLStmt = ls_SQLStmt.Replace(ViewState("gs_EmpFilter"), "")
            End If

            ' The approver table lists every active employee, optionally only those with isSUB =
            ' 0. txtEmpTo's autocomplete reads it as 'PTOTableAjax_ReqTo'.
            mdt1 = mdlGDataAccess.gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQLStmt, 1, 10, Session("MaximumRecords"), True)
            Session("PTOTableAjax_ReqTo") = mdt1
        Catch ex As Exception
        Finally

        End Try
    End Sub 'fp_FillEmployeeID

    ''' <summary>
    ''' Runs from PreRender, after any postback event handlers. That lets the Emponly value set in
    ''' chkShowEmployeesOnly_CheckedChanged reach the showemponly argument of the same response.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        ' The requester list passes both rights flags to GetFullList. The approver list on the
        ' next line passes neither, matching the filtered and unfiltered session tables.
        lstFromID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtEmpFrom&flts=false&SkipEmployeeControl=True&showemponly=" & Emponly & "&TERUDNUrTEs=" & ViewState("giPTO_AllowReadUpdateAllEmployeeData") & "&EmpMNGR=" & ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','divFullList','txtEmpFrom',true);")
        lstToID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtEmpTo&flts=false&SkipEmployeeControl=True&showemponly=" & Emponly & "','divFullList','txtEmpTo');")
        ' Any text containing '[' is cleared before GetItems runs against the requester table.
        txtEmpFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOTableAjax',true)")
        txtEmpFrom.Attributes.Add("autocomplete", "off")
        txtEmpFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpFrom')")

        ' The postback names 'txtProject' as its target and fires only when HiddenField1 holds 1.
        ' Page_Load resets it to 0.
        txtEmpFrom.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txtProject','');")

        ' This is the same autocomplete wiring as txtEmpFrom, but it reads the unfiltered approver
        ' table.
        txtEmpTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOTableAjax_ReqTo',true)")
        txtEmpTo.Attributes.Add("autocomplete", "off")
        txtEmpTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpTo')")

        Me.lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/pto_request.htm',false);return false;")
        Me.txtAreaPTORequest.Attributes.Add("onblur", "javascript:CleanString(this)")
        Me.txtAreaPTORequest.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        Me.lnkSend.Attributes.Add("onclick", "Javascript:return PTOvalidate();")

    End Sub 'fp_AddControlAttributes
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Call fp_AddControlAttributes()
    End Sub
    '*************************
    'New PTO Request is submitted
    '*************************
    Private Sub fp_save()
        ' Validation runs in order: requester, rights on the requester, approver, hours, and
        ' closing date. Each check shows an alert and exits before any row is written. After that
        ' come the PTO insert, the workflow entry, the optional in-app message, the confirm panel,
        ' and the optional email.
        Try

            Dim ldt_Date As Date
            Dim lstr_Query As String
            Dim lstr_fromDate As String
            Dim lstr_toDate As String
            Dim lstrGuid As String

            If txtEmpFrom.Text.Trim = String.Empty Then
                Alert.Show("Please provide who is requesting the time off.", "", False, "", Page.Title)
                txtEmpFrom.Focus()
                Exit Sub
            End If
            ' Without the all-employees right the requester is the user, or one the user manages, as in the page's list.
            If ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
                ' The server re-checks what the requester list allowed, because txtEmpFrom is free
                ' text. A count of zero means the typed ID is neither the user nor, when the
                ' manage right is set, someone the user manages.
                Dim ls_UserID As String = CStr(Session("gs_UserID"))
                Dim lb_Manage As Boolean = (ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True)
                ' The ? placeholders are positional, so the argument array must follow them.
                ' Without the manage right the arguments are (requester, user); with it they are
                ' (requester, user, user), the second user filling EmpManager = ?.
                If CInt(fp_RunWithParameters(True, Nothing, "SELECT COUNT(*) FROM Employee WHERE EmployeeID = ? AND (EmployeeID = ?" & If(lb_Manage, " OR EmpManager = ?)", ")"),
                                             If(lb_Manage, New Object() {txtEmpFrom.Text.Trim, ls_UserID, ls_UserID}, New Object() {txtEmpFrom.Text.Trim, ls_UserID}))) = 0 Then
                    Alert.Show("Your security settings do not allow you to request time off for this " & Session("gs_Employee_CusLabels_0") & ".", "", False, "", Page.Title)
                    txtEmpFrom.Focus()
                    Exit Sub
                End If
            End If

            If txtEmpTo.Text.Trim = String.Empty Then
                Alert.Show("Please select who the request should be sent to.", "", False, "", Page.Title)
                txtEmpTo.Focus()
                Exit Sub
            End If
            If txtTOPHours.Text.Trim = String.Empty Then
                Alert.Show("Please enter the value in Hours field.", "", False, "", Page.Title)
                txtTOPHours.Focus()
                Exit Sub
            End If

            ' A blank request date skips this check. Otherwise a date on or before the session's
            ' closing date is rejected. For example, with a closing date of 31 March, a request
            ' dated 31 March is refused.
            If "" & txtDate.Text <> "" Then
                ldt_Date = Date.Parse(txtDate.Text)
                If Session("gs_ClosingDate") & "" <> "" Then
                    If ldt_Date <= Session("gs_ClosingDate") Then
                        Alert.Show("Requested date cannot be set to a date older than the closing date.", "", False, "", Page.Title)
                        Exit Sub
                    End If
                End If
            End If

            lstr_Query = ""

            ' The same GUID becomes the PTORequests PTOID and is passed to gf_WriteToWorkFlow,
            ' which ties the workflow entry to this request.
            lstrGuid = System.Guid.NewGuid.ToString()

            lstr_fromDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtTimeOffFrom.Text).Day, CDate(Me.txtTimeOffFrom.Text).Month, CDate(Me.txtTimeOffFrom.Text).Year)
            lstr_toDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtTimeOffTo.Text).Day, CDate(Me.txtTimeOffTo.Text).Month, CDate(Me.txtTimeOffTo.Text).Year)

            lstr_Query = "INSERT INTO PTORequests (PTOID,EmployeeID,ApprovedBy,TotalHours,ApprovalStatus,RequestMemo,PaidHours,UnPaidHours,CompTimeHours,DateRequested,StartDate,EndDate,LastUpdated)"
            lstr_Query += " VALUES("
            ' Jet takes a {guid {...}} literal, while other providers take the braced GUID as a
            ' quoted string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lstr_Query += " {guid {" & lstrGuid & "}}, "
            Else
                lstr_Query += " '{" & lstrGuid & "}', "
            End If
            lstr_Query += "'" & txtEmpFrom.Text.Trim.Replace("'", "''") & "', "
            lstr_Query += "'" & txtEmpTo.Text.Trim.Replace("'", "''") & "', "
            ' The row columns follow the column list in order. Total hours come next, then an
            ' ApprovalStatus of 1 for a new request, then the memo.
            lstr_Query += gf_ConvertNumToUSDecimal(txtTOPHours.Text) & ","
            lstr_Query += "1,'"
            lstr_Query += gf_CleanString(txtAreaPTORequest.Value) & "', "
            ' Blank paid, unpaid or comp boxes are stored as 0 rather than left empty, so the
            ' numeric columns always receive a value.
            lstr_Query += IIf(txtPaidHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(txtPaidHours.Text.Trim)) & ", "
            lstr_Query += IIf(txtUNPaidHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(txtUNPaidHours.Text.Trim)) & ", "
            lstr_Query += IIf(txtCompHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(txtCompHours.Text.Trim)) & ", "

            ' Dates go through MakeUSDATE for every provider. Only the delimiters differ: quotes
            ' for SQL and # for the others. LastUpdated is stored in UTC.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lstr_Query += "'" & MakeUSDATE(CDate(txtDate.Text), True) & "',"
                lstr_Query += "'" & MakeUSDATE(CDate(lstr_fromDate), True) & "',"
                lstr_Query += "'" & MakeUSDATE(CDate(lstr_toDate), True) & "',"
                lstr_Query += "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
            Else
                lstr_Query += "#" & MakeUSDATE(CDate(txtDate.Text), True) & "#,"
                lstr_Query += "#" & MakeUSDATE(CDate(lstr_fromDate), True) & "#,"
                lstr_Query += "#" & MakeUSDATE(CDate(lstr_toDate), True) & "#,"
                lstr_Query += "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
            End If

            Call mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), lstr_Query)

            ' Records the request against the approver in txtEmpTo, keyed by the PTOID GUID
            ' created above.
            Call mdlGProc.gf_WriteToWorkFlow(lstrGuid, 16, 1, Session("gs_UserID"), txtEmpTo.Text.Trim, mdlGProc.gf_CleanString(txtAreaPTORequest.Value), "Billing and Payroll", Nothing, Nothing, "", -1)

            Dim blnNotify As Boolean = False
            'get notify status
            blnNotify = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), txtEmpTo.Text.Trim.ToUpper & "_NOTIFY_PTO_VIA_EMAIL", "0", False, "")
            'get messaging status
            Dim MessageStat As String = String.Empty
            ' The approver's delivery setting maps "1" to Email and "2" to Message. Any other
            ' value, including the "0" default, is treated as Both.
            Dim strMessageStatus As String = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), txtEmpTo.Text.Trim.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
            If strMessageStatus = "1" Then
                MessageStat = "Email"
            ElseIf strMessageStatus = "2" Then
                MessageStat = "Message"
            ElseIf strMessageStatus = "3" Then
                MessageStat = "Both"
            Else
                MessageStat = "Both"
            End If

            ' The notify flag gates both channels. With a Both setting, one request produces both
            ' an in-app message and an email.
            If blnNotify = True Then
                If MessageStat.ToUpper = "BOTH" OrElse MessageStat.ToUpper = "MESSAGE" Then
                    'add a record in BQMessage table


                    lstrGuid = System.Guid.NewGuid.ToString()
                    ' A new GUID was assigned to lstrGuid just above, so the message ID differs
                    ' from the PTOID already used by the request and the workflow entry.
                    Dim strMessage As String
                    strMessage = txtEmpFrom.Text.Trim & " has requested Personal Time off "
                    strMessage &= " for " & txtTOPHours.Text & " hours, starting on " & lstr_fromDate & " and ending on " & lstr_toDate & "." & vbNewLine
                    strMessage &= "Please go to the PTO Review screen to approve or reject this request."
                    If "" & txtAreaPTORequest.InnerText <> "" Then
                        strMessage &= vbNewLine & "Reason for time off request:" & vbNewLine & "--------------------------------------" & vbNewLine & txtAreaPTORequest.InnerText & ""
                    End If

                    ' The message is dated with the request date, sent from the requester, and
                    ' addressed to the approver. Quotes in the text are doubled for the SQL
                    ' literal.
                    lstr_Query = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
                    lstr_Query += " VALUES("
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lstr_Query += " {guid {" & lstrGuid & "}}, "
                        lstr_Query += "#" & MakeUSDATE(CDate(txtDate.Text), True) & "#, "
                        lstr_Query += "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
                    Else
                        lstr_Query += " '{" & lstrGuid & "}', "
                        lstr_Query += "'" & MakeUSDATE(CDate(txtDate.Text), True) & "', "
                        lstr_Query += "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
                    End If
                    lstr_Query += "'" & txtEmpFrom.Text.Trim.Replace("'", "''") & "', "
                    lstr_Query += "'" & txtEmpTo.Text.Trim.Replace("'", "''") & "', "
                    lstr_Query += "6, "
                    lstr_Query += "0, "
                    lstr_Query += "'" & strMessage.Replace("'", "''") & "')"

                    Call mdlGDataAccess.gf_ExecuteQuery(Session("cnGlobal"), lstr_Query)
                End If

            End If
            ' The confirm panel appears after every successful save, whatever the notify settings.
            ' The main and bottom panels stay disabled until btnYesConfirm or btnNoConfirm
            ' re-enables them.
            lblConfirm.Text = "Would you like to send an email notification?"
            PnlConfirmPanel.Visible = True
            pnlMain.Enabled = False
            pnlBottom.Enabled = False

            If blnNotify Then
                If MessageStat.ToUpper = "BOTH" OrElse MessageStat.ToUpper = "EMAIL" Then
                    ' The sender address comes from the SMTP_EMAIL_FROM setting. The recipient is
                    ' the approver's EmpEmail.
                    Dim lstrSQLAddress As String = mdlGProc.gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SMTP_EMAIL_FROM", "", False, "")
                    Dim lstrEmail As String = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & txtEmpTo.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))

                    ' An approver with no email address on file gets no email, and the rest of the
                    ' save still completes.
                    If lstrEmail <> "" Then
                        Dim lfResult = mdlGProc.gf_SendEmail(lstrEmail, "", "", lstrSQLAddress, txtEmpFrom.Text.Trim & " has requested Personal Time Off", txtEmpFrom.Text.Trim & " has requested Personal Time Off for your approval")
                    End If
                End If
            End If

            'Write sucess in event log
            lnkSend.Enabled = False
            ' lnkSend was disabled just above, so a second request cannot be sent from this form
            ' until fp_New re-enables it.
            WriteToEventLogFile(Session("gs_UserID").ToString, "PTO", "New", Me.txtEmpFrom.Text.Trim)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the usage panel for the requester over the panel date range. It then sets txtTOPHours
    ''' to per-day hours multiplied by the number of weekdays in the time-off range.
    ''' </summary>
    Private Sub GetPTOUsageInfo()
        Try
            Dim objReader As IDataReader = Nothing
            Dim lstrFromDate As String
            Dim lstrToDate As String
            Dim lstrQuery As String
            Dim lstrSQL As String
            Dim dateFrom As Date
            Dim dateTo As Date
            Dim I As Long 'For workdays count      
            Dim lstrDefaultProject As String
            Dim ld_CompTimeEarnedHours As Double
            Dim ld_CompTimeUsedHours As Double
            Dim ld_SickAllowed As Double
            Dim ld_SickUsed As Double
            Dim ld_VacAllowed As Double
            Dim ld_VacUsed As Double

            ' With no requester, every usage box is set to 0 and the per-day hours are set to 0,
            ' so the final multiplication gives 0 hours.
            If txtEmpFrom.Text.Trim <> "" Then
                lstrSQL = String.Empty
                lstrFromDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtPnlDateFrom.Text).Day, CDate(Me.txtPnlDateFrom.Text).Month, CDate(Me.txtPnlDateFrom.Text).Year)
                lstrToDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtPnlDateTo.Text).Day, CDate(Me.txtPnlDateTo.Text).Month, CDate(Me.txtPnlDateTo.Text).Year)

                ' The range is inclusive at both ends through BETWEEN. Jet uses # delimiters, and
                ' other providers use quoted dates.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lstrDefaultProject = " AND TimeEntry.TEDATE Between #" & MakeUSDATE(lstrFromDate, False) & "# AND #" & MakeUSDATE(lstrToDate, False) & "# "
                Else
                    lstrDefaultProject = " AND TimeEntry.TEDATE Between '" & MakeUSDATE(lstrFromDate, False) & "' AND '" & MakeUSDATE(lstrToDate, False) & "' "
                End If

                ld_CompTimeEarnedHours = 0
                ld_CompTimeUsedHours = 0
                ld_SickAllowed = 0
                ld_SickUsed = 0
                ld_VacAllowed = 0
                ld_VacUsed = 0
                ' MAX on the Employee columns returns that employee's single value across the
                ' joined rows. The conditional SUMs total TEHours per activity ID, which is taken
                ' from the session defaults. Comp time earned instead sums aHours on rows flagged
                ' TECompTime.
                lstrSQL = "SELECT "
                lstrSQL += "MAX(StandardDayHours) AS [STANDARDHOURS],"
                lstrSQL += "MAX(EmpVac) AS [VACALLOWED],"
                lstrSQL += "MAX(EmpSick) AS [SICKALLOWED],"
                lstrSQL += "MAX(EmpHol) AS [HOLALLOWED],"

                ' Jet and the other providers get the same totals, written with IIF for Jet and
                ' CASE WHEN for the others.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    lstrSQL += "SUM(IIF(ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENVAC") & "',TEHours,0)) AS [VACUSED],"
                    lstrSQL += "SUM(IIF(ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENSICK") & "',TEHours,0) )AS [SICKUSED],"
                    lstrSQL += "SUM(IIF(ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENHOL") & "',TEHours,0)) AS [HOLUSED],"
                    lstrSQL += "SUM(IIF(TimeEntry.TECompTime <> 0,aHours,0)) AS [COMPEARNED],"
                    lstrSQL += "SUM(IIF(ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENCOMP") & "',TEHours,0)) AS [COMPUSED]"
                Else
                    lstrSQL += "SUM(CASE WHEN ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENVAC") & "'THEN TEHours ELSE 0 END) AS [VACUSED],"
                    lstrSQL += "SUM(CASE WHEN ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENSICK") & "'THEN TEHours ELSE 0 END )AS [SICKUSED],"
                    lstrSQL += "SUM(CASE WHEN ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENHOL") & "'THEN TEHours ELSE 0 END) AS [HOLUSED],"
                    lstrSQL += "SUM(CASE WHEN TimeEntry.TECompTime <> 0 THEN aHours ELSE 0 END) AS [COMPEARNED],"
                    lstrSQL += "SUM(CASE WHEN ActivityID ='" & HttpContext.Current.Session("gs_DefaultGENCOMP") & "'THEN TEHours ELSE 0 END) AS [COMPUSED]"
                End If
                ' This aggregate has no GROUP BY, so it returns one row. When the employee has no
                ' time entries in the range, every column is NULL, and the DBNull checks below
                ' leave the totals at 0.
                lstrSQL += "FROM Employee INNER JOIN TimeEntry ON Employee.EmployeeID=TimeEntry.EmployeeID "
                lstrSQL += "WHERE Employee.EmployeeID='" & txtEmpFrom.Text.Replace("'", "''") & "' "
                lstrSQL += lstrDefaultProject
                lstrSQL += ";"
                objReader = gf_ExecuteReader(lstrSQL, Session("cnGlobal"))
                While objReader.Read
                    If Not objReader.Item("VACALLOWED") Is DBNull.Value Then ld_VacAllowed = objReader.Item("VACALLOWED")
                    If Not objReader.Item("SICKALLOWED") Is DBNull.Value Then ld_SickAllowed = objReader.Item("SICKALLOWED")
                    If Not objReader.Item("VACUSED") Is DBNull.Value Then ld_VacUsed = objReader.Item("VACUSED")
                    If Not objReader.Item("SICKUSED") Is DBNull.Value Then ld_SickUsed = objReader.Item("SICKUSED")
                    If Not objReader.Item("COMPEARNED") Is DBNull.Value Then ld_CompTimeEarnedHours = objReader.Item("COMPEARNED")
                    If Not objReader.Item("COMPUSED") Is DBNull.Value Then ld_CompTimeUsedHours = objReader.Item("COMPUSED")
                    ' A NULL STANDARDHOURS here usually means there were no entries in the range.
                    ' The per-day hours are then read directly from Employee, falling back to "0"
                    ' when nothing comes back.
                    If Not objReader.Item("STANDARDHOURS") Is DBNull.Value Then
                        Me.txtTOPHours.Text = (objReader.Item("STANDARDHOURS"))
                    Else
                        lstrQuery = gf_ExecuteQueryScalar("SELECT StandardDayHours FROM EMPLOYEE WHERE EmployeeID='" & txtEmpFrom.Text.Replace("'", "''") & "'", Session("cnGlobal"))
                        If Not lstrQuery = "" Then
                            Me.txtTOPHours.Text = lstrQuery
                        Else
                            Me.txtTOPHours.Text = "0"
                        End If
                    End If
                End While
                mdlGProc.gp_CloseReader(objReader)
                Me.txtPTOUCompTime.Text = FormatNumber(CDec(ld_CompTimeEarnedHours), gs_DecimalPlacesForAmounts)
                Me.txtPTOUCompTimeUsed.Text = FormatNumber(CDec(ld_CompTimeUsedHours), gs_DecimalPlacesForAmounts)
                ' Each balance is allowed minus used. For example, 80 vacation hours allowed with
                ' 24 used shows 56.
                Me.txtPTOUCompTimeBalance.Text = FormatNumber(CDec(ld_CompTimeEarnedHours) - CDec(ld_CompTimeUsedHours), gs_DecimalPlacesForAmounts)
                Me.txtSick.Text = FormatNumber(CDec(ld_SickAllowed), gs_DecimalPlacesForAmounts)
                Me.txtSickUsed.Text = FormatNumber(CDec(ld_SickUsed), gs_DecimalPlaces)
                Me.txtSickBalance.Text = FormatNumber(CDec(ld_SickAllowed) - CDec(ld_SickUsed), gs_DecimalPlacesForAmounts)
                Me.txtPTOUVacation.Text = FormatNumber(CDec(ld_VacAllowed), gs_DecimalPlacesForAmounts)
                Me.txtPTOUVacationUsed.Text = FormatNumber(CDec(ld_VacUsed), gs_DecimalPlacesForAmounts)
                Me.txtPTOUVacationBalance.Text = FormatNumber(CDec(ld_VacAllowed) - CDec(ld_VacUsed), gs_DecimalPlacesForAmounts)
                ' A zero per-day value defaults to 8 hours for an employee, before the weekday
                ' multiplication below.
                If Convert.ToDouble(Me.txtTOPHours.Text) = 0 Then Me.txtTOPHours.Text = "8"

            Else
                Me.txtPTOUCompTime.Text = "0"
                Me.txtSick.Text = "0"
                Me.txtPTOUVacation.Text = "0"
                Me.txtPTOUCompTimeUsed.Text = "0"
                Me.txtSickUsed.Text = "0"
                Me.txtPTOUVacationUsed.Text = "0"
                Me.txtPTOUCompTimeBalance.Text = "0"
                Me.txtSickBalance.Text = "0"
                Me.txtPTOUVacationBalance.Text = "0"
                Me.txtTOPHours.Text = "0"
            End If

            'Count number of work days
            dateFrom = mdlGProc.gf_ConvertDateToString(CDate(Me.txtTimeOffFrom.Text).Day, CDate(Me.txtTimeOffFrom.Text).Month, CDate(Me.txtTimeOffFrom.Text).Year)
            dateTo = mdlGProc.gf_ConvertDateToString(CDate(Me.txtTimeOffTo.Text).Day, CDate(Me.txtTimeOffTo.Text).Month, CDate(Me.txtTimeOffTo.Text).Year)

            I = 0
            ' Both ends are inclusive, and only Saturday and Sunday are skipped. For example,
            ' Friday to Monday counts 2 days. A From date later than the To date counts 0.
            Do Until dateFrom.Date > dateTo.Date
                If dateFrom.DayOfWeek <> DayOfWeek.Saturday AndAlso dateFrom.DayOfWeek <> DayOfWeek.Sunday Then
                    I = I + 1
                End If
                dateFrom = dateFrom.AddDays(1)
            Loop

            ' Example: Monday to Friday with 8 per-day hours gives 5 × 8 = 40. Each call re-reads
            ' the per-day value first, so results never compound across calls.
            Me.txtTOPHours.Text = I * Convert.ToDouble(Me.txtTOPHours.Text)
        Catch ex As Exception
        End Try
    End Sub 'GetPTOUsageInfo

    ''' <summary>
    ''' Loads the PTO rights into ViewState. Every right starts as True and is narrowed only when
    ''' security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurityPTO() As Boolean
        Dim arrUserSecurity(6) As Byte
        Dim i As Short
        Dim j As Short
        Dim lstrResult As String
        Me.ViewState("giPTO_AllowRead") = True
        Me.ViewState("giPTO_AllowUpdateDelete") = True
        Me.ViewState("giPTO_AllowPrint") = True
        Me.ViewState("giPTO_AllowApproveReject") = True
        Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True
        Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True
        ' Every slot defaults to 1, so a right missing from the stored settings string counts as
        ' allowed.
        For i = 0 To 6
            arrUserSecurity(i) = "1"
        Next i
        lstrResult = mdlGProc.gf_GetSecuritySettings(49, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' The settings string alternates flags and '|' characters. Empty slots become 1. A single
        ' Replace skips overlapping matches, so the call is repeated. For example, "1|||0" becomes
        ' "1|1||0" and then "1|1|1|0".
        lstrResult = lstrResult.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        j = 0
        ' Stepping by 2 reads only the flag characters. For "1|0|1" the flags are 1, 0 and 1,
        ' placed in slots 0, 1 and 2.
        For i = 0 To Len(Trim(lstrResult)) - 1 Step 2
            ' A read past the end of the string or past slot 6 is caught, leaving that slot at its
            ' default.
            Try
                arrUserSecurity(j) = lstrResult.Substring(i, 1)
            Catch
            End Try
            j += 1
        Next i

        ' Only slots 0 through 5 are mapped to rights. The last slot of the array is read into but
        ' never used.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If arrUserSecurity(0) = 0 Then Me.ViewState("giPTO_AllowRead") = False
            If arrUserSecurity(1) = 0 Then Me.ViewState("giPTO_AllowUpdateDelete") = False
            If arrUserSecurity(2) = 0 Then Me.ViewState("giPTO_AllowPrint") = False
            If arrUserSecurity(3) = 0 Then Me.ViewState("giPTO_AllowApproveReject") = False
            If arrUserSecurity(4) = 0 Then Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False
            If arrUserSecurity(5) = 0 Then Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False
        End If

    End Function
    Private Sub fp_ImplementSecurities()
        ' A user without read rights gets the permission message, and the response ends here.
        If ViewState("giPTO_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Print denial disables all three print links. This matters because fp_PrintReport itself
        ' does not check the print right.
        If ViewState("giPTO_AllowPrint") = False Then
            Me.lnkPrint.Enabled = False
            Me.lnkPrintPTO2.Enabled = False
            Me.lnkPrintPTO3.Enabled = False
        End If
    End Sub 'fp_ImplementSecurities

    ''' <summary>
    ''' Clears the request and usage fields and resets the period to index 4. It then recomputes the
    ''' range and usage; with an empty requester, usage shows zeros. The time-off and request dates
    ''' are left unchanged.
    ''' </summary>
    Private Sub fp_New()
        txtEmpFrom.Text = ""
        txtEmpTo.Text = ""
        txtUNPaidHours.Text = ""
        txtPaidHours.Text = ""
        txtCompHours.Text = ""
        txtAreaPTORequest.Value = ""
        txtPTOUCompTime.Text = ""
        txtPTOUCompTimeUsed.Text = ""
        txtPTOUCompTimeBalance.Text = ""
        txtPTOUVacation.Text = ""
        txtPTOUVacationUsed.Text = ""
        txtPTOUVacationBalance.Text = ""
        txtSick.Text = ""
        txtSickUsed.Text = ""
        txtSickBalance.Text = ""
        ddPTOPeriod.SelectedIndex = 4
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()
        ' Re-enables the send link that fp_save disabled after a successful request.
        lnkSend.Enabled = True
    End Sub 'fp_new
    ''' <summary>
    ''' The range must be recomputed before usage, because GetPTOUsageInfo reads the panel dates
    ''' that fp_FillPTOUsageDatedd writes.
    ''' </summary>
    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()
        ddPTOPeriod.Focus()
    End Sub
    '*************************
    'Name of the EmployeeReqFrom is entered and pressing tab
    '*************************
    Protected Sub txtEmpFrom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpFrom.TextChanged
        ' A new requester reloads the usage totals and also recomputes txtTOPHours from that
        ' employee's per-day hours.
        GetPTOUsageInfo()
        txtEmpFrom.Focus()
    End Sub

    '*************************
    ' Clicking on lnkNew wipes out all the controls on this page
    '*************************
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_New()
    End Sub
    '*************************
    ' Clicking on lnkRefresh clicks the data in the   
    ' Hours used Panel
    '*************************
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        GetPTOUsageInfo()
    End Sub
    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        fp_save()
    End Sub
    '*************************
    'User clicks  "NO" button on the confirmation panel 
    ' and disables the confirmation panel
    '*************************
    Protected Sub btnNoConfirm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNoConfirm.Click
        ' Restores the panels that fp_save disabled when it showed the confirmation.
        pnlMain.Enabled = True
        pnlBottom.Enabled = True
        PnlConfirmPanel.Visible = False
    End Sub
    '*************************
    'In Send button clickedconfirmation panel pops up
    '*************************
    Protected Sub btnYesConfirm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYesConfirm.Click
        ' Opens PTOEmail.aspx in a pop-up, passing the request details in the query string.
        pnlMain.Enabled = True
        pnlBottom.Enabled = True
        PnlConfirmPanel.Visible = False
        Dim lstr_fromDate As String
        Dim lstr_toDate As String
        Dim lstrParams As String
        lstr_fromDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtTimeOffFrom.Text).Day, CDate(Me.txtTimeOffFrom.Text).Month, CDate(Me.txtTimeOffFrom.Text).Year)
        lstr_toDate = mdlGProc.gf_ConvertDateToString(CDate(Me.txtTimeOffTo.Text).Day, CDate(Me.txtTimeOffTo.Text).Month, CDate(Me.txtTimeOffTo.Text).Year)

        ' '&' inside the IDs is replaced with "$$" so it cannot split the query string. The hours
        ' are sent as currently shown in txtTOPHours.
        lstrParams = "from=" & Me.txtEmpFrom.Text.Trim.Replace("&", "$$") & "&to=" & Me.txtEmpTo.Text.Trim.Replace("&", "$$") & "&hours=" & Me.txtTOPHours.Text & "&dateFrom=" & lstr_fromDate & "&dateTo=" & lstr_toDate

        ' The window.open script is registered under the key "MyWin", so it is emitted once per
        ' response.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "MyWin", "<script language=Javascript> var Wnd=window.open('PTOEmail.aspx?" + lstrParams + "','PTOEmail','status=0,top=200,left=300,toolbar=0,height=480,scrollbars=1,resizable=0, width=720');Wnd.focus()</script>")
    End Sub
    ''' <summary>
    ''' Builds a record selection formula from the requester and the user's rights, then hands it to
    ''' gp_PrintReportNET with a report file under the session's reports path. An empty report name
    ''' does nothing.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_fileName As String = ""
        Dim ls_selFormula As String = ""
        Dim li_numCopies As Int16 = 0
        Dim lstr_listSelFormula() As String = Nothing
        Dim lstr_listSelFormula_as() As String = Nothing
        Dim lstr_windowTitle As String = ""
        Dim lstr_RecordOnlyIf As String = "{?PARAM"
        If ls_report <> "" Then
            If Me.txtEmpFrom.Text.Trim <> "" Then
                ls_selFormula = "({Employee.EmployeeID} ='" & Me.txtEmpFrom.Text.Trim.Replace("'", "''") & "')"
            End If
            ' Without the all-employees right, the formula is ANDed with the user's own ID, or
            ' with the user's ID or managed employees. For example, requester E1 and a managing
            ' user U1 give ({Employee.EmployeeID} ='E1') AND ({Employee.EmployeeID} ='U1' OR
            ' {Employee.EmpManager} ='U1').
            If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
                If ls_selFormula <> "" Then ls_selFormula &= " AND "
                If Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False Then
                    ls_selFormula &= "({Employee.EmployeeID} ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')"
                Else
                    ls_selFormula &= "({Employee.EmployeeID} ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR {Employee.EmpManager} ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')"
                End If
            End If
            ' The formula is stored in the session only when it is non-empty, so a previous value
            ' stays when there is nothing to filter.
            If ls_selFormula <> "" Then
                Session("ls_SelFormula") = ls_selFormula
            End If
            Try
                ls_fileName = Session("ReportsPath") & "\" & ls_report
                mdlReports.gp_PrintReportNET("PV", ls_fileName, ls_selFormula, li_numCopies, lstr_listSelFormula, lstr_listSelFormula_as, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
            Catch ex As Exception
                mdlGProc.gp_ExceptionHandler(ex, False, "")
            End Try
        End If
    End Sub
    Protected Sub txtEmpTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpTo.TextChanged
        txtEmpTo.Focus()
    End Sub
    '*************************
    'Clicking on PTO Report link launches the report
    '*************************
    Protected Sub lnkPrintPTO2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPTO2.Click
        fp_PrintReport("Employee\Personal Time Off By Employee.rpt")
    End Sub
    Protected Sub lnkPrintPTO3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPTO3.Click
        fp_PrintReport("Employee\Employee Vac Sick Holiday Hours.rpt")
    End Sub

    ''' <summary>
    ''' Emponly feeds the showemponly argument written in PreRender. The rebuild below reapplies the
    ''' isSUB = 0 filter to both autocomplete tables.
    ''' </summary>
    Protected Sub chkShowEmployeesOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowEmployeesOnly.CheckedChanged
        If chkShowEmployeesOnly.Checked Then
            Emponly = True
        Else
            Emponly = False
        End If
        fp_FillEmployeeID()
    End Sub
End Class 'PTO_PTORequest
