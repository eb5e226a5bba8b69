Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Convert
Imports System.Math
Imports WebSuite.BQENUMS

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage


    ''' <summary>
    ''' Returns Messages Summary
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_getMessage()
        ' Builds an HTML list of the ten newest unread, not-deleted messages sent to the session
        ' user and writes it straight to the response. Each message body is cut to its first 30
        ' characters, with " ..." appended.
        Dim rsData As System.Data.IDataReader = Nothing
        Dim lCount As Integer = 0
        Dim lMessageList As String = ""
        Dim lSQLstring As String = "SELECT TOP 10 MessageID, MessageDate, MessageFrom, MessageReaded, "
        ' SQL providers cut the body with SUBSTRING and all others with MID. The rest of the query
        ' is the same in both branches, so a change to one branch must be made in the other as
        ' well.
        If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
            lSQLstring += "SUBSTRING([Message],1,30) + ' ...' AS [Message] " & _
                                      "FROM MessageTable WHERE MessageTo='" & Session("gs_UserID") & "' "
            lSQLstring = lSQLstring + " AND (MessageReaded=0) AND DeleteStatus <> 2 "
            lSQLstring = lSQLstring + " ORDER BY MessageDate DESC;"
        Else
            lSQLstring += " MID([Message],1,30) + ' ...' AS [Message] " & _
                                      "FROM MessageTable WHERE MessageTo='" & Session("gs_UserID") & "' "
            lSQLstring = lSQLstring + " AND (MessageReaded=0) AND DeleteStatus <> 2 "
            lSQLstring = lSQLstring + " ORDER BY MessageDate DESC;"
        End If
        Try
            rsData = gf_ExecuteReader(lSQLstring, Session("cnGlobal"))

            ' The list is opened before any rows are read. The loop counts the rows so that an
            ' empty result can replace the whole list further down.
            lMessageList = "<ul class='MessageSummary'>"
            While rsData.Read
                ' Each item runs a script that sets the parent frame's location to the main page,
                ' with the message view as pageLink, so the message opens outside the summary
                ' frame. The sender and the text are HTML-encoded, and the MessageID is inserted
                ' as it stands.
                lMessageList += "<li><a href='javascript:parent.location.href=""wbFrmMain.aspx?pageLink=Message/MessageView.aspx?MessageID=" & rsData("MessageID").ToString() & "&pageTitle=Message&currentTabButton=tab_message""'>" & _
                            "<div class='messageFromContainer'>" & _
                            "<i class='icon-envelope'></i>" & _
                            "<span class='messageFromName'>" & Server.HtmlEncode(rsData("MessageFrom").ToString()) & "</span>" & _
                           "</div>" & _
                           "<div class='messageSubjectContainer'>" & Server.HtmlEncode(rsData("Message").ToString()) & "</div>" & _
                           "</a></li>"
                lCount = lCount + 1
            End While
            ' The reader is also closed in Finally, which covers the path where reading fails.
            gp_CloseReader(rsData)

            lMessageList += "</ul>"

            ' When there are no rows, the empty list built above is dropped in favour of the
            ' no-messages text.
            If lCount = 0 Then
                lMessageList = "<br><br><center>You have no new messages in your inbox</center>"
            End If

            Response.Write(lMessageList)

        Catch ex As Exception
            ' Any failure writes the same no-messages text, so to the caller a query error looks
            ' like an empty inbox.
            Response.Write("<br><center>You have no new messages in your inbox</center>")
        Finally
            gp_CloseReader(rsData)
        End Try
    End Sub
    ''' <summary>
    ''' Writes nine pipe-separated option fields for the expense named in the ExpID query value,
    ''' looked up in the expense table cached in Session("ExpenseTableAJAX"). The fields in order: 0
    ''' when the sixth ID part is NR (else -1), 0, the part-of-contract flag, 0, 0 when the third ID
    ''' part is NB (else -1), 0, the purchase-tax flag twice, and the entry description. Without an
    ''' ExpID the empty string is written.
    ''' </summary>
    Protected Sub getELMoreOptionsIstTime()

        Dim rsDataTable As New DataTable
        Dim lRow() As DataRow
        Dim lArr() As String = Nothing
        Dim lRetVal As String = ""

        Try
            If Request.QueryString("ExpID") IsNot Nothing AndAlso Request.QueryString("ExpID").Trim() <> "" Then
                rsDataTable = Session("ExpenseTableAJAX")
                Dim lExpenseID As String = Request.QueryString("ExpID").Trim()

                If Not rsDataTable Is Nothing AndAlso rsDataTable.Columns.Contains("ExpID") Then

                    ' A table with an ExpID column is matched exactly. Otherwise its ID column is
                    ' matched by prefix on the text before the first "|.". For example, ExpID
                    ' "TRAVEL |. Travel" searches ID Like 'TRAVEL%'. Single quotes are doubled in
                    ' both forms.
                    lRow = rsDataTable.Select("ExpID = '" & Replace(lExpenseID, "'", "''") & "'")
                Else
                    lRow = rsDataTable.Select("ID Like '" & Replace(Split(lExpenseID, "|.")(0).Trim(), "'", "''") & "%'")
                End If

                If (Not (lRow Is Nothing)) AndAlso (lRow.Length > 0) Then
                    ' Only the first matching row is used. Its ID is split on " |. " (with the
                    ' spaces), and indexes 2 and 5 are read below, so the ID needs at least six
                    ' parts for both checks to succeed.
                    lArr = Split(lRow(0)("ID").ToString, " |. ")
                Else
                    lArr = Nothing
                End If
                ' The flag becomes -1 only when a ProjectID is sent, the project's
                ' ExpPartofContract does not return "-1", and the ID's third part is "B". In every
                ' other case, including when no ProjectID is sent, it stays 0.
                Dim lExpPartOfContract As String = "0"

                If Request.QueryString("ProjectID") IsNot Nothing AndAlso Request.QueryString("ProjectID").Trim() <> "" Then
                    Dim lsql1 As String = "SELECT ExpPartofContract FROM Project WHERE ProjectID='" & Replace(Request.QueryString("ProjectID").Trim(), "'", "''") & "'"
                    If (gf_ExecuteQueryScalar(lsql1, Session("CnGlobal")) = "-1") Then
                        lExpPartOfContract = "0"
                    ElseIf (lArr IsNot Nothing) AndAlso (lArr(2) = "B") Then
                        lExpPartOfContract = "-1"
                    Else
                        lExpPartOfContract = "0"
                    End If
                End If


                Dim lIsItemTax As String = "0"
                Dim lExpENEntry As String = ""
                Dim lExpDescription As String = ""

                ' Only the text "true", in any letter case, sets the tax flag to -1. The flag
                ' fills two output fields.
                If Request.QueryString("chkAmountIncludesPurchaseTax") IsNot Nothing AndAlso Request.QueryString("chkAmountIncludesPurchaseTax").Trim().ToLower() = "true" Then
                    lIsItemTax = "-1"
                Else
                    lIsItemTax = "0"
                End If
                If Request.QueryString("ELID") IsNot Nothing AndAlso Request.QueryString("ELID").Trim() <> "" Then
                    Dim rsData1 As IDataReader
                    Dim lSQLstring1 As String = ""
                    Dim lELID As String

                    lELID = Replace(Request.QueryString("ELID").Trim(), "'", "''")

                    ' Reads the log entry's own description together with the default description
                    ' of its expense, so the two can be compared below.
                    lSQLstring1 = "SELECT el.ELDescription, ec.ExpDescription " & _
                                         " FROM ExpenseLog el INNER JOIN Expense ec " & _
                                         " ON el.ExpID = ec.ExpID "

                    ' SQL providers compare ELID with a braced string. Other providers use the
                    ' {guid {...}} literal.
                    If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                        lSQLstring1 = lSQLstring1 & " WHERE ELID = '{" & lELID & "}';"
                    Else
                        lSQLstring1 = lSQLstring1 & " WHERE ELID = {guid {" & lELID & "}};"
                    End If

                    rsData1 = gf_ExecuteReader(lSQLstring1, HttpContext.Current.Session("cnGlobal"))
                    If rsData1.Read = True Then
                        lExpENEntry = If(IsDBNull(rsData1("ELDescription")) = True, "", rsData1("ELDescription"))
                        lExpDescription = If(IsDBNull(rsData1("ExpDescription")) = True, "", rsData1("ExpDescription"))
                    End If

                    gp_CloseReader(rsData1)

                    ' A description that matches the expense default, ignoring case and outer
                    ' spaces, is sent as "-999" instead of the text. If no row is found, both
                    ' values stay empty and also compare equal, which gives "-999" as well.
                    If lExpENEntry.Trim().ToLower() = lExpDescription.Trim().ToLower() Then
                        lExpENEntry = "-999"
                    End If

                End If

                ' When no row matched, lArr is Nothing, so both flags below come out -1. Traced
                ' with no ProjectID, no tax and no ELID, the output is "-1|0|0|0|-1|0|0|0|".
                If (lArr IsNot Nothing) AndAlso (lArr(5) = "NR") Then
                    lRetVal = "0"
                Else
                    lRetVal = "-1"
                End If

                lRetVal += "|0|"
                lRetVal += lExpPartOfContract
                lRetVal += "|0|"
                If (lArr IsNot Nothing) AndAlso (lArr(2) = "NB") Then
                    lRetVal += "0"      'lExpBillinigAllowed   non billable
                Else
                    lRetVal += "-1"      'lExpBillinigAllowed   billable
                End If

                lRetVal += "|0|"
                lRetVal += lIsItemTax
                lRetVal += "|" & lIsItemTax
                lRetVal += "|" & lExpENEntry

                Response.Write(lRetVal)
            Else
                Response.Write(lRetVal)
            End If
        Catch ex As Exception
            ' On failure, the string as built so far is written. A failure before assembly starts
            ' leaves it empty.
            Response.Write(lRetVal)
        Finally
            If rsDataTable IsNot Nothing Then
                rsDataTable.Dispose()
            End If
            rsDataTable = Nothing
            lRow = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes six pipe-separated fields for the activity named in the ACID query value: the
    ''' billable flag, 0, 0, an empty field, the time entry's hours and its description. Without an
    ''' ACID, or on a failure before the row lookup, "|||||" (six empty fields) is written.
    ''' </summary>
    Protected Sub getTEMoreOptionsIstTime()

        Dim rsDataTable As New DataTable
        Dim lRow() As DataRow
        Dim lArr() As String = Nothing

        Dim lRetVal As String = "|||||"


        Try
            If Request.QueryString("ACID") IsNot Nothing AndAlso Request.QueryString("ACID").Trim() <> "" Then

                ' The activity table is rebuilt from the database only when a ProjectID is sent, a
                ' last project is stored, and the two differ. Otherwise the cached
                ' Session("TcSTActivityTableAJAX") is used. The rebuilt table serves only this
                ' request.
                If Request.QueryString("ProjectID") IsNot Nothing AndAlso Not Session("LastAjaxProjectID") Is Nothing Then
                    If Request.QueryString("ProjectID") <> Session("LastAjaxProjectID") Then
                        Dim ClsAjaxEngine As AJAXEngine.GetDataTables
                        ' JET opens the engine in MSAccess mode, and any other provider in SQL
                        ' mode. MaximumRecords falls back to 100000 when the session holds none.
                        If Context.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            ClsAjaxEngine = New AJAXEngine.GetDataTables(Context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                        Else
                            ClsAjaxEngine = New AJAXEngine.GetDataTables(Context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                        End If
                        If Not Context.Session("MaximumRecords") Is Nothing Then
                            ClsAjaxEngine.MaximumRecords = Context.Session("MaximumRecords")
                        Else
                            ClsAjaxEngine.MaximumRecords = 100000
                        End If

                        ClsAjaxEngine.CurrentEmployeeID = Request.QueryString("EmployeeID")
                        ClsAjaxEngine.CurrentProjectID = Request.QueryString("ProjectID")
                        ClsAjaxEngine.CurrentUserLoggedIn = Context.Session("gs_UserID")
                        ClsAjaxEngine.EmpFilter = Context.Session("gs_EmpFilter")
                        ClsAjaxEngine.FiltersONOFF = False
                        ClsAjaxEngine.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                        ' Session("UseProjectCtrl") is refreshed for the requested project before
                        ' the engine receives it, so later requests read the same value.
                        Context.Session("UseProjectCtrl") = gf_IsProjectControlON(Request.QueryString("ProjectID"), Context.Session("cnGlobal"))
                        ClsAjaxEngine.ProjectControl = Context.Session("UseProjectCtrl")
                        rsDataTable = ClsAjaxEngine.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)
                    Else
                        rsDataTable = Session("TcSTActivityTableAJAX")
                    End If
                Else
                    rsDataTable = Session("TcSTActivityTableAJAX")
                End If

                Dim lActivityID As String = Request.QueryString("ACID").Trim()
                If Not rsDataTable Is Nothing AndAlso rsDataTable.Columns.Contains("ActivityID") Then
                    ' The activity lookup uses the same exact-or-prefix rule as the expense lookup
                    ' in getELMoreOptionsIstTime.
                    lRow = rsDataTable.Select("ActivityID = '" & Replace(lActivityID, "'", "''") & "'")
                Else
                    lRow = rsDataTable.Select("ID Like '" & Replace(Split(lActivityID, "|.")(0).Trim(), "'", "''") & "%'")
                End If

                Dim lnbhours As String = ""
                Dim lNBDescription As String = ""
                Dim lActivityDescription As String = ""

                If (Not (lRow Is Nothing)) AndAlso (lRow.Length > 0) Then
                    lArr = Split(lRow(0)("ID").ToString, " |. ")
                    ' A third ID part of "NB" gives 0 and anything else gives -1. When no row
                    ' matches, this method gives 0, while the expense method treats a missing row
                    ' as -1.
                    lRetVal = If(lArr(2) = "NB", "0", "-1")   'as QBO does not allow non billable item
                Else
                    lRetVal = "0"
                End If

                If Request.QueryString("TEID") IsNot Nothing AndAlso Request.QueryString("TEID").Trim() <> "" Then
                    Dim rsData1 As IDataReader
                    Dim lSQLstring1 As String = ""
                    Dim lTEID As String

                    lSQLstring1 = ""
                    lTEID = Replace(Request.QueryString("TEID").Trim(), "'", "''")

                    ' Reads the entry's hours, its description and its activity's default
                    ' description in one query.
                    lSQLstring1 = "SELECT te.TEHours, te.TEDescription, ac.ActivityDescription " & _
                                         " FROM TimeEntry te INNER JOIN Activity ac " & _
                                         " ON te.ActivityID = ac.ActivityID "

                    ' SQL providers use a braced string for TEID, and other providers the {guid
                    ' {...}} literal.
                    If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                        lSQLstring1 = lSQLstring1 & " WHERE TEID = '{" & lTEID & "}';"
                    Else
                        lSQLstring1 = lSQLstring1 & " WHERE TEID = {guid {" & lTEID & "}};"
                    End If

                    rsData1 = gf_ExecuteReader(lSQLstring1, HttpContext.Current.Session("cnGlobal"))
                    If rsData1.Read = True Then
                        lnbhours = If(IsDBNull(rsData1("TEHours")) = True, "", rsData1("TEHours"))
                        lNBDescription = If(IsDBNull(rsData1("TEDescription")) = True, "", rsData1("TEDescription"))
                        lActivityDescription = If(IsDBNull(rsData1("ActivityDescription")) = True, "", rsData1("ActivityDescription"))
                    End If

                    gp_CloseReader(rsData1)

                    ' A description equal to the activity default, ignoring case and outer spaces,
                    ' is sent as "-999". A missing row leaves both empty, which also gives "-999".
                    If lNBDescription.Trim().ToLower() = lActivityDescription.Trim().ToLower() Then
                        lNBDescription = "-999"
                    End If

                End If

                ' Example with an NB activity, 7.5 hours and a custom description "Site visit":
                ' "0|0|0||7.5|Site visit".
                lRetVal += "|" & "0"
                lRetVal += "|0"
                lRetVal += "|"  'for Is Non Billable task
                lRetVal += "|" + lnbhours
                lRetVal += "|" + lNBDescription

                Response.Write(lRetVal)
            Else
                Response.Write(lRetVal)
            End If
        Catch ex As Exception
            ' On failure, whatever lRetVal holds is written: "|||||" before the row lookup, or the
            ' partly built string after it.
            Response.Write(lRetVal)
        Finally
            If rsDataTable IsNot Nothing Then
                rsDataTable.Dispose()
            End If
            rsDataTable = Nothing
            lRow = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Renders a CheckBoxList of active project groups other than ALL, optionally narrowed to IDs
    ''' containing the ProjectGroupID text. gp_GetLstGroup then receives the list for the requested
    ''' project, and the list's HTML is written to the response.
    ''' </summary>
    Protected Sub gp_getProjectGroupsDetails()
        Dim rsData As IDataReader = Nothing
        Dim lcbxLstGroup As New CheckBoxList()
        Try
            Dim lSQLString As String = ""
            ' Under JET, both branches build the same contains-filter, and an empty filter gives
            ' Like '%%'. Other providers leave the Like clause out when the filter is empty. A
            ' missing ProjectGroupID query value makes Trim fail, and the catch then writes
            ' nothing.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    If (Request.QueryString("ProjectGroupID").Trim() <> "") Then
                        lSQLString = "SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID  Like '%" & Replace(Request.QueryString("ProjectGroupID").Trim(), "'", "''") & "%') ORDER BY PGID;"
                    Else
                        lSQLString = "SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID  Like '%" & Replace(Request.QueryString("ProjectGroupID").Trim(), "'", "''") & "%') ORDER BY PGID;"
                    End If
                Case Else
                    If (Request.QueryString("ProjectGroupID").Trim() = "") Then
                        lSQLString = "SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 ORDER BY PGID;"
                    Else
                        lSQLString = "SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID  Like '%" & Replace(Request.QueryString("ProjectGroupID").Trim(), "'", "''") & "%') ORDER BY PGID;"
                    End If
            End Select
            rsData = gf_ExecuteReader(lSQLString, Session("cnGlobal"))


            lcbxLstGroup.Items.Clear()
            While rsData.Read
                ' Each PG value becomes one item, used as both its text and its value.
                lcbxLstGroup.Items.Add(rsData("PG"))
            End While
            gp_CloseReader(rsData)
            'Fill data in check box control with Project's Project Groups
            gp_GetLstGroup(Request.Params("ProjectID").ToString.Trim(), "Project", lcbxLstGroup)


            ' The list goes back as its HTML (Response.Write of the control wrote its type name).
            lcbxLstGroup.RenderControl(New HtmlTextWriter(Response.Output))

        Catch ex As Exception
            ' Any failure, including a missing ProjectID parameter, gives an empty response.
            Response.Write("")
        Finally
            gp_CloseReader(rsData)
        End Try
    End Sub
    ''' <summary>
    ''' Writes how many recurring schedules of the session user are due now. A schedule counts when
    ''' it is on an Active project, is not inactive, has a counter of zero or more, has reached its
    ''' next date, and is still within its recurrence limit. Any failure writes 0.
    ''' </summary>
    Protected Sub fp_getMemorizedInvoices()
        'Added filters to filter our recurring schedules with Inactive Projects

        Try
            Dim lCurrentLevel As Integer
            Dim lSqlString As String

            ' The outer COUNT runs over a UNION of three joins: through TransactionTable, through
            ' RetainerHistory, and through the schedule's own ProjectID. UNION drops rows that are
            ' identical in all seven columns, so a schedule reached by more than one join is
            ' counted once.
            lSqlString = "SELECT COUNT(*) AS CountOfTransactionID FROM ("

            'query (upto "union") is to fetch only those transctionIDs who belongs to transaction table i.e only invoices and exclude all other transactions
            lSqlString = lSqlString & "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            lSqlString = lSqlString & "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            lSqlString = lSqlString & "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "

            lSqlString = lSqlString & "UNION "


            'query (upto "union") is to fetch only those transctionIDs who belongs to RetainerHistory table i.e only progress invoices and exclude all other transactions
            lSqlString = lSqlString & "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            lSqlString = lSqlString & "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID) "
            lSqlString = lSqlString & "INNER JOIN Project ON RetainerHistory.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "

            lSqlString = lSqlString & "UNION "

            lSqlString = lSqlString & " SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            lSqlString = lSqlString & " RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules "
            lSqlString = lSqlString & " INNER JOIN Project ON RecurringSchedules.ProjectID = Project.ProjectID) WHERE Project.ProjectStatus='Active' "

            lSqlString = lSqlString & ") AS PARTIALTABLE "

            lSqlString += "WHERE ProcessCounter >= 0 AND isInActive=0 AND PARTIALTABLE.EmployeeID='" & Session("gs_UserID") & "' AND "
            ' StartDate + ProcessCounter adds the counter as days, so a start on the 1st with
            ' counter 14 falls due on the 15th. SQL compares against today's date as yyyy-mm-dd
            ' text, while other providers compare against Now().
            lSqlString = lSqlString & "(Startdate + ProcessCounter) <= " & If(Session("gs_DataProvider").ToString.ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") & " AND "
            ' RecurOption 1 never ends. Option 2 needs the due date to be no later than RecurValue
            ' (RecurValue-2 on SQL). Option 3 needs ProcessCounter below RecurValue, so a
            ' RecurValue of 5 stays due for counters 0 through 4.
            lSqlString = lSqlString & If(Session("gs_DataProvider").ToString.ToUpper = "SQL", _
            "(1=CASE WHEN(RecurOption = 1) THEN 1 ELSE CASE WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) " & _
            "THEN 1 ELSE CASE WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 ELSE 0 END END END);", _
             "(1=IIF(RecurOption=1, 1,IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));")
            ' The scalar is requested as Double and stored in an Integer, so the count is written
            ' as a whole number.
            lCurrentLevel = gf_ExecuteQueryScalar(lSqlString, HttpContext.Current.Session("cnGlobal"), "Double")

            Response.Write(CStr(lCurrentLevel))
        Catch ex As Exception
            Response.Write("0")
        End Try


    End Sub
    Protected Sub fp_getLoggedInUsers()
        '**********************************************************************
        '   ProcessFrom:    frmMain.Timer1_Timer
        '   Description:    get a list of the currently logged-in users.
        '************************************************************************
        Dim lstrUserList As String = ""
        ' lstrTime is never filled, so each line shows the EmployeeID and the LoginTime separated
        ' only by spaces.
        Dim lstrTime As String = ""
        Dim lstrMessage As String
        Dim rsUsers As IDataReader = Nothing
        Dim lintCtr As Integer = 0

        'Get all logged-in users
        Try
            ' Every BQUsers row whose Misc1 equals the product code is listed, one per line, with
            ' the lines ended by Chr(10) and Chr(13).
            rsUsers = gf_ExecuteReader("SELECT * FROM BQUsers WHERE Misc1='" & TimeLockRegLic.gs_ProdCode & "';", Session("cnGlobal"))
            While (rsUsers.Read())
                'Add user to the list
                lstrUserList = lstrUserList & "  " & rsUsers("EmployeeID") & "  " & lstrTime & "  " & rsUsers("LoginTime") & Chr(10) & Chr(13)
                lintCtr = lintCtr + 1
            End While
            gp_CloseReader(rsUsers)

            'Assign the users to the message
            If lstrUserList <> "" Then
                ' The heading turns plural only when more than one user was read.
                If lintCtr > 1 Then
                    lstrMessage = "Currently logged-in users:  " & Chr(10) & Chr(13)
                Else
                    lstrMessage = "Currently logged-in user:  " & Chr(10) & Chr(13)
                End If
                lstrMessage = lstrMessage & lstrUserList
            Else
                lstrMessage = "User log is empty." & "User list is only available when the security is turned ON. " & Chr(10) & Chr(13)
            End If

            Response.Write(lstrMessage)

        Catch ex As Exception
            ' Failures go to gp_ExceptionHandler, and this method then writes nothing.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(rsUsers)
        End Try

    End Sub
    Protected Sub fp_SetLoggedInUsersData()
        ' Logs a LOGOFF entry for the session user through gf_UserLog and writes nothing to the
        ' response.
        gf_UserLog(Session("gs_UserID"), "LOGOFF")
    End Sub
    Protected Sub fp_getReportDescription()
        Try
            Dim lSQLString As String
            Dim lDescription As Object
            Dim lReportName As String


            lReportName = Context.Request.QueryString("reportName")
            ' Looks up the report by its file name from the reportName query value, with single
            ' quotes doubled. The description is written HTML-encoded.
            lSQLString = "SELECT Description FROM ReportList WHERE ReportFileName='" & Replace(lReportName, "'", "''") & "';"
            lDescription = gf_ExecuteQueryScalar(lSQLString, Context.Session("cnGlobal"))
            Response.Write(Server.HtmlEncode(lDescription) & "")
        Catch ex As Exception

            ' A failure in the lookup or the encoding writes an empty response.
            Response.Write("")
        End Try

    End Sub
    Protected Sub fp_GetExpensePartOfContractAmount()
        Try
            Dim lSQLString As String
            Dim lExpPartOfContract As String

            ' An empty projectID writes nothing. A missing projectID, or a value that will not
            ' convert, ends in the catch, which writes an empty string.
            If (Request.QueryString("projectID").ToString() <> "") Then
                lSQLString = "SELECT ExpPartofContract FROM Project WHERE ProjectID ='" & Replace(Request.QueryString("projectID").ToString(), "'", "''") & "';"
                lExpPartOfContract = gf_ExecuteQueryScalar(lSQLString, Context.Session("cnGlobal"))
                ' The value is converted from text to Boolean, so "-1" is written as True and "0"
                ' as False.
                Response.Write(CType(lExpPartOfContract, Boolean))
            End If

        Catch ex As Exception
            Response.Write("")
        End Try

    End Sub

    Protected Sub fp_GetControlHoursSummary()
        Try

            Dim lControlHoursSummary As String = ""
            Dim lTotalHours, lTotalControlHours As Double, lControlHoursFlag As Boolean
            Dim lCurrentWeekDate As String = ""

            Dim lDay As String() = Nothing
            If (Request.QueryString("pFromPage") IsNot Nothing AndAlso Request.QueryString("pFromPage").ToString() <> "") Then
                If (Request.QueryString("pFromPage").ToString().ToLower() = "simpletimecard") Then
                    ' For the simple timecard, the week date is parsed as a date and rebuilt
                    ' through gf_ConvertDateToString. Other pages pass the text unchanged. Without
                    ' pFromPage the date stays empty.
                    lCurrentWeekDate = Request.QueryString("pCurrentWeekDate") & ""
                    lCurrentWeekDate = gf_ConvertDateToString(CType(lCurrentWeekDate, DateTime).Day, CType(lCurrentWeekDate, DateTime).Month, CType(lCurrentWeekDate, DateTime).Year)
                    lDay = Nothing
                Else
                    lCurrentWeekDate = Request.QueryString("pCurrentWeekDate") & ""
                End If
            End If

            lTotalHours = 0
            Dim lHoursof As String
            ' An empty paHours counts as 0. The value is then converted from US decimal format to
            ' the global format before it is added to the totals.
            lHoursof = IIf(CType(Request.QueryString("paHours").ToString() & "", String) = "", 0, Request.QueryString("paHours").ToString())
            lHoursof = gf_ConvertUSNumToGlobalDecimal(lHoursof)

            lTotalControlHours = 0
            ' The totals and the flag read below start at 0 and False before this call. Every
            ' query value except pFromPage must be present, or ToString fails and an empty string
            ' is written.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, CType(Request.QueryString("pProjectID").ToString() & "", String), CType(Request.QueryString("pEmployeeID").ToString() & "", String), CType(Request.QueryString("pActivityID").ToString() & "", String), 0, lTotalHours, lTotalControlHours, lControlHoursFlag, CType(Request.QueryString("pTEID").ToString() & "", String), CType(lCurrentWeekDate & "", String))

            If (lControlHoursFlag = True AndAlso lTotalControlHours > 0) Then
                ' Used adds paHours to the hours already recorded, and Left subtracts that from
                ' the assigned hours. Example: 40 assigned, 30 recorded and 4 entered gives Used =
                ' 34 and Left = 6. Left can go negative.
                lControlHoursSummary = "For " & Server.HtmlEncode(Request.QueryString("pProjectID").ToString) & " and " & Server.HtmlEncode(Request.QueryString("pActivityID").ToString) & " combination:  Assigned Hours = " & lTotalControlHours & ",   Used = " & lTotalHours + lHoursof & ",   Left = " & lTotalControlHours - (lTotalHours + lHoursof)
            End If

            If lControlHoursSummary <> "" Then
                Response.Write(lControlHoursSummary)
            Else
                ' This text also appears when hours are controlled but none are assigned, because
                ' the summary needs a total above 0.
                Response.Write("No hours have been allocated")
            End If

        Catch ex As Exception
            Response.Write("")
        End Try

    End Sub
End Class
