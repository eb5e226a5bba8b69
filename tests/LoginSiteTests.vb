' The login through the running site: ./start.sh serves WebSuite, and these tests use its
' login page as a browser does: GET the page, post the form back with its hidden fields and cmdOK.
<Collection("Site")>
Public Class LoginSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    <Fact>
    Public Sub EmptyUserIdShowsThePagesStatus()
        Dim page As String = LoginSite.PostLogin("", "")
        Assert.Contains("Please enter a valid User ID", page)
    End Sub

    <Fact>
    Public Sub UserIdAndPasswordStopAtTheLicenceRefusal()
        Dim page As String = LoginSite.PostLogin("supervisor", "supervisor")
        Assert.Contains(LoginSite.LicenceRefusalText, page)
        Assert.DoesNotContain("wbFrmMain", page)
    End Sub

    ' Behind the login (LoggedInSession): the client list shows a client of the company database.
    <Fact>
    Public Sub TheClientListShowsTheCompanysClients()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, ClientLName, ClientFName, Status) VALUES (@p0, @p1, 'Lane', 'Ada', 'Active')",
                          "BEHIND1", "Behind Test Works")
        Dim lsPage As String = LoginSite.GetPage("Client/Client.aspx", lcSession)
        Assert.Contains(">Behind Test Works<", lsPage)
        Assert.Contains(">BEHIND1<", lsPage)
    End Sub

End Class

' The test classes that drive the running site share one LoginSite: <Collection("Site")>.
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of LoginSite)
End Class

' Starts the tests' own site (TestSite) at the first request and stops it when the tests of the
' collection are done. The site holds the test handler LoggedInSession (this assembly in its bin and
' a .ashx naming it).
Public Class LoginSite
    Implements IDisposable

    ' What the login page shows when gf_IsLicencedCopy refuses.
    Public Const LicenceRefusalText As String = "Your Evaluation period has expired."
    Private Const LoggedInHandler As String = "TestLoggedInSession.ashx"

    Private ReadOnly msBaseUrl As New Lazy(Of String)(AddressOf fs_StartSite)
    Private mtSite As TestSite

    ' A browser's session, opened at the login page, that LoggedInSession has given what a
    ' successful gf_LoginValidateCode gives it.
    Public Function LoggedIn(ByVal psUserID As String, ByVal psPassword As String) As System.Net.CookieContainer
        Dim lcCookies As New System.Net.CookieContainer
        fs_Request(msBaseUrl.Value & "Default.aspx", Nothing, lcCookies)
        Dim lsAnswer As String = fs_Request(msBaseUrl.Value & LoggedInHandler & "?UserID=" & Uri.EscapeDataString(psUserID) &
            "&Password=" & Uri.EscapeDataString(psPassword), Nothing, lcCookies)
        If Not lsAnswer.StartsWith("Logged in: ") Then Throw New InvalidOperationException(lsAnswer)
        Return lcCookies
    End Function

    ' LoggedIn while the company's security is on (the first flag of SUPERVISOR's main row): the
    ' session keeps what the login found; the company's security is off again after.
    Public Function LoggedInWithSecurityOn(ByVal psUserID As String, ByVal psPassword As String) As System.Net.CookieContainer
        Dim lsOff As String = Scalar("SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = 'SUPERVISOR'")
        Execute("UPDATE SecurityTable SET Settings = @p0 WHERE ModuleID = 0 AND EmployeeID = 'SUPERVISOR'", Regex.Replace(lsOff, "^([^|]*\|)0", "${1}1"))
        Try
            Return LoggedIn(psUserID, psPassword)
        Finally
            Execute("UPDATE SecurityTable SET Settings = @p0 WHERE ModuleID = 0 AND EmployeeID = 'SUPERVISOR'", lsOff)
        End Try
    End Function

    ' The site's address, for a request that GetPage and PostBack do not make (a file upload).
    Public ReadOnly Property BaseUrl As String
        Get
            Return msBaseUrl.Value
        End Get
    End Property

    ' WebSuite's link to the Report Center (Default.aspx?LoadApp=...) in a session behind the login
    ' hands the company over in the URL it redirects to; the Report Center's own session starts
    ' there, in a browser of its own (the two applications' session cookies share a name, and
    ' HttpWebRequest sends WebSuite's first, where a browser sends the Report Center's).
    Public Function HandOver(ByVal psLoadApp As String, ByRef psPage As String) As System.Net.CookieContainer
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(BaseUrl & "Default.aspx?LoadApp=" & psLoadApp)
        lrRequest.CookieContainer = LoggedIn("supervisor", "supervisor")
        lrRequest.AllowAutoRedirect = False
        Dim lsLocation As String
        Using lrResponse As System.Net.WebResponse = lrRequest.GetResponse()
            lsLocation = lrResponse.Headers("Location")
        End Using
        Dim lcReportCenter As New System.Net.CookieContainer()
        psPage = GetPage(lsLocation.Substring(lsLocation.IndexOf("ReportCenter/")), lcReportCenter)
        Return lcReportCenter
    End Function

    ' The Report Center statements' Selected Clients filter: the list opens, the client is
    ' checked, the list closes.
    Public Function SelectClient(ByVal psPage As String, ByVal pcSession As System.Net.CookieContainer, ByVal psClientID As String) As String
        Const lsStatements As String = "ReportCenter/ReportCenter/Statements.aspx"
        psPage = PostBack(lsStatements, psPage, "Basic_AllClients", pcSession, "Basic_AllClients=Selected Clients")
        psPage = PostBack(lsStatements, psPage, "", pcSession, "imgtxtDiscrete1.x=2", "imgtxtDiscrete1.y=2")
        Dim lsCheck As String = Regex.Match(psPage, "name=""(gridStatements_PC\$ctl\d+\$chkSel)""[^<]*</td><td>" & psClientID & "</td>").Groups(1).Value
        Return PostBack(lsStatements, psPage, "", pcSession, "imgtxtDiscrete1.x=2", "imgtxtDiscrete1.y=2", lsCheck & "=on")
    End Function

    ' The WebSuite folder that the site serves (its company file, Setting, Reports, Invoices), once
    ' the site is started: starting it makes the folder anew.
    Public ReadOnly Property Site As String
        Get
            Dim lsStarted As String = msBaseUrl.Value
            Return TestSite.WebSuite
        End Get
    End Property

    Public Function GetPage(ByVal psPath As String, ByVal pcCookies As System.Net.CookieContainer) As String
        Return fs_Request(msBaseUrl.Value & psPath, Nothing, pcCookies)
    End Function

    ' The page posted back as a browser does when the user causes psTarget's postback (a
    ' LinkButton's ID, or "!name" for a submit button): the fields the page holds (enabled inputs,
    ' checked boxes, selected options, text areas), then psFields ("name=value") that the user typed.
    Public Function PostBack(ByVal psPath As String, ByVal psPage As String, ByVal psTarget As String,
                             ByVal pcCookies As System.Net.CookieContainer, ParamArray psFields As String()) As String
        Return PostBackTo(psPath, psPath, psPage, psTarget, pcCookies, psFields)
    End Function

    ' The same post sent to psPath from the page at psFromPath (a button's PostBackUrl, a
    ' cross-page post): the browser names psFromPath as the referrer.
    Public Function PostBackTo(ByVal psPath As String, ByVal psFromPath As String, ByVal psPage As String, ByVal psTarget As String,
                               ByVal pcCookies As System.Net.CookieContainer, ParamArray psFields As String()) As String
        Dim ldFields As New Dictionary(Of String, String)
        For Each lmInput As Match In Regex.Matches(psPage, "<input[^>]*>")
            Dim lsName As String = fs_Attribute(lmInput.Value, "name")
            Dim lsType As String = If(fs_Attribute(lmInput.Value, "type"), "text").ToLower()
            If lsName Is Nothing OrElse {"submit", "button", "image", "file"}.Contains(lsType) OrElse Regex.IsMatch(lmInput.Value, "\sdisabled") Then Continue For
            If (lsType = "checkbox" OrElse lsType = "radio") AndAlso Not Regex.IsMatch(Regex.Replace(lmInput.Value, """[^""]*""", """"""), "\schecked\b") Then
                ' Kept in its place (no value) for a box the user ticks: the browser posts in page order.
                If Not ldFields.ContainsKey(lsName) Then ldFields(lsName) = Nothing
                Continue For
            End If
            ldFields(lsName) = If(fs_Attribute(lmInput.Value, "value"), If(lsType = "checkbox", "on", ""))
        Next
        For Each lmSelect As Match In Regex.Matches(psPage, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            If Regex.IsMatch(lmSelect.Value.Split(">"c)(0), "\sdisabled") Then Continue For
            Dim lmOption As Match = Regex.Match(lmSelect.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""")
            If Not lmOption.Success Then lmOption = Regex.Match(lmSelect.Groups(2).Value, "<option[^>]*value=""([^""]*)""")
            If lmOption.Success Then ldFields(WebUtility.HtmlDecode(lmSelect.Groups(1).Value)) = WebUtility.HtmlDecode(lmOption.Groups(1).Value)
        Next
        For Each lmArea As Match In Regex.Matches(psPage, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ldFields(WebUtility.HtmlDecode(lmArea.Groups(1).Value)) = WebUtility.HtmlDecode(lmArea.Groups(2).Value)
        Next
        ldFields("__EVENTTARGET") = If(psTarget.StartsWith("!"), "", psTarget)
        ldFields("__EVENTARGUMENT") = ""
        If psTarget.StartsWith("!") Then ldFields(psTarget.Substring(1)) = "x"
        For Each lsField As String In psFields
            ldFields(lsField.Substring(0, lsField.IndexOf("="c))) = lsField.Substring(lsField.IndexOf("="c) + 1)
        Next
        Return fs_Request(msBaseUrl.Value & psPath, String.Join("&", ldFields.Where(Function(f) f.Value IsNot Nothing).Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value))), pcCookies, msBaseUrl.Value & psFromPath)
    End Function

    Private Shared Function fs_Attribute(ByVal psTag As String, ByVal psName As String) As String
        Dim lmValue As Match = Regex.Match(psTag, "\s" & psName & "=""([^""]*)""")
        Return If(lmValue.Success, WebUtility.HtmlDecode(lmValue.Groups(1).Value), Nothing)
    End Function

    ' A value of the running site's company database (in WAL mode, as the OleDb stand-in keeps it).
    Public Function Scalar(ByVal psSQL As String, ParamArray psValues As String()) As String
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & System.IO.Path.Combine(Site, "App_Data", "Company.mdb") & ";Journal Mode=Wal")
            cn.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
                cmd.CommandText = psSQL
                For i As Integer = 0 To psValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, psValues(i))
                Next
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' A row in the running site's company database.
    Public Sub Execute(ByVal psSQL As String, ParamArray psValues As String())
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & System.IO.Path.Combine(Site, "App_Data", "Company.mdb") & ";Journal Mode=Wal")
            cn.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
                cmd.CommandText = psSQL
                For i As Integer = 0 To psValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, psValues(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function PostLogin(ByVal psUserID As String, ByVal psPassword As String) As String
        Dim lcCookies As New System.Net.CookieContainer
        Dim lsUrl As String = msBaseUrl.Value & "Default.aspx"
        Dim lsPage As String = fs_Request(lsUrl, Nothing, lcCookies)
        Dim lsForm As String = "__EVENTTARGET=cmdOK&__EVENTARGUMENT=&txtID=" & Uri.EscapeDataString(psUserID) &
            "&txtPW=" & Uri.EscapeDataString(psPassword)
        For Each lmInput As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(lsPage, "<input[^>]*type=""hidden""[^>]*>")
            Dim lsName As String = System.Text.RegularExpressions.Regex.Match(lmInput.Value, "name=""([^""]*)""").Groups(1).Value
            Dim lsValue As String = System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Match(lmInput.Value, "value=""([^""]*)""").Groups(1).Value)
            If lsName <> "__EVENTTARGET" AndAlso lsName <> "__EVENTARGUMENT" Then
                lsForm &= "&" & Uri.EscapeDataString(lsName) & "=" & Uri.EscapeDataString(lsValue)
            End If
        Next
        Return fs_Request(lsUrl, lsForm, lcCookies)
    End Function

    ' Returns the body of the response, an error page's too, so that a failed assertion shows it.
    Private Function fs_Request(ByVal psUrl As String, ByVal psForm As String, ByVal pcCookies As System.Net.CookieContainer, Optional ByVal psReferer As String = Nothing) As String
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(psUrl)
        lrRequest.CookieContainer = pcCookies
        lrRequest.Timeout = 180000
        lrRequest.UserAgent = "Mozilla/5.0"
        If psForm IsNot Nothing Then
            lrRequest.Method = "POST"
            lrRequest.Referer = If(psReferer, psUrl)
            lrRequest.ContentType = "application/x-www-form-urlencoded"
            Dim lbBody As Byte() = System.Text.Encoding.UTF8.GetBytes(psForm)
            Using lsBody As System.IO.Stream = lrRequest.GetRequestStream()
                lsBody.Write(lbBody, 0, lbBody.Length)
            End Using
        End If
        Dim lrResponse As System.Net.WebResponse
        Try
            lrResponse = lrRequest.GetResponse()
        Catch ex As System.Net.WebException When ex.Response IsNot Nothing
            lrResponse = ex.Response
        End Try
        Using lrReader As New System.IO.StreamReader(lrResponse.GetResponseStream())
            Return lrReader.ReadToEnd()
        End Using
    End Function

    Private Function fs_StartSite() As String
        mtSite = New TestSite(Sub(psSite As String)
                                  System.IO.File.Copy(GetType(LoggedInSession).Assembly.Location, System.IO.Path.Combine(psSite, "bin", "Tests.dll"))
                                  System.IO.File.WriteAllText(System.IO.Path.Combine(psSite, LoggedInHandler), "<%@ WebHandler Class=""Tests.LoggedInSession"" %>" & vbLf)
                              End Sub)
        Return mtSite.BaseUrl
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mtSite IsNot Nothing Then mtSite.Dispose()
    End Sub

End Class

' The site that the tests run: ./start.sh serves a copy of the three site folders under run/tests/
' (SITES), with its own run/ folder (RUN), on a free port, never the site that ./start.sh runs for
' the user. The copy leaves out the settings file, the company file and the attachments, so that
' start.sh makes them fresh; the program's own company file and settings get no test rows.
Public Class TestSite
    Implements IDisposable

    Public Shared ReadOnly Root As String = fs_Root()
    Public Shared ReadOnly Sites As String = System.IO.Path.Combine(Root, "run", "tests")
    Public Shared ReadOnly WebSuite As String = System.IO.Path.Combine(Sites, "004_WebSuite", "site")
    Public ReadOnly BaseUrl As String

    ' ppPrepare takes the copy's WebSuite folder before the site starts.
    Public Sub New(Optional ByVal ppPrepare As Action(Of String) = Nothing)
        ' A site left running by tests that were cut short.
        fn_RunStart("stop", "")
        If System.IO.Directory.Exists(Sites) Then System.IO.Directory.Delete(Sites, True)
        For Each lsPart As String In {"004_WebSuite", "005_GaltaRo", "002_WebSuiteAdmin"}
            fp_Copy(System.IO.Path.Combine(Root, lsPart, "site"), System.IO.Path.Combine(Sites, lsPart, "site"))
        Next
        If ppPrepare IsNot Nothing Then ppPrepare(WebSuite)
        Dim llListener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        llListener.Start()
        Dim lsPort As String = CType(llListener.LocalEndpoint, System.Net.IPEndPoint).Port.ToString()
        llListener.Stop()
        If fn_RunStart("start", lsPort) <> 0 Then
            Throw New InvalidOperationException("./start.sh did not start the tests' site: see run/tests/run/")
        End If
        BaseUrl = "http://127.0.0.1:" & lsPort & "/"
    End Sub

    Private Shared Function fs_Root() As String
        Dim lsRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until System.IO.File.Exists(System.IO.Path.Combine(lsRoot, "start.sh"))
            lsRoot = System.IO.Path.GetDirectoryName(lsRoot.TrimEnd("/"c))
        Loop
        Return lsRoot
    End Function

    Private Shared Sub fp_Copy(ByVal psFrom As String, ByVal psTo As String)
        System.IO.Directory.CreateDirectory(psTo)
        For Each lsFile As String In System.IO.Directory.GetFiles(psFrom)
            Dim lsName As String = System.IO.Path.GetFileName(lsFile)
            If lsName = "BQWEBIS2015.ini" OrElse lsName.StartsWith("Company.mdb") OrElse lsName = "Tests.dll" Then Continue For
            System.IO.File.Copy(lsFile, System.IO.Path.Combine(psTo, lsName))
        Next
        For Each lsFolder As String In System.IO.Directory.GetDirectories(psFrom)
            If System.IO.Path.GetFileName(lsFolder) <> "FileAttachment" Then fp_Copy(lsFolder, System.IO.Path.Combine(psTo, System.IO.Path.GetFileName(lsFolder)))
        Next
    End Sub

    Private Shared Function fn_RunStart(ByVal psCommand As String, ByVal psPort As String) As Integer
        Dim lpInfo As New System.Diagnostics.ProcessStartInfo("bash", "start.sh " & psCommand)
        lpInfo.WorkingDirectory = Root
        lpInfo.UseShellExecute = False
        lpInfo.EnvironmentVariables("SITES") = Sites
        lpInfo.EnvironmentVariables("RUN") = System.IO.Path.Combine(Sites, "run")
        ' dotnet test has just built the sites.
        lpInfo.EnvironmentVariables("BUILD") = "0"
        If psPort <> "" Then lpInfo.EnvironmentVariables("PORT") = psPort
        Using lpStart As System.Diagnostics.Process = System.Diagnostics.Process.Start(lpInfo)
            lpStart.WaitForExit()
            Return lpStart.ExitCode
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        fn_RunStart("stop", "")
    End Sub

End Class

' The markup tests' reading of a page.
Friend Module PageMarkup

    ' What the panel (a div) with the ID holds, nested divs included.
    Friend Function Panel(ByVal psPage As String, ByVal psID As String) As String
        Dim liStart As Integer = psPage.IndexOf("<div id=""" & psID & """")
        Assert.True(liStart >= 0, "no panel " & psID)
        Dim liDepth As Integer = 0
        For Each lmTag As Match In New Regex("<div\b|</div>").Matches(psPage, liStart)
            liDepth += If(lmTag.Value = "</div>", -1, 1)
            If liDepth = 0 Then Return psPage.Substring(liStart, lmTag.Index - liStart)
        Next
        Return psPage.Substring(liStart)
    End Function

    ' The page state (__VIEWSTATE) as the browser gets it, decoded from base 64.
    Friend Function PageState(ByVal psPage As String) As String
        Dim lsState As String = Net.WebUtility.HtmlDecode(Regex.Match(psPage, "name=""__VIEWSTATE""[^>]*value=""([^""]*)""").Groups(1).Value)
        Assert.NotEqual("", lsState)
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(lsState))
    End Function

End Module
