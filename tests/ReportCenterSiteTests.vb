' The Report Center's pages through the running site, reached as WebSuite's links reach
' them: the session behind the login (LoggedInSession) opens WebSuite's Default.aspx?LoadApp=...,
' which hands the company over to /ReportCenter/. Test rows use IDs starting with RCS.
<Collection("Site")>
Public Class ReportCenterSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private Const Statements As String = "ReportCenter/ReportCenter/Statements.aspx"
    Private Const Reports As String = "ReportCenter/ReportCenter/MoreReports.aspx"
    Private Const ReportID As String = "{5C500000-0000-0000-0000-0000000000A1}"

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        ' The first request starts the site whose company database Execute writes.
        LoginSite.GetPage("Default.aspx", New CookieContainer())
        For Each lsSQL As String In {
            "INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpLName, EmpFName, Status, IsSub, EmpEmail) VALUES ('RCSANN','RCSANN','Lee','Ann','Active',0,'ann@rcs.example'), ('RCSVEN','RCSVEN','Rcs Supply','','Active',-1,NULL)",
            "INSERT OR REPLACE INTO Client (ClientID, ClientCompany, ClientLName, Status, ClientEmail, EmployeeID) VALUES ('RCSC1','Rcs One','One','Active','one@rcs.example','RCSANN'), ('RCSC2','Rcs Two','Two','Active','two@rcs.example','RCSANN')",
            "INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, ClientID, EmployeeID, PreventTEEL) VALUES ('RCSP1','Rcs Office','Active','RCSC1','RCSANN',0), ('RCSP2','Rcs Bridge','Active','RCSC2','RCSANN',0)",
            "INSERT OR REPLACE INTO Expense (ExpID, ExpDescription, ExpBillable, ExpCost, Reimbursable, IsInActive) VALUES ('RCSEXP','Rcs Mileage',-1,0.5,-1,0)",
            "INSERT OR REPLACE INTO TransactionTable (TransactionID, ClientID, ProjectID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionJointInv, TransactionManInv) VALUES ('{5C500000-0000-0000-0000-000000000001}','RCSC1','RCSP1','RCS1','2026-11-01',500,0,0,0), ('{5C500000-0000-0000-0000-000000000002}','RCSC2','RCSP2','RCS2','2026-11-02',300,0,0,0)",
            "INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportGroup, ReportFileName, isSystemReport, Description) VALUES ('" & ReportID & "','Rcs Projects','RcsGroup','Rcs Projects.rpt',1,'Projects')"}
            LoginSite.Execute(lsSQL)
        Next
        For Each lsFile As String In {"Billing/Statement(by client).rpt", "Billing/Statement(by project).rpt", "Billing/Statement(detail).rpt", "RcsGroup/Rcs Projects.rpt"}
            Dim lsPath As String = IO.Path.Combine(LoginSite.Site, "Reports", lsFile)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(lsPath))
            If Not IO.File.Exists(lsPath) Then IO.File.WriteAllText(lsPath, "")
        Next
    End Sub

    ' The report that a print opened in Report_ViewPDF, as the report stand-in lists it.
    Private Function Pdf(ByVal pcSession As CookieContainer) As String
        Return Regex.Replace(LoginSite.GetPage("ReportCenter/ReportCenter/Report_ViewPDF.aspx", pcSession), "\\(.)", "$1")
    End Function

    ' A request as the page's scripts send it (an engine's XMLHttpRequest, the upload form): the
    ' Referer of the page that sends it, and a multipart body when a file goes with it.
    Private Shared Function Send(ByVal psUrl As String, ByVal pcSession As CookieContainer, ByVal psReferer As String, Optional ByVal pbBody As Byte() = Nothing, Optional ByVal psType As String = Nothing) As String
        Dim lrRequest As HttpWebRequest = WebRequest.Create(psUrl)
        lrRequest.CookieContainer = pcSession
        lrRequest.Referer = psReferer
        If pbBody IsNot Nothing Then
            lrRequest.Method = "POST"
            lrRequest.ContentType = psType
            Using lsBody As IO.Stream = lrRequest.GetRequestStream()
                lsBody.Write(pbBody, 0, pbBody.Length)
            End Using
        End If
        Using lrReader As New IO.StreamReader(lrRequest.GetResponse().GetResponseStream())
            Return lrReader.ReadToEnd()
        End Using
    End Function

    Private Function SiteUrl() As String
        Return LoginSite.BaseUrl
    End Function

    ' The engines answer the typed start of an ID with JSON only: empVen from the employees it
    ' reads, the session-table engines from the table the calling page keeps (none kept: []).
    <Fact>
    Public Sub EnginesAnswerTheTypedIDsWithJsonOnly()
        Dim lcSession As CookieContainer = LoginSite.HandOver("ReportCenter", "")
        Dim lsBase As String = SiteUrl() & "ReportCenter/ServerEngines/"
        Dim lsReferer As String = SiteUrl() & Reports
        Assert.Equal("[{""ID"":""RCSANN |. Ann Lee""}]", Send(lsBase & "empVen.aspx?ids=RCS&tn=E&SnName=RcsEmp&culi=SUPERVISOR", lcSession, lsReferer))
        Assert.Equal("[{""ID"":""RCSVEN |.  Rcs Supply""}]", Send(lsBase & "empVen.aspx?ids=RCS&tn=V&SnName=RcsVen&culi=SUPERVISOR", lcSession, lsReferer))
        For Each lsEngine As String In {"getProjects.aspx", "ExpEngine.aspx", "../ServerEnginesRpt/getProjects.aspx"}
            Assert.Equal("[]", Send(lsBase & lsEngine & "?ids=RCS&SnName=FilterComboTableAjax1", lcSession, lsReferer))
        Next
    End Sub

    <Fact>
    Public Sub StatementsPrintByProjectForADateRange()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        lsPage = LoginSite.PostBack(Statements, lsPage, "StatementType", lcSession, "StatementType=Statement by Project")
        lsPage = LoginSite.PostBack(Statements, lsPage, "InvoiceDateFilters", lcSession, "InvoiceDateFilters=Date Range")
        Assert.Contains("window.open('Report_ViewPDF.aspx'", LoginSite.PostBack(Statements, lsPage, "lnkPrint", lcSession, "dateFrom1=11/01/2026", "dateTo1=11/30/2026"))
        Dim lsPdf As String = Pdf(lcSession)
        Assert.Contains("Report - Name: Statement(by project)", lsPdf)
        Assert.Contains("{TransactionTable.InvoiceDate} >=(Date(2026,11,01) )", lsPdf)
    End Sub

    ' The filter grid lists the clients; the one checked is the statement's client parameter.
    <Fact>
    Public Sub StatementsPrintForTheSelectedClient()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        lsPage = LoginSite.SelectClient(lsPage, lcSession, "RCSC2")
        Assert.Contains("value=""1 Items Selected""", lsPage)
        LoginSite.PostBack(Statements, lsPage, "lnkPrint", lcSession)
        Dim lsPdf As String = Pdf(lcSession)
        Assert.Contains("({TransactionTable.ClientID} IN {?PARAM1})", lsPdf)
        Assert.Contains("Parameter - PARAM1: RCSC2", lsPdf)
    End Sub

    ' A custom statement comes from the template grid; without one, and with a date that is not
    ' one, the page says so.
    <Fact>
    Public Sub StatementsPrintAPickedTemplateAndRefuseMissingInput()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        lsPage = LoginSite.PostBack(Statements, lsPage, "StatementType", lcSession, "StatementType=optCustomStat")
        Assert.Contains("Please select a report and then click Print", LoginSite.PostBack(Statements, lsPage, "lnkPrint", lcSession))
        lsPage = LoginSite.PostBack(Statements, lsPage, "", lcSession, "imgbtnStatementTypes.x=2", "imgbtnStatementTypes.y=2")
        Dim lsSelect As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridStatementTypes\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select</a></td><td>Client Statement - Full Detail<").Groups(1).Value
        lsPage = LoginSite.PostBack(Statements, lsPage, lsSelect, lcSession)
        Assert.Contains("value=""Client Statement - Full Detail""", lsPage)
        LoginSite.PostBack(Statements, lsPage, "lnkPrint", lcSession)
        Assert.Contains("Report - Name: Statement(detail)", Pdf(lcSession))

        lsPage = LoginSite.GetPage(Statements, lcSession)
        lsPage = LoginSite.PostBack(Statements, lsPage, "InvoiceDateFilters", lcSession, "InvoiceDateFilters=As Of")
        Assert.Contains("Please enter a valid date", LoginSite.PostBack(Statements, lsPage, "lnkPrint", lcSession, "cmbStatDate=31/31/2026"))
    End Sub

    ' The template browser (FolderList from Statements) lists Reports' folders by name, a folder's
    ' reports on expanding it, and hands the picked one back relative to Reports.
    <Fact>
    Public Sub TheTemplateBrowserListsAndHandsBackAReport()
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", "")
        Dim lsPath As String = "ReportCenter/FolderList.aspx?frm=Statements&txtBox=cmbTemplates&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False"
        Dim lsPage As String = LoginSite.GetPage(lsPath, lcSession)
        Dim lmBilling As Match = Regex.Match(lsPage, "__doPostBack\(&#39;tv&#39;,&#39;sel\|([0-9_]+)&#39;\)"">Billing</a>")
        Assert.True(lmBilling.Success, lsPage)
        Dim lsNode As String = lmBilling.Groups(1).Value
        Dim lsFiles As String = LoginSite.PostBack(lsPath, lsPage, "", lcSession, "__CALLBACKID=tv", "__CALLBACKPARAM=" & lsNode & "|Billing||||")
        Dim lsDetail As String = Regex.Match(lsFiles, "sel\|([0-9_]+)&#39;\)""[^>]*>Statement\(detail\)\.rpt<").Groups(1).Value
        Dim lsPicked As String = LoginSite.PostBack(lsPath, lsPage, "tv", lcSession, "__EVENTARGUMENT=sel|" & lsDetail, "tv_PopulatedStates=|" & lsNode & "|")
        Assert.Contains("updateWin('Billing\\Statement(detail).rpt','cmbTemplates')", lsPicked)
    End Sub

    ' Each client's statement opens an e-mail form addressed to the client; the form sends it with
    ' the PDF and a file attached through the upload page, to the mail server the settings name;
    ' a file named from outside the folder the upload page saves into (a report layout) is not attached.
    <Fact>
    Public Sub StatementsAreMailedToTheClientWithAnAttachment()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        Using lsSink As New SmtpSink()
            For Each lsSetting As String() In {({"SMTPOUTGOINGMAILSERVER", "127.0.0.1"}), ({"SMTPPORTNO", lsSink.Port.ToString()}), ({"SMTPDELIVERYMETHOD", "1"}), ({"SMTPUSESSL", "0"}), ({"SMTP_EMAIL_FROM", "rcs@example.com"})}
                LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES (@p0, @p1)", lsSetting)
            Next
            Try
                lsPage = LoginSite.PostBack(Statements, LoginSite.SelectClient(lsPage, lcSession, "RCSC1"), "lnkClient", lcSession)
                Dim lsForm As String = "ReportCenter/ReportCenter/" & WebUtility.HtmlDecode(Regex.Match(lsPage, "window.open\('(frmGlobalEmail.aspx[^']*EmailTo=one%40rcs.example[^']*)'").Groups(1).Value)
                lsPage = LoginSite.GetPage(lsForm, lcSession)
                Assert.Contains("value=""one@rcs.example""", lsPage)

                Dim lsUpload As String = LoginSite.GetPage("ReportCenter/FileAttach/UploadFile.aspx?ID=&Type=EMAIL", lcSession)
                Dim lsBoundary As String = Guid.NewGuid().ToString("N")
                Dim lsBody As New Text.StringBuilder
                For Each lmHidden As Match In Regex.Matches(lsUpload, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
                    lsBody.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & lmHidden.Groups(1).Value & """" & vbCrLf & vbCrLf & WebUtility.HtmlDecode(lmHidden.Groups(2).Value) & vbCrLf)
                Next
                lsBody.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""cmdAttach""" & vbCrLf & vbCrLf & "Attach" & vbCrLf)
                lsBody.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""myFile""; filename=""rcsterms.txt""" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "Due in 30 days." & vbCrLf & "--" & lsBoundary & "--" & vbCrLf)
                Dim lsUploaded As String = Send(SiteUrl() & "ReportCenter/FileAttach/UploadFile.aspx?ID=&Type=EMAIL", lcSession, SiteUrl() & lsForm,
                                                Text.Encoding.UTF8.GetBytes(lsBody.ToString()), "multipart/form-data; boundary=" & lsBoundary)
                Dim lsTemp As String = Regex.Match(lsUploaded, "getElementById\('AttachmentTempName'\)\.value='([^']*)'").Groups(1).Value.Replace("\/", "/")
                Dim lsName As String = lsTemp.Substring(lsTemp.LastIndexOf("%2F") + 3)
                Assert.StartsWith("rcsterms", lsName)
                lsPage = LoginSite.PostBack(lsForm, lsPage, "", lcSession, "AttachmentTempName=" & IO.Path.Combine(LoginSite.Site, "Reports", "Billing", "Statement(detail).rpt").Replace("/", "%2F"))
                lsPage = LoginSite.PostBack(lsForm, lsPage, "", lcSession, "AttachmentTempName=" & lsTemp)
                LoginSite.PostBack(lsForm, lsPage, "lnkSend", lcSession, "txtMessage=Your statement")

                Dim lsMail As String = lsSink.Mail()
                Assert.Contains("RCPT TO:<one@rcs.example>", lsMail)
                Assert.Contains("Subject: Statement for RCSC1", lsMail)
                Assert.Contains("Statement(by client).pdf", lsMail)
                Assert.Contains(lsName, lsMail)
                Assert.DoesNotContain("Statement(detail).rpt", lsMail)
                IO.File.Delete(lsTemp.Replace("%2F", "/"))
            Finally
                LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName LIKE 'SMTP%'")
            End Try
        End Using
    End Sub

    ' A report found by name is memorized with its query, reopens from the memorized tree with
    ' it, refuses a second report of the same name, and is deleted from the tree.
    <Fact>
    Public Sub AReportIsMemorizedReopenedAndDeleted()
        LoginSite.Execute("DELETE FROM Query WHERE QueryName = 'RCS memorized'")
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("ReportCenter", lsPage)
        lsPage = LoginSite.PostBack(Reports, lsPage, "", lcSession, "txtFind=Rcs Projects.rpt", "HiddenFind=Rcs Projects")
        lsPage = LoginSite.PostBack(Reports, lsPage, "lnkMemorize", lcSession)
        lsPage = LoginSite.PostBack(Reports, lsPage, "lnkMemorizeOk", lcSession, "txtMemorizeReportName=RCS memorized", "txtQuery={Project.ProjectID} = 'RCSP1'")
        Assert.Equal("{Project.ProjectID} = 'RCSP1'", LoginSite.Scalar("SELECT QueryString FROM Query WHERE QueryName = 'RCS memorized'"))
        lsPage = LoginSite.PostBack(Reports, lsPage, "lnkMemorize", lcSession)
        Assert.Contains("You have attempted to use an existing name", LoginSite.PostBack(Reports, lsPage, "lnkMemorizeOk", lcSession, "txtMemorizeReportName=RCS memorized"))

        lsPage = LoginSite.GetPage(Reports, lcSession)
        Dim lsNode As String = Regex.Match(lsPage, "__doPostBack\(&#39;tvMemorized&#39;,&#39;(sel\|[0-9_]+)&#39;\)"">RCS memorized<").Groups(1).Value
        lsPage = LoginSite.PostBack(Reports, lsPage, "tvMemorized", lcSession, "__EVENTARGUMENT=" & lsNode, "txtpnl=2")
        Assert.Contains("value=""{Project.ProjectID} = &#39;RCSP1&#39;""", lsPage)
        LoginSite.PostBack(Reports, lsPage, "lnkDelete", lcSession, "txtpnl=2")
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM Query WHERE QueryName = 'RCS memorized'"))
    End Sub

    ' The favorite link adds the found report to the user's favorites; picked from the favorites
    ' tree, the same link takes it out again.
    <Fact>
    Public Sub AReportIsAddedToAndTakenFromTheFavorites()
        LoginSite.Execute("DELETE FROM MyReports WHERE ReportID = @p0", ReportID)
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("ReportCenter", lsPage)
        lsPage = LoginSite.PostBack(Reports, lsPage, "", lcSession, "txtFind=Rcs Projects.rpt", "HiddenFind=Rcs Projects")
        LoginSite.PostBack(Reports, lsPage, "lnkFavorite", lcSession)
        Assert.Equal("1", LoginSite.Scalar("SELECT COUNT(*) FROM MyReports WHERE ReportID = @p0 AND EmployeeID = 'SUPERVISOR'", ReportID))

        lsPage = LoginSite.GetPage(Reports, lcSession)
        Dim lsGroup As String = Regex.Match(lsPage, "TreeView_ToggleExpand \(&#39;tvFavorites&#39;,&#39;([0-9_]+)&#39;,&#39;RcsGroup&#39;").Groups(1).Value
        Dim lsReports As String = LoginSite.PostBack(Reports, lsPage, "", lcSession, "__CALLBACKID=tvFavorites", "__CALLBACKPARAM=" & lsGroup & "|RcsGroup||||")
        Dim lsReport As String = Regex.Match(lsReports, "(sel\|[0-9_]+)&#39;\)""[^>]*>Rcs Projects<").Groups(1).Value
        lsPage = LoginSite.PostBack(Reports, lsPage, "tvFavorites", lcSession, "__EVENTARGUMENT=" & lsReport, "tvFavorites_PopulatedStates=|" & lsGroup & "|", "txtpnl=3")
        Assert.Contains("Remove report from Favorite list", lsPage)
        LoginSite.PostBack(Reports, lsPage, "lnkFavorite", lcSession, "txtpnl=3")
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM MyReports WHERE ReportID = @p0", ReportID))
    End Sub

    ' The default view lists the system reports' groups (the master data's ReportList, which the
    ' company file that start.sh makes takes too), a group's reports on expanding it, and View
    ' Report opens the picked one in the viewer, which shows it again on its Next page.
    <Fact>
    Public Sub TheDefaultViewListsTheSystemReportsAndViewsOne()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("ReportCenter", lsPage)
        Dim lmGroup As Match = Regex.Match(lsPage, "TreeView_ToggleExpand \(&#39;tv&#39;,&#39;([0-9_]+)&#39;,&#39;Client&#39;")
        Assert.True(lmGroup.Success, lsPage)
        Dim lsGroup As String = lmGroup.Groups(1).Value
        Dim lsReports As String = LoginSite.PostBack(Reports, lsPage, "", lcSession, "__CALLBACKID=tv", "__CALLBACKPARAM=" & lsGroup & "|Client||||")
        Dim lsReport As String = Regex.Match(lsReports, "(sel\|[0-9_]+)&#39;\)""[^>]*>Client List<").Groups(1).Value
        lsPage = LoginSite.PostBack(Reports, lsPage, "tv", lcSession, "__EVENTARGUMENT=" & lsReport, "tv_PopulatedStates=|" & lsGroup & "|")
        LoginSite.PostBack(Reports, lsPage, "lnkViewReport", lcSession)
        Dim lsView As String = LoginSite.GetPage("ReportCenter/ReportCenter/Report_View.aspx", lcSession)
        Assert.Contains("<td>Report</td><td>Name</td><td>Client List</td>", lsView)
        ' The viewer's page buttons post back, and the page links the report again (fp_ReLinkReport).
        Assert.Contains("<td>Report</td><td>Name</td><td>Client List</td>", LoginSite.PostBack("ReportCenter/ReportCenter/Report_View.aspx", lsView, "lnknext", lcSession))
    End Sub

    ' MeldaZa (BQAccounting) through WebSuite: a vendor bill saved with an expense line on the
    ' vendor bill page is posted to accounts payable by InsertVBIntoAPTables: the AP account is
    ' credited and the expense account debited with the line's amount.
    <Fact>
    Public Sub AVendorBillSavedOnItsPageIsPostedToAccountsPayable()
        For Each lsSQL As String In {"DELETE FROM APTransactionDetails WHERE Ref = 'RCS-B1'", "DELETE FROM ExpenseLog WHERE EmployeeID = 'RCSVEN'", "DELETE FROM VendorBill WHERE BillNumber = 'RCS-B1'"}
            LoginSite.Execute(lsSQL)
        Next
        Dim lcSession As CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Const lsBills As String = "VendorBills/frmVendorBills.aspx"
        Dim lsDate As String = Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        Dim lsPage As String = LoginSite.GetPage(lsBills, lcSession)
        lsPage = LoginSite.PostBack(lsBills, lsPage, "lnkNew", lcSession)
        lsPage = LoginSite.PostBack(lsBills, lsPage, "lnkSave", lcSession, "txtVendorID=RCSVEN", "txtBillNo=RCS-B1", "txtDate=" & lsDate)
        lsPage = LoginSite.PostBack(lsBills, lsPage, "txtProj", lcSession, "txtProj=RCSP1")
        lsPage = LoginSite.PostBack(lsBills, lsPage, "txtActivity", lcSession, "txtActivity=RCSEXP")
        LoginSite.PostBack(lsBills, lsPage, "lnkSave", lcSession, "txtUnits=10", "txtrate=5")
        Assert.Equal("10|5.0", LoginSite.Scalar("SELECT ELUnits || '|' || ELCost FROM ExpenseLog WHERE EmployeeID = 'RCSVEN' AND ExpID = 'RCSEXP'"))
        Assert.Equal("20000|50.0", LoginSite.Scalar("SELECT CreditAccountID || '|' || CreditAmount FROM APTransactionDetails WHERE Ref = 'RCS-B1' AND TransactionType = 20"))
        Assert.Equal("60001|50.0", LoginSite.Scalar("SELECT DebitAccountID || '|' || DebitAmount FROM APTransactionDetails WHERE Ref = 'RCS-B1' AND TransactionType = 6"))
    End Sub

End Class

' A mail server on a free port of this machine that takes one message and keeps what was sent.
Public Class SmtpSink
    Implements IDisposable

    Private ReadOnly mlListener As New Sockets.TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly mtSession As Threading.Tasks.Task(Of String)

    Public Sub New()
        mlListener.Start()
        mtSession = Threading.Tasks.Task.Run(Function() fs_Session())
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(mlListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ' The commands and the message, once the client has quit (or after 60 s).
    Public Function Mail() As String
        Assert.True(mtSession.Wait(60000), "no mail came")
        Return mtSession.Result
    End Function

    Private Function fs_Session() As String
        Dim lsLog As New Text.StringBuilder
        Using lcClient As Sockets.TcpClient = mlListener.AcceptTcpClient()
            Dim lsStream As Sockets.NetworkStream = lcClient.GetStream()
            Dim lrReader As New IO.StreamReader(lsStream, Text.Encoding.ASCII)
            Dim lwWriter As New IO.StreamWriter(lsStream, Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            lwWriter.WriteLine("220 sink")
            Dim lsLine As String = lrReader.ReadLine()
            Do While lsLine IsNot Nothing
                lsLog.AppendLine(lsLine)
                Select Case lsLine.Split(" "c)(0).ToUpperInvariant()
                    Case "DATA"
                        lwWriter.WriteLine("354 go on")
                        lsLine = lrReader.ReadLine()
                        Do While lsLine IsNot Nothing AndAlso lsLine <> "."
                            lsLog.AppendLine(lsLine)
                            lsLine = lrReader.ReadLine()
                        Loop
                        lwWriter.WriteLine("250 kept")
                    Case "QUIT"
                        lwWriter.WriteLine("221 bye")
                        Exit Do
                    Case Else
                        lwWriter.WriteLine("250 ok")
                End Select
                lsLine = lrReader.ReadLine()
            Loop
        End Using
        Return lsLog.ToString()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mlListener.Stop()
    End Sub

End Class
