Imports System.Data.OleDb
Imports System.Web.Script.Serialization

''' <summary>
''' Page that answers small client requests with short text bodies. The "operation" query value
''' picks the action. Results come back as plain words ("true", "success", "-1"), a "start###end"
''' date pair, HTML-encoded text, or a run of serialized JSON fragments. Shared state lives in
''' Session: the connection in "cnGlobal", the user and security flags, and values that other pages
''' leave behind, such as "Security_UpdateValues", "HasLinkedFiles" and "FileExportComplete".
''' </summary>
Public Class MultiPurposeAJAXFunctions
    Inherits BasePage
    ''' <summary>
    ''' Runs the session gate first, then compares the upper-cased operation with each constant in
    ''' turn. Only the first matching branch runs. An operation that matches nothing, or a branch
    ''' with no body, sends back an empty response.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The request must carry a session whose "ID" entry equals its own SessionID. Otherwise
        ' the body is left empty, and Response.End stops the page so that no operation below runs.
        If Session("ID") <> Session.SessionID Then
            Response.Write("")
            Response.End()
        End If

        ' The value is upper-cased before each comparison, so "getReportDescription" and
        ' "GETREPORTDESCRIPTION" reach the same branch.
        If Request.QueryString("operation").ToUpper = "GETPTOHOURS" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETFEESCHEDULEDETAIL" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETELMOREOPTIONSISTTIME" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETTEMOREOPTIONSISTTIME" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETREMINDERDATA" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETMESSAGEDATA" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETMEMORIZEDINVOICES" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETPROJECTGROUPDATA" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETLOGGEDINUSERS" Then

        ElseIf Request.QueryString("operation").ToUpper = "SETLOGGEDINUSERSDATA" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETEMAILIDSFORPATCHNOTIFICATION" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETREPORTDESCRIPTION" Then
            ' Reads "reportName" from the query string and writes that report's stored
            ' description.
            fp_getReportDescription()

        ElseIf Request.QueryString("operation").ToUpper = "GETEXPENSEPARTOFCONTRACTAMOUNT" Then

        ElseIf Request.QueryString("operation").ToUpper = "GETCONTROLHOURSSUMMARY" Then

        ElseIf Request.QueryString("operation").ToUpper = "UPDATEINVOICETEMPLATE" Then

        ElseIf Request.QueryString("operation").ToUpper = "VALIDATESECURITYPROFILETEMPLATE" Then
            ' Reads the posted "txtTemplate" and answers "true" when a security template with that
            ' name already exists.
            fp_ValidateSecurityProfileTemplate()
        ElseIf Request.QueryString("operation").ToUpper = "UPDATEEMPLOYEESECURITY" Then
            ' Applies the security change staged in Session("Security_UpdateValues"); the posted
            ' "pOperation" and "yesNo" fields choose what is done.
            fp_UpdateEmployeeSecurity()
        ElseIf Request.QueryString("operation").ToUpper = "CHECKUSERSECURITYPROFILE" Then
            ' Answers with the template name assigned to the posted employee, or "-1" when there
            ' is none.
            fp_checkUserSecurityProfile()

        ElseIf Request.QueryString("operation").ToUpper = "GETCONTROLUNITSSUMMARY" Then

        ElseIf Request.QueryString("operation").ToUpper = "TEMPLATEDELETECONFIRMATION" Then
            ' Answers with the confirmation text to show before deleting the posted template; the
            ' wording depends on whether any employee still uses it.
            fp_TemplateDeleteConfirmation()
        ElseIf Request.QueryString("operation").ToUpper = "RESETCURRENTBRIDSESSION" Then

        ElseIf Request.QueryString("operation").ToUpper = "DELETELINKEDFILES" Then
            ' The delete runs only when the session holds a "HasLinkedFiles" entry; that object is
            ' converted to Boolean when it is passed in.
            If Not System.Web.HttpContext.Current.Session.Item("HasLinkedFiles") Is Nothing Then
                fp_DeleteLinkedFilesForUnsavedPayments(System.Web.HttpContext.Current.Session.Item("HasLinkedFiles"))
            End If
        ElseIf Request.QueryString("operation").ToUpper = "GETDATES" Then
            ' Answers with a "start###end" date pair for the named range in "value".
            fp_GetDateRangeOptions()
        ElseIf Request.QueryString("operation").ToUpper = "GETSUMMARY" Then

        ElseIf Request.QueryString("operation").ToUpper = "FP_SAVETODO_TE" Then

        ElseIf Request.QueryString("operation").ToUpper = "FILTERSERVICEEXPENSE" Then

        ElseIf Request.QueryString("operation").ToUpper = "TYPEAHEAD" Then
            ' Runs only when "sqlQuery" is present and non-empty; otherwise the response stays
            ' empty.
            If (Not Request.QueryString("sqlQuery") Is Nothing AndAlso Request.QueryString("sqlQuery").Length > 0) Then
                fp_GetTypeAheadList(Request.QueryString("sqlQuery"))
            End If
        ElseIf Request.QueryString("operation").ToUpper = "GETPROJECTLISTFORBR" Then
            ' Answers with the project list, narrowed to the user's assigned projects when
            ' security applies.
            GetProjectListBR()
        ElseIf Request.QueryString("operation").ToUpper = "POSTUPDATESELECTIONFLAG" Then
            ' Without an "action" parameter nothing is updated and nothing is written.
            If (Not Request.QueryString("action") Is Nothing) Then
                PostUpdateSelectionFlag(Request.QueryString("action"))
            End If
        ElseIf Request.QueryString("operation").ToUpper = "TEELLINKEDTOAP" Then
            ' The TEELID value is passed on as received.
            If (Not Request.QueryString("TEELID") Is Nothing) Then
                checkIfTEELLinkedToAP(Request.QueryString("TEELID"))
            End If
        ElseIf Request.QueryString("operation").ToUpper = "GETMINIMUMHOURS" Then
            ' Answers with the minimum hours of the activity given in "pActivityID".
            fp_GetActivityHours()
        ElseIf Request.QueryString("operation").ToUpper = "SETPROJECTCONTROLTODO" Then
            If Not Request.QueryString("currentEmployeeID") Is Nothing AndAlso _
            Not Request.QueryString("currentProjectID") Is Nothing Then

            End If
        ElseIf Request.QueryString("operation").ToUpper = "CHECKFILEEXPORTSTATUS" Then
            ' Session entries compare as text, so only a stored value equal to "True" gives
            ' "True". A missing entry or any other value gives "False".
            If Session("FileExportComplete") = "True" Then
                Response.Write("True")
            Else
                Response.Write("False")
            End If
        End If
    End Sub
    Private Sub checkIfTEELLinkedToAP(ByVal TEELID As String)
    End Sub
    ''' <summary>
    ''' Sets Project.SelectionFlag from two ID lists. "ProjectIds" holds the checked projects and
    ''' "UncheckedProjectIds" the unchecked ones. "ADD" sets checked projects to -1 and unchecked
    ''' ones to 0. "CLEAR" resets every flagged project to 0. Any other action leaves both
    ''' statements as empty strings before they are run. The response is "success" or "failed".
    ''' </summary>
    Private Sub PostUpdateSelectionFlag(ByVal action As String)
        Dim sqlAddSQL, sqlRemoveSQL As String
        sqlAddSQL = String.Empty
        sqlRemoveSQL = String.Empty

        Dim sAddProjIDs, sRemoveProjIDs As String
        sAddProjIDs = ""
        sRemoveProjIDs = ""
        If (Not Me.Request.QueryString("ProjectIds") Is Nothing AndAlso _
            Me.Request.QueryString("ProjectIds") <> "") Then

            ' UnescapeDataString turns percent escapes back into characters, so "P1%2CP2" becomes
            ' "P1,P2" before the list is split.
            sAddProjIDs = System.Uri.UnescapeDataString(Me.Request.QueryString("ProjectIds"))
        End If
        If (Not Me.Request.QueryString("UncheckedProjectIds") Is Nothing AndAlso _
           Me.Request.QueryString("UncheckedProjectIds") <> "") Then
            sRemoveProjIDs = System.Uri.UnescapeDataString(Me.Request.QueryString("UncheckedProjectIds"))
        End If

        ' An absent list stays "" here, and fp_QuoteIDList returns "" for it, so the IN clause
        ' becomes IN('') and matches only an empty ProjectID.
        sAddProjIDs = fp_QuoteIDList(sAddProjIDs)
        sRemoveProjIDs = fp_QuoteIDList(sRemoveProjIDs)
        Select Case action
            Case "ADD"
                ' The quoted list already has "','" between items, so only the outer quotes are
                ' added here. For example, "P1','P2" becomes IN('P1','P2').
                sqlAddSQL = "UPDATE Project SET SelectionFlag=-1 WHERE ProjectID IN('" & sAddProjIDs & "')"
                sqlRemoveSQL = "UPDATE Project SET SelectionFlag=0 WHERE ProjectID IN('" & sRemoveProjIDs & "')"
            ' Only sqlAddSQL is set for CLEAR; sqlRemoveSQL stays an empty string.
            Case "CLEAR" 'uncheck Project ID
                sqlAddSQL = "UPDATE Project SET SelectionFlag=0 WHERE SelectionFlag <> 0"
        End Select
        Try
            ' The remove statement runs before the add statement, so an ID found in both lists
            ' ends with SelectionFlag -1. Both calls share one Try: if the first throws, the
            ' second never runs and "failed" is written.
            gf_ExecuteQuery(Session("cnGlobal"), sqlRemoveSQL)
            gf_ExecuteQuery(Session("cnGlobal"), sqlAddSQL)
            Response.Write("success")
        Catch ex As Exception
            Response.Write("failed")
        End Try
    End Sub
    ''' <summary>
    ''' Turns a list separated by commas or Chr(254) into items joined by "','", without the outer
    ''' quotes. Each item loses spaces and single quotes at its ends, and inner quotes are doubled.
    ''' Example: " P1 ,'P2',O'B" becomes "P1','P2','O''B". An empty input splits into one empty item
    ''' and returns "".
    ''' </summary>
    Private Function fp_QuoteIDList(ByVal pIDs As String) As String
        Dim parts() As String = pIDs.Replace(Chr(254), ",").Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = parts(i).Trim(" "c, "'"c).Replace("'", "''")
        Next
        Return String.Join("','", parts)
    End Function
    ''' <summary>
    ''' Loads SelectionFlag, ProjectID, ProjectName and ClientID, ordered by ProjectID. When no rows
    ''' come back, or the table is Nothing, the response body stays empty.
    ''' </summary>
    Private Sub GetProjectListBR()
        Dim strSQL As String = ""
        Dim prjDT As DataTable = Nothing
        ' The list is limited to projects linked to the user through EmployeeControl rows with
        ' ControlType 1 only when three things hold: the skip flag is False, security is on, and
        ' the user ID is not "SUPERVISOR" (in any case). "And" is used rather than "AndAlso", so
        ' all three session values are read each time.
        If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            strSQL = "SELECT SelectionFlag, ProjectID, ProjectName, ClientID FROM Project "
            strSQL &= " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
            ' The user ID from the session is placed straight between quotes in the text of the
            ' filter.
            strSQL += " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "'"
            strSQL &= " ORDER BY ProjectID;"
        Else
            strSQL = "SELECT SelectionFlag, ProjectID, ProjectName, ClientID FROM Project "
            strSQL &= "ORDER BY ProjectID;"
        End If
        prjDT = gf_GetDataTable2(Session("cnGlobal"), strSQL, True)
        If (prjDT IsNot Nothing AndAlso prjDT.Rows.Count > 0) Then
            Context.Response.ContentType = "application/json"
            Dim serializer = New JavaScriptSerializer()
            ' Each entry of the dictionary from JSONHelper is serialized on its own as a
            ' KeyValuePair object, with Key and Value properties. The entries are written back to
            ' back, so with more than one entry the body is a run of JSON objects, not one array.
            Dim dic As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(prjDT)
            For Each pair As KeyValuePair(Of String, Object) In dic
                Context.Response.Write(serializer.Serialize(pair))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs the SQL text given by the caller and answers with the same back-to-back KeyValuePair
    ''' JSON as GetProjectListBR. Nothing is written when the query returns no rows.
    ''' </summary>
    Private Sub fp_GetTypeAheadList(ByVal pSearchSQL As String)
        Dim typeAheadDT As DataTable = Nothing
        typeAheadDT = gf_GetDataTable2(Session("cnGlobal"), pSearchSQL, True)
        If (typeAheadDT IsNot Nothing AndAlso typeAheadDT.Rows.Count > 0) Then
            Context.Response.ContentType = "application/json"
            Dim serializer = New JavaScriptSerializer()
            Dim dic As Dictionary(Of String, Object) = JSONHelper.DataTableToJson(typeAheadDT)
            For Each pair As KeyValuePair(Of String, Object) In dic
                Context.Response.Write(serializer.Serialize(pair))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works out a start date (BasDat) and an end date (BasDate) for the range named in "value". It
    ''' writes them as "start###end". The defaults set before the Select come from "dateFrom" and
    ''' "dateTo" and the session. Most cases then overwrite both dates, so those defaults mostly
    ''' survive only in the unmatched Case Else and in CUSTOM-like paths.
    ''' </summary>
    Protected Sub fp_GetDateRangeOptions()
        Dim BasDat As Date
        Dim BasDate As Date
        Dim Today As Date
        Dim DayOfWeek As Integer
        Dim DayOfMonth As Integer
        Dim Dateval As String
        Dim RetVal As String = ""
        Dim Quarter As Short
        Dim strFDoW As String
        Dim FiscalBegin As Date
        Dim FiscalEnd As Date
        Dim FiscalQrtr As Integer

        ' With no "gd_FromDate" in the session, the start is 1/1/1970; the arguments go day,
        ' month, year, as in the rebuild near the end. Otherwise "dateFrom" is used. An
        ' unparseable "dateFrom" falls back to today, and a missing one to the session date.
        If (Session("gd_FromDate") = Nothing) Then
            BasDat = gf_ConvertDateToString("1", "1", "1970")
        Else
            If Not Request.QueryString("dateFrom") Is Nothing AndAlso Request.QueryString("dateFrom") <> "" Then
                Try
                    BasDat = CDate(Request.QueryString("dateFrom"))
                Catch ex As Exception
                    Today = DateTime.Now()
                    BasDat = CDate(Today.ToShortDateString())
                End Try
            Else
                BasDat = CDate(Session("gd_FromDate"))
            End If

        End If
        ' The default end is "dateTo", or today when it cannot be parsed, or 1/1/2099 when it is
        ' absent.
        If Not Request.QueryString("dateTo") Is Nothing AndAlso Request.QueryString("dateTo") <> "" Then
            Try
                BasDate = CDate(Request.QueryString("dateTo"))
            Catch ex As Exception
                Today = DateTime.Now()
                BasDate = CDate(Today.ToShortDateString())
            End Try
        Else
            BasDate = gf_ConvertDateToString("1", "1", "2099")
        End If
        ' The range name is upper-cased and trimmed. An absent or blank name becomes "Today's
        ' Date", which matches no Case below and so falls through to Case Else.
        If Not Request.QueryString("value") Is Nothing Then
            RetVal = Request.QueryString("value").ToUpper.Trim
        End If

        If RetVal = "" Then
            RetVal = "Today's Date"
        End If

        strFDoW = "1"

        ' The first day of the week comes from the WEEK_WEEKBEGINDAY setting, with the current
        ' culture's first day name as the default. It is converted to a number and also kept in
        ' the session.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        strFDoW = Session("FirstDayOfWeek")
        Try
            ' Empty or non-numeric values fall back to "1", which Weekday reads as Sunday.
            If strFDoW = "" Then
                strFDoW = "1"
            ElseIf Not IsNumeric(strFDoW) Then
                strFDoW = "1"
            End If
        Catch ex As Exception
        End Try
        Select Case Trim(UCase(RetVal))

            ' ALL keeps the session start date and an end of 1/1/2099. It is also the only name
            ' that skips the date rebuild after the Select.
            Case "ALL"
                BasDat = CDate(Session("gd_FromDate"))
                BasDate = gf_ConvertDateToString("1", "1", "2099")


                '------------------------------------------------

            Case "AS OF"
                ' AS OF runs from the session start date to "dateTo". It uses today when "dateTo"
                ' is missing or cannot be parsed.
                BasDat = CDate(Session("gd_FromDate"))
                If Not Request.QueryString("dateTo") Is Nothing AndAlso Request.QueryString("dateTo") <> "" Then
                    Try
                        BasDate = CDate(Request.QueryString("dateTo"))
                    Catch ex As Exception
                        Today = DateTime.Now()
                        BasDate = CDate(Today.ToShortDateString())
                    End Try
                Else
                    BasDate = Date.Today
                End If

                '------------------------------------------------

            Case "THIS MONTH"

                ' The current month: the day number minus one is subtracted, then one month is
                ' added and one day taken off. Example: the 17th of March gives DayOfMonth 16, so
                ' the start is 1 March; 1 April minus one day makes the end 31 March. Both dates
                ' still carry the current time until the rebuild near the end.
                Today = Now                      ' Get today's date.
                BasDat = CDate(Today.ToString)
                Today = Now                      ' Get today's date.
                BasDate = CDate(Today.ToString)
                ' Determine which day of the month is today.
                DayOfMonth = Val(CStr(DatePart(DateInterval.Day, BasDat))) - 1
                ' Subtract the number of days from the beginning
                ' of the month to get the month start date.
                BasDat = DateAdd(DateInterval.Day, (-1 * DayOfMonth), BasDat)
                BasDate = DateAdd(DateInterval.Month, 1, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)

                '------------------------------------------------

            Case "LAST MONTH"
                ' Last month: first go back to day 1 of this month, then one month further back;
                ' the end is one month later minus one day. Example: 17 March becomes 1 March,
                ' then 1 February; the end is 1 March minus one day, the last day of February.
                BasDat = DateAdd(DateInterval.Day, -Date.Today.Day + 1, Date.Today)
                BasDat = DateAdd(DateInterval.Month, -1, BasDat)
                BasDate = DateAdd(DateInterval.Month, 1, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)
                ' FormatDateTime returns a short-date string. Assigning it back to the Date drops
                ' the time of day.
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)

                '------------------------------------------------

            Case "AS OF LAST MONTH"
                ' AS OF LAST MONTH runs from the session start date to the last day of the
                ' previous month. Example: 17 March becomes 17 February, then 1 February, then 1
                ' March, then the last day of February.
                BasDat = CDate(Session("gd_FromDate"))
                BasDate = DateAdd(DateInterval.Month, -1, Date.Today)
                BasDate = DateAdd(DateInterval.Day, -BasDate.Day + 1, BasDate)
                BasDate = DateAdd(DateInterval.Month, 1, BasDate)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)

                '------------------------------------------------

            Case "THIS YEAR TO DATE"

                ' Subtracting DayOfYear minus one from today gives 1 January of this year; the end
                ' is today.
                BasDat = DateAdd(DateInterval.Day, -Date.Today.DayOfYear + 1, Date.Today)
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)
                BasDate = FormatDateTime(Now, DateFormat.ShortDate)

                '------------------------------------------------

            Case "THIS YEAR"

                ' THIS YEAR runs from 1 January to 1 January plus twelve months minus one day,
                ' which is 31 December.
                BasDat = DateAdd(DateInterval.Day, -Date.Today.DayOfYear + 1, Date.Today)
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)

                BasDate = DateAdd(DateInterval.Month, 12, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)
                '------------------------------------------------
            Case "THIS FISCAL YEAR TO DATE"

                ' The fiscal cases read "gs_CoFYBeginDate" from the session as a Date. Here the
                ' range runs from that date to today.
                FiscalBegin = Session("gs_CoFYBeginDate")
                BasDat = FiscalBegin
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)
                BasDate = FormatDateTime(Now, DateFormat.ShortDate)

                '------------------------------------------------

            Case "THIS FISCAL YEAR"

                ' A full fiscal year: the begin date plus twelve months minus one day. Example: a
                ' 1 April begin ends on 31 March of the next year.
                FiscalBegin = Session("gs_CoFYBeginDate")
                BasDat = FiscalBegin
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)

                BasDate = DateAdd(DateInterval.Month, 12, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)

                '------------------------------------------------

            Case "LAST FISCAL YEAR"

                ' LAST FISCAL YEAR is the twelve months before the stored fiscal begin date.
                ' Example: a 1 April begin gives 1 April of the year before through 31 March.
                FiscalEnd = Session("gs_CoFYBeginDate")

                BasDat = DateAdd(DateInterval.Year, -1, FiscalEnd)
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)
                BasDate = DateAdd(DateInterval.Month, 12, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)

                '------------------------------------------------

            Case "LAST FISCAL QUARTER"

                FiscalEnd = Session("gs_CoFYBeginDate")

                BasDat = FiscalEnd
                ' DateDiff by month counts calendar month changes and ignores the day. 0–2 puts
                ' today in the first fiscal quarter, 3–5 in the second, and so on. The range
                ' returned is the quarter before today's, so 0–2 gives the three months before the
                ' fiscal begin date. Example: begin 1 April, today 20 August gives 4, so the range
                ' is 1 April to 30 June. At 12 or more no branch applies: the start stays the
                ' begin date and the end keeps its default.
                FiscalQrtr = DateDiff(Microsoft.VisualBasic.DateInterval.Month, FiscalEnd, Now.Date)
                If FiscalQrtr < 3 Then
                    BasDat = DateAdd(DateInterval.Month, -3, FiscalEnd)
                    BasDate = DateAdd(DateInterval.Day, -1, FiscalEnd)
                ElseIf FiscalQrtr >= 3 AndAlso FiscalQrtr < 6 Then
                    BasDat = FiscalEnd
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, FiscalEnd))
                ElseIf FiscalQrtr >= 6 AndAlso FiscalQrtr < 9 Then
                    BasDat = DateAdd(DateInterval.Month, 3, FiscalEnd)
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, FiscalEnd))
                ElseIf FiscalQrtr >= 9 AndAlso FiscalQrtr < 12 Then
                    BasDat = DateAdd(DateInterval.Month, 6, FiscalEnd)
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, FiscalEnd))
                End If

                '------------------------------------------------

            Case "THIS FISCAL QUARTER"

                FiscalBegin = Session("gs_CoFYBeginDate")
                BasDat = FiscalBegin
                ' Same month count as the last-quarter case, but today's own quarter is returned.
                ' Example: begin 1 April, today 20 August gives 4, so the range is 1 July to 30
                ' September. A negative count takes the first branch. At 12 or more the end keeps
                ' its earlier default.
                FiscalQrtr = DateDiff(Microsoft.VisualBasic.DateInterval.Month, FiscalBegin, Now.Date)
                If FiscalQrtr < 3 Then
                    BasDat = FiscalBegin
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 3, FiscalBegin))
                ElseIf FiscalQrtr >= 3 AndAlso FiscalQrtr < 6 Then
                    BasDat = DateAdd(DateInterval.Month, 3, FiscalBegin)
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, FiscalBegin))
                ElseIf FiscalQrtr >= 6 AndAlso FiscalQrtr < 9 Then
                    BasDat = DateAdd(DateInterval.Month, 6, FiscalBegin)
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 9, FiscalBegin))
                ElseIf FiscalQrtr >= 9 AndAlso FiscalQrtr < 12 Then
                    BasDat = DateAdd(DateInterval.Month, 9, FiscalBegin)
                    BasDate = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 12, FiscalBegin))
                End If

                '------------------------------------------------

            Case "LAST 2 MONTHS"

                ' First finds the first and last day of the previous month, then moves the start
                ' one month further back. The result is the two whole months before the current
                ' one. Example: 17 March gives an end of the last day of February and a start of 1
                ' January.
                Today = DateAdd(DateInterval.Month, -1, Now)
                BasDat = CDate(Today.ToString)
                Today = DateAdd(DateInterval.Month, -1, Now)
                BasDate = CDate(Today.ToString)
                DayOfMonth = Val(CStr(DatePart(DateInterval.Day, BasDat))) - 1
                BasDat = DateAdd(DateInterval.Day, (-1 * DayOfMonth), BasDat)
                BasDate = DateAdd(DateInterval.Month, 1, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)
                Today = DateAdd(DateInterval.Month, -1, BasDat)
                BasDat = CDate(Today.ToString)

                '---------------------------------------------------

            Case "LAST 3 MONTHS"

                ' Same as LAST 2 MONTHS, but the start moves back two months, giving the three
                ' whole months before the current one. Example: 17 March gives 1 December through
                ' the last day of February.
                Today = DateAdd(DateInterval.Month, -1, Now)
                BasDat = CDate(Today.ToString)
                Today = DateAdd(DateInterval.Month, -1, Now)
                BasDate = CDate(Today.ToString)
                DayOfMonth = Val(CStr(DatePart(DateInterval.Day, BasDat))) - 1
                BasDat = DateAdd(DateInterval.Day, (-1 * DayOfMonth), BasDat)
                BasDate = DateAdd(DateInterval.Month, 1, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)
                Today = DateAdd(DateInterval.Month, -2, BasDat)
                BasDat = CDate(Today.ToString)

                '---------------------------------------------------

            Case "THIS WEEK TO DATE"

                ' Weekday returns 1 for the configured first day. Going back that number minus one
                ' days reaches the week's start. Example: with Sunday first, a Wednesday returns
                ' 4, so the start is three days back on Sunday and the end is today.
                DayOfWeek = Weekday(Now, CInt(strFDoW))
                BasDate = FormatDateTime(Now, DateFormat.ShortDate)
                BasDat = FormatDateTime(DateAdd(DateInterval.Day, -DayOfWeek + 1, BasDate), DateFormat.ShortDate)

                '---------------------------------------------------

            Case "THIS MONTH TO DATE"
                ' From day 1 of the current month to today.
                BasDat = DateAdd(DateInterval.Day, -Date.Today.Day + 1, Date.Today)
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)
                BasDate = FormatDateTime(Now, DateFormat.ShortDate)


                '--------------------------------------------------
            Case "THIS QUARTER TO DATE"
                ' Quarter becomes the month's position inside its calendar quarter, 1 to 3. Months
                ' above 3 use Mod 3 with 0 mapped to 3; months 1–3 are used as they are. Example:
                ' May gives 5 Mod 3 = 2, one month back is April, so the start is 1 April. June
                ' gives 0, mapped to 3, also 1 April.
                If Date.Today.Month > 3 Then

                    Quarter = (CInt(Date.Today.Month) Mod 3)

                Else

                    Quarter = CInt(Date.Today.Month)

                End If
                If Quarter = 0 Then
                    Quarter = 3
                End If
                BasDat = DateAdd(DateInterval.Month, (-Quarter + 1), Date.Today)
                BasDat = DateAdd(DateInterval.Day, -BasDat.Day + 1, BasDat)

                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)

                BasDate = FormatDateTime(Now, DateFormat.ShortDate)


                '--------------------------------------------------
            Case "LAST WEEK"

                ' Going back Weekday days from today lands on the last day of the previous week;
                ' the start is six days before that. Example: with Sunday first, a Wednesday
                ' returns 4, so the end is the Saturday before and the start the Sunday before
                ' that.
                DayOfWeek = Weekday(Now, CInt(strFDoW))
                BasDate = FormatDateTime(DateAdd(DateInterval.Day, -DayOfWeek, Date.Today), DateFormat.ShortDate)
                BasDat = FormatDateTime(DateAdd(DateInterval.Day, -6, BasDate), DateFormat.ShortDate)


                '------------------------------------------------

            Case "LAST QUARTER"


                ' First steps back three months, then finds the start of that calendar quarter the
                ' same way as THIS QUARTER TO DATE. The end is one quarter later minus one day.
                ' Example: 10 May becomes 10 February, position 2, so 1 January through 31 March.
                BasDat = DateAdd(DateInterval.Month, -3, Date.Today)
                If BasDat.Month > 3 Then
                    Quarter = (CInt(BasDat.Month) Mod 3)
                Else
                    Quarter = CInt(BasDat.Month)
                End If
                If Quarter = 0 Then
                    Quarter = 3
                End If
                BasDat = DateAdd(DateInterval.Month, (-Quarter + 1), BasDat)
                BasDat = DateAdd(DateInterval.Day, -BasDat.Day + 1, BasDat)
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)

                BasDate = DateAdd(DateInterval.Quarter, 1, BasDat)
                BasDate = DateAdd(DateInterval.Day, -1, BasDate)

                '------------------------------------------------

            Case "LAST YEAR"

                ' The year before today is put into the texts "1/1/year" and "December 31 year",
                ' which CDate parses with the current culture.
                BasDat = DateAdd(DateInterval.Year, -1, Date.Today)
                Dateval = BasDat.Year
                BasDat = CDate("1/1/" & Dateval)
                BasDat = FormatDateTime(BasDat, DateFormat.ShortDate)
                BasDate = CDate("December 31 " & Dateval)
                BasDate = FormatDateTime(BasDate, DateFormat.ShortDate)

                '------------------------------------------------

            Case "TODAY"

                ' Start and end are both today's short date.
                BasDat = FormatDateTime(Now, DateFormat.ShortDate)
                BasDate = FormatDateTime(Now, DateFormat.ShortDate)


                '------------------------------------------------
            Case "AS OF LAST YEAR"

                ' AS OF LAST YEAR runs from the session start date to 31 December of the year
                ' before today's.
                BasDat = CDate(Session("gd_FromDate"))
                BasDate = DateAdd(DateInterval.Year, -1, Date.Today)
                Dateval = CDate(BasDate).Year
                BasDate = CDate("December 31 " & Dateval)
                BasDate = FormatDateTime(BasDate, DateFormat.ShortDate)

                '------------------------------------------------
            Case "CUSTOM"
                ' CUSTOM takes "dateFrom" and "dateTo" as given. Each one falls back to today when
                ' it is missing or cannot be parsed.
                If Not Request.QueryString("dateFrom") Is Nothing AndAlso Request.QueryString("dateFrom") <> "" Then
                    Try
                        BasDat = CDate(Request.QueryString("dateFrom"))
                    Catch ex As Exception
                        BasDat = CDate(System.DateTime.Now.ToShortDateString())
                    End Try
                Else
                    BasDat = Date.Today
                End If
                If Not Request.QueryString("dateTo") Is Nothing AndAlso Request.QueryString("dateTo") <> "" Then
                    Try
                        BasDate = CDate(Request.QueryString("dateTo"))
                    Catch ex As Exception
                        BasDate = CDate(System.DateTime.Now.ToShortDateString())
                    End Try
                Else
                    BasDate = Date.Today
                End If

            ' This covers the "Today's Date" default and any unknown name: the session start date
            ' through 31/12/2099.
            Case Else
                BasDat = CDate(Session("gd_FromDate"))
                BasDate = gf_ConvertDateToString("31", "12", "2099")
        End Select

        ' For every name but ALL, both dates are rebuilt through gf_ConvertDateToString from their
        ' day, month and year alone, so any time of day is dropped. When "value" was absent
        ' entirely, the rebuild is skipped.
        If Not Request.QueryString("value") Is Nothing Then
            If Request.QueryString("value").ToUpper <> "ALL" Then
                BasDat = CDate(gf_ConvertDateToString(CStr(BasDat.Day), CStr(BasDat.Month), CStr(BasDat.Year)))

                BasDate = CDate(gf_ConvertDateToString(CStr(BasDate.Day), CStr(BasDate.Month), CStr(BasDate.Year)))
            End If
        End If
        ' The Date values become text through Visual Basic's string conversion and are joined with
        ' "###"; the client splits on that marker.
        Response.Write(BasDat & "###" & BasDate)

    End Sub

    ''' <summary>
    ''' Looks up the Description of the ReportList row whose ReportFileName equals "reportName",
    ''' with single quotes doubled. The text is HTML-encoded before it is written, and any exception
    ''' gives an empty response.
    ''' </summary>
    Protected Sub fp_getReportDescription()
        Try
            Dim reportDescr = gf_ExecuteQueryScalar("SELECT Description FROM ReportList WHERE ReportFileName='" & Replace(Request.QueryString("reportName"), "'", "''") + "';", Session("cnGlobal"))
            Response.Write((Server.HtmlEncode(reportDescr)) + "")
        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub

    ''' <summary>
    ''' Counts EmpSecurityTemplate rows whose SettingName equals the posted "txtTemplate", with
    ''' quotes doubled. "true" means at least one exists. Both zero and any exception give "false".
    ''' </summary>
    Protected Sub fp_ValidateSecurityProfileTemplate()
        Try

            Dim nRecCount As Double = gf_ExecuteQueryScalar("Select Count(*) From EmpSecurityTemplate WHERE SettingName='" & Replace(Context.Request.Form("txtTemplate"), "'", "''") & "';", Session("cnGlobal"), "")
            If (nRecCount > 0) Then
                Response.Write("true")
            Else
                Response.Write("false")
            End If
        Catch ex As Exception
            Response.Write("false")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the change staged in Session("Security_UpdateValues"). The posted "pOperation"
    ''' selects one of five branches and "yesNo" selects the way within it. The response is always
    ''' "false", even on success. The staged value is cleared only when no exception occurs.
    ''' </summary>
    Protected Sub fp_UpdateEmployeeSecurity()
        Try

            Dim strSQL As String = ""
            Dim arrPrevious() As String
            Dim arrUpdates() As String
            Dim arrAllValues() As String

            ' If the session entry is missing, calling ToString on it throws. The Catch then
            ' writes "false" and nothing is changed.
            Dim sAllValues As String = Session("Security_UpdateValues").ToString()

            ' The staged text splits on Chr(251) into two halves, and each half splits on
            ' Chr(254). arrUpdates(0) acts as the module ID in most branches but as the template
            ' name in SAVE_TEMPLATE. arrUpdates(1) and (2) hold the new settings and a template
            ' name. arrPrevious(1) supplies settings text, and arrPrevious(3) a template name or
            ' employee ID. A staged value with fewer parts than a branch reads throws, and the
            ' Catch writes "false".
            arrAllValues = sAllValues.Split(Chr(251))
            arrUpdates = arrAllValues(0).Split(Chr(254))
            arrPrevious = arrAllValues(1).Split(Chr(254))

            If Context.Request.Form("pOperation") = "UPDATE" Then
                If Context.Request.Form("yesNo") = "YES" Then
                    Dim eSPEmployeesDA As OleDbDataAdapter
                    Dim eSPEmployeesDS As New DataSet

                    ' UPDATE with YES loads the SecurityTable rows of every employee whose EmpNss
                    ' equals arrUpdates(2). Only rows for module 0 and for module arrUpdates(0)
                    ' are loaded.
                    strSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & arrUpdates(2) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & arrUpdates(0) & ");"
                    eSPEmployeesDA = New OleDbDataAdapter(strSQL, Session("cnGlobal"))
                    eSPEmployeesDA.Fill(eSPEmployeesDS, "SecurityUpdate")

                    If eSPEmployeesDS.Tables("SecurityUpdate").Rows.Count > 0 Then
                        ' The "WHERE 1=2" query returns no rows. It exists only so
                        ' OleDbCommandBuilder can read the SecurityTable schema and build insert,
                        ' update and delete commands. Those commands are put on the joined
                        ' adapter, which cannot build them from its own SELECT.
                        Dim secDA As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", Session("cnGlobal"))
                        Dim secCB As New OleDbCommandBuilder(secDA)
                        Dim des As DataRow
                        ' OverwriteChanges keeps only the primary key in the WHERE clause of
                        ' updates and deletes, so each row is overwritten whatever another user
                        ' changed since the fill.
                        secCB.ConflictOption = ConflictOption.OverwriteChanges
                        eSPEmployeesDA.InsertCommand = secCB.GetInsertCommand()
                        eSPEmployeesDA.UpdateCommand = secCB.GetUpdateCommand()
                        eSPEmployeesDA.DeleteCommand = secCB.GetDeleteCommand()
                        For Each des In eSPEmployeesDS.Tables("SecurityUpdate").Rows
                            ' A module-0 row keeps its own text up to the first "|" and takes the
                            ' rest, from the "|" on, from arrPrevious(1). Example: the row "A|x|y"
                            ' with arrPrevious(1) "B|p|q" becomes "A|p|q". If either text has no
                            ' "|", IndexOf gives -1, Substring throws, and nothing is saved. Other
                            ' module rows get arrUpdates(1) in full.
                            If des.Item("ModuleID") = 0 Then
                                des.Item("Settings") = des.Item("Settings").ToString.Substring(0, des.Item("Settings").ToString.IndexOf("|")) & arrPrevious(1).ToString.Substring(arrPrevious(1).ToString.IndexOf("|"), arrPrevious(1).ToString.Length - arrPrevious(1).ToString.IndexOf("|"))
                            Else
                                des.Item("Settings") = arrUpdates(1)
                            End If
                            ' LastUpdated is stamped in UTC.
                            des.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        ' Writes the changed rows back through the generated UpdateCommand.
                        eSPEmployeesDA.Update(eSPEmployeesDS.Tables("SecurityUpdate"))
                    End If

                Else
                    ' UPDATE without YES detaches every employee on the template arrUpdates(2) by
                    ' setting EmpNSS to 'Custom'. LastUpdated is written as an ISO text for the
                    ' "SQL" provider and as a decimal date for any other provider.
                    strSQL = "UPDATE Employee SET EmpNSS = 'Custom'"
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        strSQL = strSQL & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        strSQL = strSQL & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    strSQL = strSQL & " WHERE EmpNSS ='" & arrUpdates(2) & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_UPDATE" Then
                If Context.Request.Form("yesNo") = "YES" Then
                    Dim eSPEmployeesDA As OleDbDataAdapter
                    Dim eSPEmployeesDS As New DataSet

                    ' SAVE_UPDATE with YES loads rows for the employees on the old template name
                    ' arrPrevious(3) and applies the same settings merge as UPDATE. It then
                    ' renames their EmpNSS to arrUpdates(2). Without YES nothing is done.
                    strSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & arrPrevious(3) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & arrUpdates(0) & ");"
                    eSPEmployeesDA = New OleDbDataAdapter(strSQL, Session("cnGlobal"))
                    eSPEmployeesDA.Fill(eSPEmployeesDS, "SecurityUpdate")
                    If eSPEmployeesDS.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim secDA As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", Session("cnGlobal"))
                        Dim secCB As New OleDbCommandBuilder(secDA)
                        Dim des As DataRow
                        secCB.ConflictOption = ConflictOption.OverwriteChanges
                        eSPEmployeesDA.InsertCommand = secCB.GetInsertCommand()
                        eSPEmployeesDA.UpdateCommand = secCB.GetUpdateCommand()
                        eSPEmployeesDA.DeleteCommand = secCB.GetDeleteCommand()
                        For Each des In eSPEmployeesDS.Tables("SecurityUpdate").Rows
                            If des.Item("ModuleID") = 0 Then

                                des.Item("Settings") = des.Item("Settings").ToString.Substring(0, des.Item("Settings").ToString.IndexOf("|")) & arrPrevious(1).ToString.Substring(arrPrevious(1).ToString.IndexOf("|"), arrPrevious(1).ToString.Length - arrPrevious(1).ToString.IndexOf("|"))
                            Else
                                des.Item("Settings") = arrUpdates(1)
                            End If
                            des.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        eSPEmployeesDA.Update(eSPEmployeesDS.Tables("SecurityUpdate"))
                    End If
                    ' This rename runs even when no SecurityTable rows were found, so employees
                    ' move to the new name in every YES case.
                    strSQL = "UPDATE Employee SET EmpNSS = '" & arrUpdates(2) & "'"
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        strSQL = strSQL & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        strSQL = strSQL & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    strSQL = strSQL & " WHERE EmpNSS ='" & arrPrevious(3) & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_TEMPLATE" Then
                If Context.Request.Form("yesNo") = "YES" Then
                    ' SAVE_TEMPLATE with YES loads every module row of the employees whose EmpNSS
                    ' equals arrUpdates(0). Each row is then overwritten from the stored template
                    ' of that name.
                    strSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNSS = '" & arrUpdates(0) & "'"
                    strSQL = strSQL & " ;"
                    Dim eSPEmployeesDA As New OleDbDataAdapter(strSQL, Session("cnGlobal"))
                    Dim eSPEmployeesDS As New DataSet()
                    eSPEmployeesDA.Fill(eSPEmployeesDS, "SecurityUpdate")

                    If eSPEmployeesDS.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim secDA As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", Session("cnGlobal"))
                        Dim secCB As New OleDbCommandBuilder(secDA)
                        Dim dr, nDR As DataRow
                        Dim dt As DataTable
                        secCB.ConflictOption = ConflictOption.OverwriteChanges
                        eSPEmployeesDA.InsertCommand = secCB.GetInsertCommand()
                        eSPEmployeesDA.UpdateCommand = secCB.GetUpdateCommand()
                        eSPEmployeesDA.DeleteCommand = secCB.GetDeleteCommand()
                        ' These are the stored template rows, one per ModuleID, read to copy onto
                        ' the employees.
                        dt = gf_GetDataTable2(Session("cnGlobal"), "SELECT * FROM EmpSecurityTemplate WHERE SettingName = '" & arrUpdates(0) & "';", True)

                        For Each dr In dt.Rows
                            ' Each template row finds the employee rows with the same ModuleID.
                            ' Template modules that an employee has no row for are skipped; no
                            ' rows are added. Module 0 uses the same keep-prefix merge as the
                            ' other branches.
                            For Each nDR In eSPEmployeesDS.Tables("SecurityUpdate").Select("ModuleID = " & dr("ModuleID"))
                                If dr("ModuleID") = 0 Then
                                    nDR("Settings") = nDR("Settings").ToString.Substring(0, nDR("Settings").ToString.IndexOf("|")) & dr("Settings").ToString.Substring(dr("Settings").ToString.IndexOf("|"), dr("Settings").ToString.Length - dr("Settings").ToString.IndexOf("|"))
                                Else
                                    nDR("Settings") = dr("Settings")
                                End If
                                nDR("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            Next
                        Next
                        eSPEmployeesDA.Update(eSPEmployeesDS.Tables("SecurityUpdate"))
                    End If
                Else
                    ' SAVE_TEMPLATE without YES moves every employee on template arrUpdates(0) to
                    ' 'Custom'. LastUpdated is not touched here.
                    gf_ExecuteQuery(Session("cnGlobal"), "Update Employee SET EmpNSS = 'Custom' WHERE EmpNSS='" & arrUpdates(0) & "';")
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_EMPLOYEE" Then
                ' SAVE_EMPLOYEE acts only on YES. It merges the staged settings into the rows of
                ' the employees on template arrPrevious(3). Only when rows were found are those
                ' employees then set to 'Custom'.
                Dim SecurityDA As OleDbDataAdapter
                Dim SecurityDS As DataSet
                Dim SkipTasks As String = ""
                If Context.Request.Form("yesNo") = "YES" Then
                    SecurityDS = New DataSet
                    strSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & arrPrevious(3) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & arrUpdates(0) & ");"
                    SecurityDA = New OleDbDataAdapter(strSQL, Session("cnGlobal"))
                    SecurityDA.Fill(SecurityDS, "SecurityUpdate")

                    If SecurityDS.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim secDA As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", Session("cnGlobal"))
                        Dim secCB As New OleDbCommandBuilder(secDA)
                        Dim des As DataRow
                        secCB.ConflictOption = ConflictOption.OverwriteChanges
                        SecurityDA.InsertCommand = secCB.GetInsertCommand()
                        SecurityDA.UpdateCommand = secCB.GetUpdateCommand()
                        SecurityDA.DeleteCommand = secCB.GetDeleteCommand()
                        For Each des In SecurityDS.Tables("SecurityUpdate").Rows
                            If des.Item("ModuleID") = 0 Then
                                des.Item("Settings") = des.Item("Settings").ToString.Substring(0, des.Item("Settings").ToString.IndexOf("|")) & arrPrevious(1).ToString.Substring(arrPrevious(1).ToString.IndexOf("|"), arrPrevious(1).ToString.Length - arrPrevious(1).ToString.IndexOf("|"))
                            Else
                                des.Item("Settings") = arrUpdates(1)
                            End If
                            des.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        SecurityDA.Update(SecurityDS.Tables("SecurityUpdate"))
                        strSQL = "UPDATE Employee SET EmpNSS = 'Custom'"
                        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                            strSQL = strSQL & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                        Else
                            strSQL = strSQL & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        End If
                        strSQL = strSQL & " WHERE EmpNSS ='" & arrPrevious(3) & "';"
                        gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                    End If
                End If
            ElseIf Context.Request.Form("pOperation") = "UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE" Then
                If Context.Request.Form("yesNo") = "YES" Then
                    ' UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE with YES copies the stored template
                    ' arrUpdates(2) onto every employee on it, for module 0 and module
                    ' arrUpdates(0) only.
                    strSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNSS = '" & arrUpdates(2) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & arrUpdates(0) & ")"
                    strSQL = strSQL & " ;"
                    Dim eSPEmployeesDA As New OleDbDataAdapter(strSQL, Session("cnGlobal"))
                    Dim eSPEmployeesDS As New DataSet()
                    eSPEmployeesDA.Fill(eSPEmployeesDS, "SecurityUpdate")

                    If eSPEmployeesDS.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim secDA As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", Session("cnGlobal"))
                        Dim secCB As New OleDbCommandBuilder(secDA)
                        Dim dr, nDR As DataRow
                        Dim dt As DataTable
                        secCB.ConflictOption = ConflictOption.OverwriteChanges
                        eSPEmployeesDA.InsertCommand = secCB.GetInsertCommand()
                        eSPEmployeesDA.UpdateCommand = secCB.GetUpdateCommand()
                        eSPEmployeesDA.DeleteCommand = secCB.GetDeleteCommand()
                        dt = gf_GetDataTable2(Session("cnGlobal"), "SELECT * FROM EmpSecurityTemplate WHERE SettingName = '" & arrUpdates(2) & "' AND (ModuleID=0 OR ModuleID=" & arrUpdates(0) & ");", True)
                        For Each dr In dt.Rows
                            For Each nDR In eSPEmployeesDS.Tables("SecurityUpdate").Select("ModuleID = " & dr("ModuleID"))
                                If dr("ModuleID") = 0 Then
                                    nDR("Settings") = nDR("Settings").ToString.Substring(0, nDR("Settings").ToString.IndexOf("|")) & dr("Settings").ToString.Substring(dr("Settings").ToString.IndexOf("|"), dr("Settings").ToString.Length - dr("Settings").ToString.IndexOf("|"))
                                Else
                                    nDR("Settings") = dr("Settings")
                                End If
                                nDR("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            Next
                        Next
                        eSPEmployeesDA.Update(eSPEmployeesDS.Tables("SecurityUpdate"))
                    End If
                Else

                    Dim SecurityDA As OleDbDataAdapter
                    Dim SecurityDS As DataSet
                    SecurityDS = New DataSet
                    ' Without YES, rows are selected by EmployeeID equal to arrPrevious(3), not by
                    ' template, so only that one employee gets the staged settings.
                    strSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmployeeID='" & arrPrevious(3) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & arrUpdates(0) & ");"
                    SecurityDA = New OleDbDataAdapter(strSQL, Session("cnGlobal"))
                    SecurityDA.Fill(SecurityDS, "SecurityUpdate")

                    If SecurityDS.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim secDA As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", Session("cnGlobal"))
                        Dim secCB As New OleDbCommandBuilder(secDA)
                        Dim des As DataRow
                        secCB.ConflictOption = ConflictOption.OverwriteChanges
                        SecurityDA.InsertCommand = secCB.GetInsertCommand()
                        SecurityDA.UpdateCommand = secCB.GetUpdateCommand()
                        SecurityDA.DeleteCommand = secCB.GetDeleteCommand()
                        For Each des In SecurityDS.Tables("SecurityUpdate").Rows
                            If des.Item("ModuleID") = 0 Then
                                des.Item("Settings") = des.Item("Settings").ToString.Substring(0, des.Item("Settings").ToString.IndexOf("|")) & arrPrevious(1).ToString.Substring(arrPrevious(1).ToString.IndexOf("|"), arrPrevious(1).ToString.Length - arrPrevious(1).ToString.IndexOf("|"))
                            Else
                                des.Item("Settings") = arrUpdates(1)
                            End If
                            des.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        SecurityDA.Update(SecurityDS.Tables("SecurityUpdate"))
                    End If
                    ' The other employees on template arrUpdates(2) are moved to 'Custom'. The
                    ' employee just updated keeps the template name.
                    gf_ExecuteQuery(Session("cnGlobal"), "Update Employee SET EmpNSS = 'Custom' WHERE EmpNSS='" & arrUpdates(2) & "' AND EmployeeID<>'" & arrPrevious(3) & "';")
                End If

            End If
            ' Reached only when no exception occurred. The staged value is dropped, so a repeated
            ' call finds nothing and writes "false" through the Catch.
            Session("Security_UpdateValues") = Nothing
            Response.Write("false")
        Catch ex As Exception
            Response.Write("false")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up EmpNSS for the posted "txtEmployee", with quotes doubled. Appending "" turns a
    ''' Nothing result into an empty string. An empty name, "Custom" in any case, or an exception
    ''' gives "-1"; any other name is written as it is.
    ''' </summary>
    Protected Sub fp_checkUserSecurityProfile()
        Try

            Dim sTemplateName As String = gf_ExecuteQueryScalar("Select EmpNSS From Employee WHERE EmployeeID='" & Replace(Context.Request.Form("txtEmployee"), "'", "''") & "';", Session("cnGlobal")) & ""
            If (Not sTemplateName = "" And Not sTemplateName.ToUpper = "CUSTOM") Then
                Response.Write(sTemplateName)
            Else
                Response.Write("-1")
            End If

        Catch ex As Exception
            Response.Write("-1")
        End Try
    End Sub
    ''' <summary>
    ''' Counts the employees whose EmpNSS equals the posted "txtTemplate". When any exist, the
    ''' longer message is built using the two custom labels from the session. The plain message is
    ''' used when the count is zero or an exception occurs.
    ''' </summary>
    Protected Sub fp_TemplateDeleteConfirmation()
        Try

            Dim nRecCount As Double = gf_ExecuteQueryScalar("Select Count(EmployeeID) From Employee WHERE EmpNSS='" & Replace(Context.Request.Form("txtTemplate"), "'", "''") & "';", Session("cnGlobal"), "")
            If (nRecCount > 0) Then
                Response.Write("The Template is in use. Are you sure you want to delete it? Note: If you choose `Ok` Security profile of " & Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & " (s) who are assigned this template will be set to Default.")
            Else
                Response.Write("Are you sure you want to delete the selected Security Profile?")
            End If
        Catch ex As Exception
            Response.Write("Are you sure you want to delete the selected Security Profile?")
        End Try
    End Sub
    ''' <summary>
    ''' When the flag is True, deletes the LinkedFiles rows with EntryType 10 whose LinkedRecordID
    ''' matches the fixed placeholder value. Errors are swallowed and nothing is written to the
    ''' response in any case.
    ''' </summary>
    Protected Sub fp_DeleteLinkedFilesForUnsavedPayments(ByVal pHasLinkedFiles As Boolean)
        If pHasLinkedFiles Then
            Dim strDeletlinkedFiles As String = ""
            Try
                strDeletlinkedFiles = "DELETE FROM LinkedFiles WHERE EntryType = " + CStr(10) + " AND LinkedRecordID Like '{}UnSavedPaymentAttachments{}'"
                gf_ExecuteQuery(Session("cnGlobal"), strDeletlinkedFiles)

            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Writes AC_MinHours for the activity given in "pActivityID", after trimming it and doubling
    ''' its quotes. A missing or empty ID, or one containing "*", skips the query, so the response
    ''' is empty.
    ''' </summary>
    Protected Sub fp_GetActivityHours()
        Dim pActivityHours As String = ""
        Dim pSQL As String = ""
        pSQL = "SELECT Activity.AC_MinHours FROM Activity WHERE "

        If Not Request.QueryString("pActivityID") Is Nothing AndAlso Request.QueryString("pActivityID").ToString <> "" AndAlso Request.QueryString("pActivityID").ToString.Contains("*") = False Then
            pSQL = pSQL & "Activity.ActivityID = '" & Request.QueryString("pActivityID").ToString.Trim.Replace("'", "''") & "'"
            pActivityHours = gf_ExecuteQueryScalar(pSQL, Session("cnGlobal"))
        End If
        ' The scalar result is converted to a string when assigned; an empty result therefore
        ' gives an empty response.
        Response.Write(pActivityHours)
    End Sub
End Class
