' The Report Center through the running site. WebSuite hands the company over in the
' ReportCenterConfigInfo of the landing URL, built here as gf_BuildReportCenterLandingPageURL
' builds it, with the program's own mdlEncryption.
Public Class ReportCenterTests
    Implements IClassFixture(Of ReportCenterSite)

    ''' <summary>
    ''' The one ReportCenterSite that xUnit builds for the whole class and passes to each test's
    ''' instance, so reports added by one test stay for the next; AddReport's INSERT OR REPLACE
    ''' keeps a repeated report to one row.
    ''' </summary>
    Private ReadOnly Site As ReportCenterSite

    Public Sub New(ByVal pSite As ReportCenterSite)
        Site = pSite
    End Sub

    ''' <summary>
    ''' GetResponse does not follow redirects, so the 302 itself and its Location header are
    ''' checked; EndsWith leaves the host and port out of the comparison.
    ''' </summary>
    <Fact>
    Public Sub TheHandOverOpensTheReportList()
        Dim lrResponse As System.Net.HttpWebResponse = Site.GetResponse("ReportCenter.ashx?LoadApp=ReportCenter&ReportCenterConfigInfo=" & Site.ConfigInfo("supervisor"))
        Assert.Equal(System.Net.HttpStatusCode.Found, lrResponse.StatusCode)
        Assert.EndsWith("/ReportCenter/ReportCenter/MoreReports.aspx", lrResponse.Headers("Location"))
    End Sub

    <Fact>
    Public Sub AHandOverWithoutItsConfigIsRefused()
        ' GetResponse returns an error response instead of throwing, so the refusal message can be
        ' read from the body whatever status comes with it.
        Dim lrResponse As System.Net.HttpWebResponse = Site.GetResponse("ReportCenter.ashx?LoadApp=ReportCenter")
        Using lrReader As New System.IO.StreamReader(lrResponse.GetResponseStream())
            Assert.Contains("Report Center Application needs calling parameter", lrReader.ReadToEnd())
        End Using
    End Sub

    ' WebSuite's link (gf_GetReportCenterAppURL) names Default.aspx; the list shows ReportList's groups.
    <Fact>
    Public Sub TheReportListOpensFromWebSuitesLinkWithItsGroups()
        Site.AddReport("Group One", "Group One List.rpt")
        Dim lsPage As String = New ReportCenterBrowser(Site).ReportList()
        ' The angle brackets make this match the group name as element text, not inside an
        ' attribute value.
        Assert.Contains(">Group One<", lsPage)
        Assert.DoesNotContain("permissions to view any reports", lsPage)
    End Sub

    <Fact>
    Public Sub AReportRunsWithItsFiltersToThePdf()
        Site.AddReport("Project", "Project List.rpt")
        Dim lbBrowser As New ReportCenterBrowser(Site)
        lbBrowser.ReportList()
        ' A post-back with an empty target sends the form with the find boxes filled, which
        ' chooses the report; the page is keyed ReportCenter/MoreReports.aspx because ReportList's
        ' redirect ended there and Send stores pages by that path.
        lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "", "txtFind=Project List.rpt", "HiddenFind=Project List")
        ' The link post-back answers with a script that opens the PDF page, not with the PDF
        ' itself, so the PDF is fetched next with the same cookies.
        Assert.Contains("window.open('Report_ViewPDF.aspx'", lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "lnkPDF", "txtQuery={Project.ProjectID} = 'P1'"))
        Dim lsPdf As String = lbBrowser.GetPage("ReportCenter/Report_ViewPDF.aspx")
        Assert.StartsWith("%PDF", lsPdf)
        Assert.Contains("Report - Name: Project List", lsPdf)
        ' The backslashes are the PDF's escapes for parentheses in its text; the list page wraps
        ' the query in parentheses, while the handed-over formula in the next test appears as
        ' given.
        Assert.Contains("Record selection formula: \({Project.ProjectID} = 'P1'\)", lsPdf)
    End Sub

    ' WebSuite's gp_PrintReportNET hands a report with its selection formula to ContextReportLanding.
    <Fact>
    Public Sub AReportWebSuiteHandsOverRunsToThePdf()
        Site.AddReport("Client", "Client List.rpt")
        Dim lbBrowser As New ReportCenterBrowser(Site)
        ' The report path names the group folder and file that AddReport created, and the
        ' selection travels encrypted inside the report info.
        Assert.Contains("window.open('Report_ViewPDF.aspx'", lbBrowser.ContextReport("\Client\Client List.rpt", "{Client.ClientID} = 'C1'"))
        ' Unlike the report list's case, the PDF is asked for at the base URL, beside the
        ' Default.aspx that ContextReport loads.
        Dim lsPdf As String = lbBrowser.GetPage("Report_ViewPDF.aspx")
        Assert.Contains("Report - Name: Client List", lsPdf)
        Assert.Contains("Record selection formula: {Client.ClientID} = 'C1'", lsPdf)
    End Sub

    <Fact>
    Public Sub AReportWithoutItsFileSaysWhichFileIsMissing()
        ' No AddReport for this name, so the file is absent; the page must name it and open no PDF
        ' window.
        Dim lsPage As String = New ReportCenterBrowser(Site).ContextReport("\Client\No Such Report.rpt", "")
        Assert.Contains("Application could not locate the following file", lsPage)
        Assert.DoesNotContain("Report_ViewPDF", lsPage)
    End Sub

    <Fact>
    Public Sub StatementsRunForTheChosenClients()
        Site.AddReport("Billing", "Statement(by client).rpt")
        Dim lbBrowser As New ReportCenterBrowser(Site)
        ' Loading the Statements app lands on ReportCenter/Statements.aspx, the page the next
        ' post-back reads its form from.
        lbBrowser.GetPage("Default.aspx?LoadApp=Statements&ReportCenterConfigInfo=" & Site.ConfigInfo("supervisor"))
        ' ChkActiveClients=on is added to the form's own values, ticking the active-clients box as
        ' if it were clicked.
        Assert.Contains("window.open('Report_ViewPDF.aspx'", lbBrowser.PostBack("ReportCenter/Statements.aspx", "lnkPrint", "ChkActiveClients=on"))
        Dim lsPdf As String = lbBrowser.GetPage("ReportCenter/Report_ViewPDF.aspx")
        Assert.Contains("Report - Name: Statement\(by client\)", lsPdf)
        ' The active-clients choice turns into an upper-cased comparison on Client.Status; the
        ' backslashes are again PDF escapes for the parentheses.
        Assert.Contains("Record selection formula: \(ucase\({Client.Status}\)='ACTIVE'\)", lsPdf)
    End Sub

    ' Custom report items and totals (fp_ViewReport) show the report in the viewer page.
    <Fact>
    Public Sub CustomReportItemsAndTotalsShowInTheViewer()
        Site.AddReport("Project", "Project List.rpt")
        Dim lbBrowser As New ReportCenterBrowser(Site)
        lbBrowser.ReportList()
        lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "", "txtFind=Project List.rpt", "HiddenFind=Project List")
        ' lnkViewReport opens Report_View.aspx, the viewer page, rather than the PDF.
        Assert.Contains("window.open('Report_View.aspx'", lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "lnkViewReport", "txtQuery={Project.ProjectID} = 'P2'"))
        Dim lsViewer As String = lbBrowser.GetPage("ReportCenter/Report_View.aspx")
        Assert.Contains("Project List.rpt", lsViewer)
        ' The viewer page HTML-encodes the apostrophes as &#39;, so the expected text is encoded;
        ' the query is again wrapped in parentheses.
        Assert.Contains("({Project.ProjectID} = &#39;P2&#39;)", lsViewer)
    End Sub

    <Fact>
    Public Sub CustomReportItemsAndTotalsNeedValidDates()
        Site.AddReport("Project", "Project List.rpt")
        Dim lbBrowser As New ReportCenterBrowser(Site)
        lbBrowser.ReportList()
        lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "", "txtFind=Project List.rpt", "HiddenFind=Project List")
        ' chk1 turns on the first date filter; a from-date that is not a date must stop the run
        ' with a message and open no viewer window.
        Dim lsPage As String = lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "lnkViewReport", "chk1=on", "txtDateFrom1=not a date", "txtDateTo1=12/31/2026")
        Assert.Contains("Please Enter Valid Date(s).", lsPage)
        Assert.DoesNotContain("Report_View.aspx", lsPage)
    End Sub

    ' The e-mail form sends the exported report to the mail server that the company's settings name.
    ' No served package gives a mail sink that takes Mono's multipart mail (see the report), so the
    ' server here takes the connection and closes it, and the send attempt says it failed.
    <Fact>
    Public Sub AReportIsMailedToTheMailServerTheSettingsName()
        Site.AddReport("Project", "Project List.rpt")
        ' Port 0 lets the system choose a free port, which is read back from LocalEndpoint when
        ' the settings are written.
        Dim llServer As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        llServer.Start()
        Try
            ' The continuation closes the accepted client and yields True, so ltConnected
            ' completes only once the site has connected here.
            Dim ltConnected = llServer.AcceptTcpClientAsync().ContinueWith(Function(t)
                                                                              t.Result.Close()
                                                                              Return True
                                                                          End Function)
            ' Each pair binds as @p0 and @p1 in Execute; every one of these names starts with
            ' SMTP, so the Finally block's LIKE 'SMTP%' deletes all the rows written here.
            For Each lsSetting As String() In {({"SMTPOUTGOINGMAILSERVER", "127.0.0.1"}), ({"SMTPPORTNO", CType(llServer.LocalEndpoint, System.Net.IPEndPoint).Port.ToString()}),
                                               ({"SMTPDELIVERYMETHOD", "1"}), ({"SMTPUSESSL", "0"}), ({"SMTP_EMAIL_FROM", "reports@example.com"})}
                Site.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES (@p0, @p1)", lsSetting)
            Next
            Dim lbBrowser As New ReportCenterBrowser(Site)
            lbBrowser.ReportList()
            lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "", "txtFind=Project List.rpt", "HiddenFind=Project List")
            Dim lsPage As String = lbBrowser.PostBack("ReportCenter/MoreReports.aspx", "lnkEmailPDF", "txtQuery={Project.ProjectID} = 'P3'")
            ' The e-mail form's address comes from the window.open script; HtmlDecode undoes HTML
            ' entities in it, and the ReportCenter/ prefix places it beside the list page, so
            ' GetPage stores the form under ReportCenter/frmGlobalEmail.aspx.
            Dim lsForm As String = "ReportCenter/" & System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Match(lsPage, "window.open\('(frmGlobalEmail.aspx[^']*)'").Groups(1).Value)
            Assert.Contains("value=""Project List.pdf""", lbBrowser.GetPage(lsForm))
            ' PostBack looks the form up without its query but posts to the full address, query
            ' included.
            lsPage = lbBrowser.PostBack(lsForm, "lnkSend", "txtTo=boss@example.com", "txtSubject=Project List", "txtMessage=The project list.")
            ' Up to ten seconds for the site to reach the listener; a False result fails the test.
            Assert.True(ltConnected.Wait(10000))
            Assert.Contains("Failed to send email.", lsPage)
        Finally
            ' Runs even when an assertion fails, so the port is released and the mail settings do
            ' not reach other tests.
            llServer.Stop()
            Site.Execute("DELETE FROM BQSTable WHERE ParamName LIKE 'SMTP%'", {})
        End Try
    End Sub

End Class

' One browser session in the Report Center: its cookies and the last page of each URL, whose form
' the next post-back sends again (hidden fields, text boxes, checked boxes, selected options).
Public Class ReportCenterBrowser
    Private ReadOnly Site As ReportCenterSite
    ''' <summary>
    ''' Shared by every request this object sends, so the server sees one session across them.
    ''' </summary>
    Private ReadOnly Cookies As New System.Net.CookieContainer()
    ''' <summary>
    ''' The last page seen for each path relative to BaseUrl, without query; PostBack reads its form
    ''' from here.
    ''' </summary>
    Private ReadOnly Pages As New Dictionary(Of String, String)

    Public Sub New(ByVal pSite As ReportCenterSite)
        Site = pSite
    End Sub

    Public Function ReportList() As String
        Return GetPage("Default.aspx?LoadApp=ReportCenter&ReportCenterConfigInfo=" & Site.ConfigInfo("supervisor"))
    End Function

    ' The report info as WebSuite's mdlReports.gp_PrintReportNET builds it.
    Public Function ContextReport(ByVal psReportFile As String, ByVal psSelection As String) As String
        ' The report path is percent-escaped and the selection encrypted on its own, and then the
        ' whole string is encrypted again on the next line so it travels as one parameter.
        Dim lsInfo As String = "&PRorPV=PV&ReportName=" & Uri.EscapeDataString(psReportFile) & "&SelectionFormula=" & Site.Encrypt(psSelection) &
            "&FormulaCount=0&FormulaName=&FormulaValue=" & Site.Encrypt("") & "&EmailString=&AppendFormula=True&pInvNumber="
        Return GetPage("Default.aspx?LoadApp=ContextReport&ReportCenterConfigInfo=" & Site.ConfigInfo("supervisor") & "&ReportCenterReportInfo=" & Site.Encrypt(lsInfo))
    End Function

    Public Function GetPage(ByVal psPath As String) As String
        Return Send(psPath, Nothing)
    End Function

    ' psFields: name=value pairs that replace or add to the form's own values.
    Public Function PostBack(ByVal psPath As String, ByVal psTarget As String, ParamArray psFields() As String) As String
        ' The path must have been fetched before, or the lookup throws KeyNotFoundException; the
        ' query is cut off because the keys carry none.
        Dim lsPage As String = Pages(psPath.Split("?"c)(0))
        Dim ldFields As New Dictionary(Of String, String)
        ' Inputs are gathered as a browser posts them: nameless, submit and image inputs are
        ' skipped, checkboxes and radios count only when checked, and a later input of the same
        ' name overwrites an earlier one.
        For Each lmInput As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(lsPage, "<input([^>]*)>")
            Dim lsName As String = Attribute(lmInput.Value, "name")
            Dim lsType As String = Attribute(lmInput.Value, "type")
            If lsName = "" OrElse lsType = "submit" OrElse lsType = "image" Then Continue For
            If (lsType = "checkbox" OrElse lsType = "radio") AndAlso Not lmInput.Value.Contains("checked") Then Continue For
            ldFields(lsName) = Attribute(lmInput.Value, "value")
        Next
        ' Singleline lets the options span lines; the selected option wins, else the first, as in
        ' a browser, and a select with no options sends nothing.
        For Each lmSelect As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(lsPage, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", System.Text.RegularExpressions.RegexOptions.Singleline)
            Dim lmOption As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(lmSelect.Groups(2).Value, "<option[^>]*selected[^>]*>")
            If Not lmOption.Success Then lmOption = System.Text.RegularExpressions.Regex.Match(lmSelect.Groups(2).Value, "<option[^>]*>")
            If lmOption.Success Then ldFields(lmSelect.Groups(1).Value) = Attribute(lmOption.Value, "value")
        Next
        ' __EVENTTARGET names the control as ASP.NET's __doPostBack would; an empty target names
        ' none.
        ldFields("__EVENTTARGET") = psTarget
        ldFields("__EVENTARGUMENT") = ""
        For Each lsField As String In psFields
            ' Split at the first "=", so values may hold "=": "txtQuery={Project.ProjectID} =
            ' 'P1'" gives key txtQuery and value "{Project.ProjectID} = 'P1'"; these override the
            ' form's values, and a field without "=" throws.
            ldFields(lsField.Substring(0, lsField.IndexOf("="c))) = lsField.Substring(lsField.IndexOf("="c) + 1)
        Next
        ' Names and values are both URL-encoded, and the POST goes to psPath with its query kept.
        Return Send(psPath, String.Join("&", ldFields.Select(Function(f) System.Web.HttpUtility.UrlEncode(f.Key) & "=" & System.Web.HttpUtility.UrlEncode(f.Value))))
    End Function

    Private Shared Function Attribute(ByVal psTag As String, ByVal psName As String) As String
        ' Needs whitespace before the name and a double-quoted value; without a match the group's
        ' value is empty, so a missing attribute reads as "".
        Return System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Match(psTag, "\s" & psName & "=""([^""]*)""").Groups(1).Value)
    End Function

    ' Follows redirects, keeps the page under the path it ends at (relative to /ReportCenter/, no query).
    Private Function Send(ByVal psPath As String, ByVal psBody As String) As String
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(Site.BaseUrl & psPath)
        lrRequest.CookieContainer = Cookies
        lrRequest.Timeout = 180000
        If psBody IsNot Nothing Then
            lrRequest.Method = "POST"
            lrRequest.ContentType = "application/x-www-form-urlencoded"
            Dim lbBody As Byte() = System.Text.Encoding.UTF8.GetBytes(psBody)
            Using lsStream As System.IO.Stream = lrRequest.GetRequestStream()
                lsStream.Write(lbBody, 0, lbBody.Length)
            End Using
        End If
        Using lrResponse As System.Net.HttpWebResponse = lrRequest.GetResponse()
            ' Code page 1252 is single-byte, so each byte of a PDF becomes one character and its
            ' %PDF header and report text can be searched as a string.
            Using lrReader As New System.IO.StreamReader(lrResponse.GetResponseStream(), System.Text.Encoding.GetEncoding(1252))
                Dim lsPage As String = lrReader.ReadToEnd()
                ' The key drops the base path: with BaseUrl ending /ReportCenter/, a page ending
                ' at /ReportCenter/ReportCenter/MoreReports.aspx is kept as
                ' ReportCenter/MoreReports.aspx; ResponseUri is the address after redirects, and
                ' AbsolutePath carries no query.
                Pages(lrResponse.ResponseUri.AbsolutePath.Substring(New Uri(Site.BaseUrl).AbsolutePath.Length)) = lsPage
                Return lsPage
            End Using
        End Using
    End Function
End Class

' The Report Center at /ReportCenter/ of the tests' own site (TestSite).
Public Class ReportCenterSite
    Implements IDisposable

    Private ReadOnly msSite As String = TestSite.WebSuite
    ''' <summary>
    ''' A site of this fixture's own, disposed with it; BaseUrl puts the Report Center's folder
    ''' under its address.
    ''' </summary>
    Private ReadOnly mtSite As New TestSite()
    Private ReadOnly msBaseUrl As String = mtSite.BaseUrl & "ReportCenter/"

    ' What WebSuite's session holds for a JET company: its OLE DB connection string and the user.
    Public Function ConfigInfo(ByVal psUserID As String) As String
        ' Names the same Company.mdb that Execute writes to.
        Dim lsConnect As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & System.IO.Path.Combine(msSite, "App_Data", "Company.mdb") & ";Jet OLEDB:Database Password="
        ' The connection string and user ID are encrypted inside the string, which is encrypted
        ' again as a whole at the return.
        Dim lsConfig As String = "&DataProvider=JET&DBConString=" & fs_Encrypt(lsConnect) & "&IsSecurityOn=False&UserID=" & fs_Encrypt(psUserID) &
            "&UserPassword= " & fs_Encrypt(psUserID) & "&currentCulture=en-US&FileAttachmentPath=" & System.IO.Path.GetTempPath() & "&DBID=&ReportExportsPath="
        Return fs_Encrypt(lsConfig)
    End Function

    Public Function Encrypt(ByVal psText As String) As String
        Return fs_Encrypt(psText)
    End Function

    Private Function fs_Encrypt(ByVal psText As String) As String
        ' The encrypted text is URL-encoded here, so callers append it to a query string as it is.
        Return System.Web.HttpUtility.UrlEncode(WebSuite.mdlEncryption.DoEncryptSafeMode(psText))
    End Function

    Public ReadOnly Property BaseUrl As String
        Get
            Return msBaseUrl
        End Get
    End Property

    ' A report of the list (a ReportList row, its GUID ReportID made from the group and file, so
    ' that the same report replaces its row) and a placeholder for its file in the reports folder that
    ' the settings name (the report stand-in reads no layout).
    Public Sub AddReport(ByVal psGroup As String, ByVal psFile As String)
        ' CreateDirectory does nothing if the folder exists, and the empty file is rewritten each
        ' time.
        Dim lsFolder As String = System.IO.Path.Combine(msSite, "Reports", psGroup)
        System.IO.Directory.CreateDirectory(lsFolder)
        System.IO.File.WriteAllText(System.IO.Path.Combine(lsFolder, psFile), "")
        ' MD5 gives the 16 bytes a Guid takes, so one group and file always give the same braced,
        ' upper-case ReportID; the name drops the extension, so "Project List.rpt" gives "Project
        ' List", which the tests' HiddenFind uses.
        Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportGroup, ReportFileName, isSystemReport) VALUES (@p0, @p1, @p2, @p3, 1)",
                {"{" & New Guid(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(psGroup & "\" & psFile))).ToString().ToUpper() & "}",
                 System.IO.Path.GetFileNameWithoutExtension(psFile), psGroup, psFile})
    End Sub

    Public Sub Execute(ByVal psSQL As String, ByVal psValues As String())
        ' Each call opens a connection of its own with write-ahead logging and closes it when the
        ' call ends.
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & System.IO.Path.Combine(msSite, "App_Data", "Company.mdb") & ";Journal Mode=Wal")
            cn.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
                cmd.CommandText = psSQL
                ' Values bind by position as @p0, @p1 and so on; an empty array binds none.
                For i As Integer = 0 To psValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, psValues(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' The response as it comes, redirects not followed, an error page's too.
    Public Function GetResponse(ByVal psPath As String) As System.Net.HttpWebResponse
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(msBaseUrl & psPath)
        ' Redirects come back as they are, so callers see the 302 and its Location.
        lrRequest.AllowAutoRedirect = False
        lrRequest.Timeout = 180000
        Try
            Return lrRequest.GetResponse()
        Catch ex As System.Net.WebException When ex.Response IsNot Nothing
            Return ex.Response
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mtSite.Dispose()
    End Sub

End Class
