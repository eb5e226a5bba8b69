' Keeps the invoice-number sequence and reads a remote update notice for the web suite, along with
' a few page and message helpers. gf_AutoIncrement steps the digits inside the first {...} of a
' number template such as "INV{0042}". gp_AddCurlyBrackets turns a plain stored number into that
' braced form. gp_GetLastInvNum and gp_UpdateInvoiceNum move the template between the
' Miscellaneous table, the session key "LastInvNum" and the shared field gs_LastInvNum.
' gp_GetUpdates fetches a line-based notice through gf_GetWebDoc and compares its version with the
' running assembly. All database work goes through the session's "cnGlobal" connection.
Imports WebSuite.TimeLockRegLic
Imports System.Data.OleDb
Imports WS2015.TimeLockRegLic.LicenseClient
Imports System.Web
Imports System.Web.SessionState
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Net
Imports System.Text
Imports System.Math
Imports Microsoft.Exchange.WebServices.Data

Partial Public Module mdlGProc

#Region "Functions"

#Region "String Functions"


    ''' <summary>
    ''' Module-level field, so it is shared by every request and session in the application rather
    ''' than held per user. The session key "LastInvNum" keeps each session's own copy.
    ''' </summary>
    Public gs_LastInvNum As String
    ''' <summary>
    ''' Notice that gp_GetUpdates reads unless pOptimizeRptViewUpdate is True.
    ''' </summary>
    Public Const gc_PatchUpdateURL As String = "https://updates.example/UserService/WS2015Updates.txt"

    ''' <summary>
    ''' Notice that gp_GetUpdates reads when pOptimizeRptViewUpdate is True.
    ''' </summary>
    Public Const gc_OptimizedRptViewUpdateURL As String = "https://updates.example/UserService/WS2015OptRptViewUpdates_1.txt"

    ''' <summary>
    ''' Set from entry 24 of the split notice each time gp_GetUpdates parses one.
    ''' </summary>
    Public gs_LatestViewFile As String

#End Region

#End Region

#Region "Time Zone Converssion/ Calculations"

    ''' <summary>
    ''' Inserts one MessageTable row with a fresh GUID, sets both date columns to the current UTC
    ''' time, and fixes MessageAction and MessageReaded to 6 and 0 for every row.
    ''' </summary>
    Public Sub gf_SendMessage(ByVal ls_Message As String, ByVal pSubmitToList As String, ByVal pFromID As String)

        Dim ls_sql As String = ""
        Dim ls_NewID As Guid = Guid.NewGuid()
        Dim ls_NewGuidValue As String

        ls_NewGuidValue = ls_NewID.ToString

        ls_sql = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
        ls_sql &= " VALUES("

        ' The literal syntax depends on the provider: JET gets {guid {...}} and #date# literals,
        ' and every other provider gets quoted strings.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then

            ls_sql &= " {guid {" & ls_NewGuidValue & "}}, "
            ls_sql &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            ls_sql &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
        Else

            ls_sql &= " '{" & ls_NewGuidValue & "}', "
            ls_sql &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
            ls_sql &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "

        End If
        ' Single quotes are doubled so each value stays inside its SQL string literal.
        ls_sql &= "'" & Replace(pFromID, "'", "''") & "', "
        ls_sql &= "'" & Replace(pSubmitToList, "'", "''") & "', "
        ls_sql &= "6, "
        ls_sql &= "0, "

        ls_sql &= "'" & Replace(ls_Message, "'", "''") & "')"

        ' Runs as a plain command on the session connection and returns nothing to the caller.
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)

    End Sub

    ''' <summary>
    ''' Registers a script that opens the filter page matching FilterName in a popup window. An
    ''' unrecognised name registers nothing, and any exception is swallowed.
    ''' </summary>
    Public Sub gp_OpenFilterWindow(ByVal FilterName As String, ByVal Page1 As System.Web.UI.Page, Optional ByVal Control_ID As String = "")
        Try
            ' JavaScript-encodes the id so a quote inside it cannot end the window.open string
            ' argument.
            Dim ls_ControlID As String = HttpUtility.JavaScriptStringEncode(Control_ID)
            Select Case FilterName.ToUpper
                Case "ACTIVITY"
                    ' Every case registers under the same type and key "MyWin", so only the first
                    ' call on a page in a request adds a script; ClientScriptManager ignores later
                    ' blocks with a key it already holds.
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageActivity.aspx?Control_ID=" & ls_ControlID & "','FilterActivity','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=980');Wnd.focus()</script>")
                Case "EXPENSE"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageExpense.aspx?Control_ID=" & ls_ControlID & "','FilterExpense','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=980');Wnd.focus()</script>")
                Case "CLIENT"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageClient.aspx?Control_ID=" & ls_ControlID & "','FilterClient','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=980');Wnd.focus()</script>")
                Case "EMPLOYEE"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageEmployee.aspx?Control_ID=" & ls_ControlID & "','FilterEmployee','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=980');Wnd.focus()</script>")
                Case "PROJECT"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageProjectBI.aspx?Control_ID=" & ls_ControlID & "','FilterProject','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=980');Wnd.focus()</script>")
            End Select
        Catch ex As Exception

        End Try

    End Sub

#Region "Incremental Add"
    ''' <summary>
    ''' Has two modes. DRAFT ignores passedValue and issues the next free draft number from
    ''' settings. Every other module steps the number inside the first braces of passedValue and
    ''' keeps the braces in the result. INV and INV_NEXT also skip numbers already used. Only INV
    ''' saves the result.
    ''' </summary>
    Public Function gf_AutoIncrement(ByVal Session As System.Web.SessionState.HttpSessionState, _
                                                                                                      ByVal passedValue As String, _
                                                                                                      ByVal ParamName As String, _
                                                                                                      ByVal ReducebyOne As Boolean, _
                                                                                                      ByVal moduleName As String) As String

        ' A failing statement, such as CInt on non-numeric text between the braces or a failed
        ' query, is skipped rather than raised. Callers therefore get whatever value the function
        ' last held instead of an exception.
        On Error Resume Next
        Dim lservalue As String
        Dim liRetVal As Integer
        Dim CurrLen As Integer
        Dim InitialValue As Integer
        Dim LeadChar As String
        Dim LastPieceChar As String
        Dim CurValue As String
        Dim curvalueval As Integer
        Dim s_Sql As String = ""
        Dim lsResult As String
        Dim ls_NewTimeEntryID As String

        If moduleName = "DRAFT" Then
            Dim lsLastDraft As String = "1000"
            lsLastDraft = gf_GetSettings(Session("cnGlobal"), "LASTDRAFTINVNUM", "", False, "")

            ' An empty setting restarts the sequence at 1000, so the first draft number issued is
            ' 1001.
            If lsLastDraft = "" Then lsLastDraft = "1000"

            ' The string is converted to a number, incremented and stored back as text: "1000"
            ' becomes "1001".
            lsLastDraft = lsLastDraft + 1

            Do
                ' Drafts are stored in TransactionInvNum wrapped in angle brackets, for example
                ' "<1001>". The loop moves past each value that already exists, so if <1001> and
                ' <1002> are present the result is 1003.
                ls_NewTimeEntryID = "SELECT Count(TransactionInvNum) FROM TransactionTable WHERE TransactionInvNum = '<" & lsLastDraft & ">';"
                s_Sql = gf_ExecuteQueryScalar(ls_NewTimeEntryID, Session("cnGlobal"))
                If s_Sql <> "" And s_Sql <> "0" Then
                    lsLastDraft = lsLastDraft + 1
                Else
                    Exit Do
                End If
            Loop

            ' Saved before returning so the next call starts after the number just issued.
            gf_WriteSettings(Session("cnGlobal"), "LASTDRAFTINVNUM", lsLastDraft, False, "")
            gf_AutoIncrement = lsLastDraft
            Exit Function
        End If

        ' The default result is the input unchanged, which is what comes back when the input is
        ' blank or has no complete brace pair.
        gf_AutoIncrement = passedValue

        If passedValue.Trim = "" Then Exit Function

        Do While True
            Dim i As Integer
            Dim iStart As Integer
            Dim iStop As Integer
            Dim strResults As String
            Dim strStart As String
            Dim strEnd As String
            Dim strPadded As String
            Dim InvNum As String


            iStart = -1
            iStop = -1
            i = 0

            ' Only the first {...} pair is used, and the text before and after it is kept
            ' verbatim.
            iStart = passedValue.IndexOf("{")

            If iStart >= 0 Then
                iStop = passedValue.IndexOf("}", iStart)
                ' The search for "}" starts at the "{", so this test fails only when no closing
                ' brace follows.
                If iStop > 0 And iStop > iStart Then
                    strStart = passedValue.Substring(0, iStart)
                    strResults = passedValue.Substring(iStart + 1, iStop - iStart - 1)
                    strEnd = passedValue.Substring(iStop + 1)
                    CurrLen = strResults.Length
                    If ReducebyOne Then
                        ' ReducebyOne steps the number back instead of forward.
                        InitialValue = CInt(strResults) - 1
                    Else
                        InitialValue = CInt(strResults) + 1
                    End If
                    strPadded = CStr(InitialValue)
                    ' Zero-pads the result to the original digit width. "INV{0099}" gives 100,
                    ' which is padded to "INV{0100}". "{99}" gives "{100}", because a longer
                    ' result is not trimmed and the width grows.
                    If strPadded.Length < CurrLen Then
                        strPadded = Space(CurrLen - strPadded.Length) & strPadded
                        strPadded = strPadded.Replace(" ", "0")
                    End If
                    gf_AutoIncrement = strStart & "{" & strPadded & "}" & strEnd
                    ' The number as it appears in TransactionTable, without braces, for example
                    ' "INV0100".
                    InvNum = strStart & strPadded & strEnd
                    If (moduleName = "INV" Or moduleName = "INV_NEXT") And ReducebyOne = False Then
                        Dim liTempValue As String
                        liTempValue = String.Empty
                        ' If that number is already used, the loop runs again from the new braced
                        ' value until it finds a free one. "A{07}" with A08 and A09 present yields
                        ' "A{10}".
                        liTempValue = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & Replace(InvNum, "'", "''") & "';", Session("cnGlobal"))
                        If liTempValue <> "" Then
                            passedValue = gf_AutoIncrement
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
        Loop

        ' Only INV saves the braced result through gp_UpdateInvoiceNum. INV_NEXT computes the same
        ' free number without storing it.
        If moduleName = "INV" Then gp_UpdateInvoiceNum(Session, moduleName, gf_AutoIncrement)

    End Function

    ''' <summary>
    ''' Turns a plain last invoice number into a braced template, writes it to
    ''' Miscellaneous.LastInvNum and returns it. It returns Nothing if any step throws.
    ''' </summary>
    Friend Function gp_AddCurlyBrackets(ByVal Session As System.Web.SessionState.HttpSessionState, ByVal pLastInvNum As String) As String

        Dim dr As DataRow

        Try
            Dim iCounter As Short
            Dim LeadChar As Short
            Dim LastPieceChar As Short
            Dim CurValue As Short
            Dim curLeft As String
            Dim LastPiece As String
            Dim CurString As String
            Dim InvNum As String


            Try
                ' A blank input starts the sequence at "{1000}".
                If Trim(pLastInvNum) = "" Then
                    InvNum = "{1000}"
                Else
                    'Extract any numbers.
                    CurString = Trim(pLastInvNum)
                    ' After this loop, LeadChar is the 1-based position of the first digit
                    ' anywhere in the string, or 9999 when there is no digit. InStr returns 0 for
                    ' characters that are absent.
                    LeadChar = 9999

                    ' Find out the first occurence of a number
                    For iCounter = 0 To 9
                        CurValue = InStr(1, CurString, CStr(iCounter))
                        If CurValue < LeadChar And CurValue <> 0 Then
                            LeadChar = CurValue
                        End If
                    Next

                    ' LastPieceChar becomes the first position holding a character in ASCII 33-47,
                    ' 65-90 or 97-126. Characters 58-64 and 91-96 are not looked for.
                    LastPieceChar = 9999
                    ' Find if there are any special characters for the end of the CurString.. to find the the begining of the last piece
                    For iCounter = 33 To 47
                        CurValue = InStr(1, CurString, Chr(iCounter))
                        If CurValue < LastPieceChar And CurValue <> 0 Then
                            LastPieceChar = CurValue
                        End If
                    Next
                    For iCounter = 65 To 90
                        CurValue = InStr(1, CurString, Chr(iCounter))
                        If CurValue < LastPieceChar And CurValue <> 0 Then
                            LastPieceChar = CurValue
                        End If
                    Next
                    For iCounter = 97 To 126
                        CurValue = InStr(1, CurString, Chr(iCounter))
                        If CurValue < LastPieceChar And CurValue <> 0 Then
                            LastPieceChar = CurValue
                        End If
                    Next

                    ' With none of those characters present, the whole value is read as a number.
                    ' Val("00123") is 123, which gives "{123}", so leading zeros are dropped.
                    If LastPieceChar = 9999 Then
                        InvNum = CStr(Val(pLastInvNum))
                        InvNum = "{" & InvNum & "}"
                    Else
                        ' Now.. Extract the first piece of the string... (will loose pre-pended zeros)
                        Select Case LeadChar
                            ' The value starts with a digit. For "123-A", LastPieceChar is 4, so
                            ' the suffix is "-A", the prefix "123" becomes "{123}", and the result
                            ' is "{123}-A".
                            Case 1  ' there is no front piece - start with [...]
                                LastPiece = Right(CurString, Len(Trim(pLastInvNum)) - LastPieceChar + 1)
                                curLeft = Left(CurString, LastPieceChar - 1)
                                curLeft = CStr(Val(curLeft))
                                InvNum = "{" & curLeft & "}" & LastPiece
                            ' The value has no digit, so a zero is appended. "ABC" becomes "ABC0",
                            ' LeadChar becomes 4, and the result is "ABC{0}".
                            Case 9999   ' there isn't a number at all - tack on a zero and start..with [0...]
                                CurString = CurString & "0"
                                pLastInvNum = CurString
                                LeadChar = Len(CurString)
                                LastPiece = Left(CurString, LeadChar - 1)
                                curLeft = Right(CurString, Len(Trim(pLastInvNum)) - LeadChar + 1)
                                curLeft = CStr(Val(curLeft))
                                InvNum = LastPiece & "{" & curLeft & "}"
                            ' Letters come before the first digit. For "INV0042", LeadChar is 4,
                            ' the prefix is "INV", Val("0042") is 42, and the result is "INV{42}".
                            Case Else
                                LastPiece = Left(CurString, LeadChar - 1)
                                curLeft = Right(CurString, Len(Trim(pLastInvNum)) - LeadChar + 1)
                                curLeft = CStr(Val(curLeft))
                                InvNum = LastPiece & "{" & curLeft & "}"
                        End Select
                    End If
                    InvNum = Trim(InvNum)
                End If
                Dim _Sql As String = String.Empty

                ' The UPDATE has no WHERE clause, so it sets LastInvNum on every Miscellaneous
                ' row.
                gf_ExecuteQuery(Session("cnGlobal"), "UPDATE Miscellaneous SET LastInvNum = '" & Replace(InvNum, "'", "''") & "';")
                Return InvNum
            Catch ex As Exception
                Return Nothing
            End Try
        Finally
            dr = Nothing
        End Try

    End Function

#End Region

    ''' <summary>
    ''' For "PROJ", it stores InvNum as the last project id in the session and in the LAST_PROJECTID
    ''' setting. Any other type saves InvNum as the invoice template and mirrors it in gs_LastInvNum
    ''' and the session.
    ''' </summary>
    Public Sub gp_UpdateInvoiceNum(ByVal session As System.Web.SessionState.HttpSessionState, Optional ByVal UpdateType As String = "INV", Optional ByVal InvNum As String = "")
        Dim sAdoSQL As String = ""
        If UpdateType = "PROJ" Then
            session("LastProjectID") = InvNum
            gf_WriteSettings(session("cnGlobal"), "LAST_PROJECTID", session("LastProjectID"), False, "")
        Else
            sAdoSQL = "SELECT Count(VersionNum) FROM Miscellaneous;"
            ' Count(VersionNum) counts only rows whose VersionNum is not null. A zero count
            ' therefore inserts a new row, and any other count updates every row.
            If gf_ExecuteQueryScalar(sAdoSQL, session("cnGlobal")) <> 0 Then
                sAdoSQL = "UPDATE Miscellaneous SET LastInvNum ='" & Replace(InvNum, "'", "''") & "'"
            Else
                sAdoSQL = "INSERT INTO Miscellaneous (LastInvNum) VALUES ('" & Replace(InvNum, "'", "''") & "')"
            End If
            gf_ExecuteQuery(session("cnGlobal"), sAdoSQL)

            gs_LastInvNum = InvNum
            session("LastInvNum") = InvNum

        End If

    End Sub


    ''' <summary>
    ''' Loads the invoice template into the session, converting a value without braces through
    ''' gp_AddCurlyBrackets. It also copies the GENERAL_LASTDRAFTINVNUM setting into
    ''' session("LastDraftInvNum").
    ''' </summary>
    Public Sub gp_GetLastInvNum(ByVal session As System.Web.SessionState.HttpSessionState, ByVal ReadMiscTable As Integer)
        Dim sCompanySQL As String
        Dim sAdoSQL As String = ""
        Dim ReadCompany As IDataReader = Nothing

        sCompanySQL = "SELECT Miscellaneous.LastInvNum FROM Miscellaneous;"

        Try
            ReadCompany = gf_ExecuteReader(sCompanySQL, session("cnGlobal"))
            If ReadCompany.Read Then
                ' Only -1 (True in VB) copies the stored value. Any other value keeps the
                ' session's own copy, and falls back to "1000" only when it has none.
                If ReadMiscTable = -1 Then
                    sAdoSQL = ReadCompany.Item("LastInvNum") & ""
                Else
                    sAdoSQL = session("LastInvNum") & ""
                End If
            Else
                ' sAdoSQL stays empty on this path, so the blank check below sets it to "1000"
                ' anyway.
                gs_LastInvNum = "1000"
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(ReadCompany)
        End Try

        If Trim(sAdoSQL) = "" Then
            sAdoSQL = "1000"
        End If

        gs_LastInvNum = sAdoSQL

        ' A value with no closing brace, or one that starts with "}", is converted. This also
        ' rewrites Miscellaneous: a stored "1000" becomes "{1000}".
        If sAdoSQL.IndexOf("}") <= 0 Then sAdoSQL = gp_AddCurlyBrackets(session, sAdoSQL)

        session("LastInvNum") = sAdoSQL
        gs_LastInvNum = sAdoSQL

        Dim lsLastDraft As String = "1000"
        ' This key differs from LASTDRAFTINVNUM, which gf_AutoIncrement reads and advances in
        ' DRAFT mode.
        lsLastDraft = gf_GetSettings(session("cnGlobal"), "GENERAL_LASTDRAFTINVNUM", "1000", False, "")

        ' Writes back the value just read, so the setting exists after this call.
        gf_WriteSettings(session("cnGlobal"), "GENERAL_LASTDRAFTINVNUM", lsLastDraft, False, "")

        session("LastDraftInvNum") = lsLastDraft

    End Sub

    ''' <summary>
    ''' Returns True only when a GET to a public site answers 200 within the timeout. Exceptions
    ''' give False, and a non-OK status that raises no exception falls through to the Boolean
    ''' default, which is False.
    ''' </summary>
    Public Function fp_IsInternetConnectionAvailable() As Boolean
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse
        Try
            request = WebRequest.Create("http://www.google.com")
            ' The timeout is 500 milliseconds, so a slow link reports no connection.
            request.Timeout = 500
            response = request.GetResponse()
            request.Abort()
            If response.StatusCode = HttpStatusCode.OK Then
                Return True
            End If
        Catch ex1 As WebException
            Return False
        Catch ex As Exception
            Return False
        Finally
            request = Nothing
            response = Nothing
        End Try
    End Function

    ''' <summary>
    ''' When the notice's version is newer, it returns an HTML download message, or "" if
    ''' MessageOnly is False or the notice flags the update as unavailable. Otherwise it returns
    ''' "latest version" text, or "" when MessageOnly is True. With pOptimizeRptViewUpdate it only
    ''' parses the notice, sets gs_LatestViewFile and returns Nothing.
    ''' </summary>
    Public Function gp_GetUpdates(Optional ByVal MessageOnly As Boolean = False, Optional ByVal pOptimizeRptViewUpdate As Boolean = False) As String

        Dim lsWebDoc As String
        Dim lsCurVer() As String
        Dim bRretryVers As Boolean
        Dim lsUpdates As String = ""
        Dim lsMsg As String
        Dim ls_MajorVer As String = ""
        Dim ls_MinVer As String = ""
        Dim ls_BuildVer As String = ""
        Dim lsMajorLvl As String = ""
        Dim lsMinorLvl As String = ""
        Dim lsBuildLvl As String = ""
        Dim lsLogFile As String = ""
        Dim lsPatch As String = ""
        Dim lsComment As String = ""
        Dim ls_AppVer As String = ""
        Dim lsNotesForScreen As String = ""
        Dim ls_IsAvailable() As String
        Dim lsIsCurOnlyAvailable As String = ""
        Dim lsNewVer As String
        Dim lsCurrentVer As String


        Try
            lsWebDoc = ""
            lsMsg = ""
            bRretryVers = False

            If pOptimizeRptViewUpdate = False Then
                lsWebDoc = gf_GetWebDoc(gc_PatchUpdateURL, False, "", 0, "", "", "", False)
            Else
                lsWebDoc = gf_GetWebDoc(gc_OptimizedRptViewUpdateURL, False, "", 0, "", "", "", False)
            End If

            ' gf_GetWebDoc returns "" on any failure, so an unreachable notice yields an empty
            ' result.
            If lsWebDoc = "" Then
                Return String.Empty
            Else

1:
                ' Removing LF and then splitting on CR gives one entry per line for both CRLF and
                ' CR endings. "A" CR LF "5" becomes the entries "A" and "5".
                lsWebDoc = lsWebDoc.Replace(vbLf, "")
                lsMajorLvl = String.Empty
                lsMinorLvl = String.Empty
                lsBuildLvl = String.Empty
                lsPatch = String.Empty
                lsIsCurOnlyAvailable = String.Empty
                lsNotesForScreen = String.Empty
                lsComment = String.Empty
                lsUpdates = String.Empty
                lsLogFile = String.Empty
                ls_AppVer = String.Empty
                ls_MajorVer = String.Empty
                ls_MinVer = String.Empty
                ls_BuildVer = String.Empty
                ls_IsAvailable = lsWebDoc.Split(Chr(13))
                ' A notice with more than one line but fewer than 25 entries raises an index
                ' error, which the outer Catch turns into an empty result.
                If UBound(ls_IsAvailable) > 0 Then
                    lsMajorLvl = ls_IsAvailable(1)
                    lsMinorLvl = ls_IsAvailable(3)
                    lsBuildLvl = ls_IsAvailable(5)
                    lsPatch = ls_IsAvailable(7)
                    lsIsCurOnlyAvailable = ls_IsAvailable(9)
                    lsNotesForScreen = ls_IsAvailable(11)
                    lsComment = ls_IsAvailable(13)
                    lsUpdates = ls_IsAvailable(15)
                    lsLogFile = ls_IsAvailable(17)
                    ls_AppVer = ls_IsAvailable(19)
                    ls_AppVer = ls_IsAvailable(21)
                    ls_BuildVer = ls_IsAvailable(23)
                    gs_LatestViewFile = ls_IsAvailable(24)

                End If
                If pOptimizeRptViewUpdate = False Then
                    Try
                        ls_AppVer = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion()

                        If ls_AppVer Is Nothing Or ls_AppVer = "" Or ls_AppVer = "0.0.0.0" Then
                            ls_AppVer = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", HttpContext.Current.Session("gs_SettingPath"))
                            ' "5.2.9" splits into "5", "2" and "9". A value with fewer than three
                            ' parts raises an index error, and the Catch below returns empty.
                            lsCurVer = ls_AppVer.Split(".")
                            If lsCurVer.Length > 0 Then
                                ls_MajorVer = lsCurVer(0)
                                ls_MinVer = lsCurVer(1)
                                ls_BuildVer = lsCurVer(2)
                            Else
                                Return ""
                            End If
                        Else
                            ls_MajorVer = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileMajorPart
                            ls_MinVer = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileMinorPart
                            ls_BuildVer = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileBuildPart
                        End If
                    Catch ex As Exception
                        Return String.Empty
                    End Try

                    ' An update is offered only when the notice's version is higher than the
                    ' running one, comparing major, then minor, then build. 5.2.10 against 5.2.9
                    ' qualifies, and so does 6.0.1 against 5.2.9.
                    If (CInt(lsMajorLvl) > CInt(ls_MajorVer)) Or ((CInt(lsMajorLvl) = CInt(ls_MajorVer)) And ((CInt(lsMinorLvl) > CInt(ls_MinVer)) Or ((CInt(lsMinorLvl) = CInt(ls_MinVer)) And (CInt(lsBuildLvl) > CInt(ls_BuildVer))))) Then
                        ' A value of "1" in the notice's flag line suppresses the offer even when
                        ' the version is newer.
                        If lsIsCurOnlyAvailable <> "1" Then
                            lsWebDoc = ""
                            If MessageOnly Then
                                lsNewVer = lsMajorLvl & "." & lsMinorLvl & "." & lsBuildLvl
                                lsCurrentVer = ls_MajorVer & "." & ls_MinVer & "." & ls_BuildVer
                                lsMsg = "Free update is available for " + HttpContext.Current.Session("gs_MyProductName") + ". You can <b>"
                                ' The patch and log links come from the notice and are
                                ' attribute-encoded before being placed in href.
                                lsMsg &= "<a href=" & Chr(34) & HttpUtility.HtmlAttributeEncode(lsPatch) & Chr(34) & " target=" & Chr(34) & "new" & Chr(34) & ">click here to download</a> </b>this update"
                                lsMsg &= "<b>(<a href=" & Chr(34) & HttpUtility.HtmlAttributeEncode(lsLogFile) & Chr(34) & "  target=" & Chr(34) & "new" & Chr(34) & ">View log file</a>)</b>.<BR>"
                                lsMsg &= "<b>Important:</b> Downloaded patch must only be installed on the <b>web server</b>.<BR>"

                                Return lsMsg
                            Else
                                Return String.Empty
                            End If
                        Else
                            Return ""
                        End If

                    End If
                    If bRretryVers = True Then
                        lsWebDoc = gf_GetWebDoc(gc_PatchUpdateURL, False, "", 0, "", "", "", False)
                        bRretryVers = False
                        GoTo 1
                    End If
                    ' When no newer version exists and MessageOnly is True, lsMsg is still ""
                    ' here, so nothing is shown.
                    If MessageOnly = False Then
                        lsMsg = "You are using the latest version of " + HttpContext.Current.Session("gs_MyProductName") + "."
                    End If
                    Return lsMsg
                End If

            End If

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Performs a GET with a 3-second timeout and an optional proxy with credentials, and returns
    ''' the body as text. It returns "" for an empty URL, on any exception, or when ShowProgress is
    ''' True, because that branch reads no body.
    ''' </summary>
    Public Function gf_GetWebDoc(ByVal URL As String, Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Int32 = 0, _
                                        Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal Domain As String = "", _
                                        Optional ByVal ShowProgress As Boolean = False) As String

        If URL = "" Then Return ""

        Dim socket As System.Net.WebRequest

        Try

            Dim strData As String = String.Empty
            Dim myresp As System.Net.WebResponse
            Dim mystream As System.IO.Stream
            Dim buffer(999) As Byte
            Dim count As Int32

            socket = System.Net.WebRequest.Create(URL)

            If UseProxy = True Then
                Dim proxyIP As New WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    proxyIP.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    proxyIP.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                socket.Proxy = proxyIP
            End If

            socket.Method = "GET"
            socket.Timeout = 3000

            myresp = socket.GetResponse()

            Try
                If ShowProgress = True Then

                Else
                    ' The body is decoded as UTF-8 whatever charset the response declares.
                    Dim mysr As New StreamReader(myresp.GetResponseStream, Text.Encoding.UTF8)
                    strData = mysr.ReadToEnd()
                    mysr.Close()
                End If
            Finally
                ' The response is closed even if reading fails, and the outer Catch then returns
                ' "".
                myresp.Close()
            End Try

            Return strData

        Catch ex As System.Exception
            Return ""
        Finally
            socket = Nothing
        End Try

    End Function

#End Region

End Module
