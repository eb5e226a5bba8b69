' Through the running site, behind the login: the Report Center's memorized
' reports, its page state and its mail form. The rows this file makes have IDs and names that start with M58G;
' they are removed after each test.
<Collection("Site")>
Public Class ReportCenterReportsAndMailSiteTests
    Implements IDisposable

    Private Const Reports As String = "ReportCenter/ReportCenter/MoreReports.aspx"
    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        LoginSite.GetPage("Default.aspx", New CookieContainer())
    End Sub

    ''' <summary>Deleting a memorized report removes that one query: another user's query of the
    ''' same name stays (the delete matched on the name).</summary>
    <Fact>
    Public Sub DeletingAMemorizedReportKeepsAnotherOfTheSameName()
        LoginSite.Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportGroup, ReportFileName, isSystemReport, Description) " &
                          "VALUES ('{5C580000-0000-4000-8000-0000000000A1}', 'M58G Projects', 'M58GGroup', 'M58G Projects.rpt', 1, 'Projects')")
        ' The page reads each of the filter flags, as a memorized query holds them.
        Dim lsFlags As String = String.Join(", ", From n In Enumerable.Range(1, 8) From k In {"On", "And", "Not"} Select "Q" & n & k)
        For Each lsID As String In {"{5C580000-0000-4000-8000-000000000001}", "{5C580000-0000-4000-8000-000000000002}"}
            LoginSite.Execute("INSERT INTO Query (QueryID, QueryName, QueryReport, QueryString, EmployeeID, ReportID, IsPrivate, IsSystemFilter, MemorizedGroup, IsLegacy, QueryAppend, QSand, QSOn, " & lsFlags & ") " &
                              "VALUES (@p0, 'M58G twin', 'M58G Projects.rpt', '', @p1, '{5C580000-0000-4000-8000-0000000000A1}', 0, 0, '', 0, 0, 0, 0" & String.Concat(Enumerable.Repeat(", 0", 24)) & ")",
                              lsID, If(lsID.EndsWith("1}"), "SUPERVISOR", "M58GOTHER"))
        Next
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("ReportCenter", lsPage)
        Dim lsNode As String = Regex.Match(lsPage, "__doPostBack\(&#39;tvMemorized&#39;,&#39;(sel\|[0-9_]+)&#39;\)"">M58G twin<").Groups(1).Value
        lsPage = LoginSite.PostBack(Reports, lsPage, "tvMemorized", lcSession, "__EVENTARGUMENT=" & lsNode, "txtpnl=2")
        LoginSite.PostBack(Reports, lsPage, "lnkDelete", lcSession, "txtpnl=2")
        Assert.Equal("1", LoginSite.Scalar("SELECT COUNT(*) FROM Query WHERE QueryName = 'M58G twin'"))
    End Sub

    ''' <summary>The Report Center's page state, which keeps the session's connection strings and
    ''' passwords, goes to the browser encrypted: the company file's name can't be read in it. So
    ''' does WebSuite's, which keeps the user's password.</summary>
    <Fact>
    Public Sub TheReportCentersPageStateHidesTheConnectionString()
        Dim lsPage As String = ""
        LoginSite.HandOver("ReportCenter", lsPage)
        Assert.DoesNotContain(".mdb", PageState(lsPage))
        Assert.DoesNotContain("supervisor", PageState(LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=&ProjectLevel=1", LoginSite.LoggedIn("supervisor", "supervisor"))))
    End Sub

    ''' <summary>A client's statement is mailed when the mail settings hold no SSL choice (the
    ''' empty setting's conversion failed every send); before the send, the form's link to the
    ''' exported statement downloads it.</summary>
    <Fact>
    Public Sub AStatementIsMailedWithNoSslSetting()
        Const lsStatements As String = "ReportCenter/ReportCenter/Statements.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, ClientLName, Status, ClientEmail) VALUES ('M58GC', 'M58G Co', 'Fifty', 'Active', 'm58g@example.com')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, ClientID, EmployeeID, PreventTEEL) VALUES ('M58GP', 'M58G Office', 'Active', 'M58GC', 'SUPERVISOR', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO TransactionTable (TransactionID, ClientID, ProjectID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionJointInv, TransactionManInv) " &
                          "VALUES ('{5C580000-0000-4000-8000-0000000000B1}', 'M58GC', 'M58GP', 'M58G1', '2026-11-01', 500, 0, 0, 0)")
        Dim lsLayout As String = IO.Path.Combine(LoginSite.Site, "Reports", "Billing", "Statement(by client).rpt")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(lsLayout))
        If Not IO.File.Exists(lsLayout) Then IO.File.WriteAllText(lsLayout, "")
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        Using lsSink As New SmtpSink()
            For Each lsSetting As String() In {({"SMTPOUTGOINGMAILSERVER", "127.0.0.1"}), ({"SMTPPORTNO", lsSink.Port.ToString()}), ({"SMTPDELIVERYMETHOD", "1"}), ({"SMTP_EMAIL_FROM", "m58g@example.com"})}
                LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES (@p0, @p1)", lsSetting)
            Next
            LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'SMTPUSESSL'")
            Try
                lsPage = LoginSite.PostBack(lsStatements, LoginSite.SelectClient(lsPage, lcSession, "M58GC"), "lnkClient", lcSession)
                Dim lsForm As String = "ReportCenter/ReportCenter/" & WebUtility.HtmlDecode(Regex.Match(lsPage, "window.open\('(frmGlobalEmail.aspx[^']*EmailTo=m58g%40example.com[^']*)'").Groups(1).Value)
                Dim lsFormPage As String = LoginSite.GetPage(lsForm, lcSession)
                Dim lsDownload As String = Regex.Match(WebUtility.HtmlDecode(lsFormPage), "<a download href='https?://[^/']*/([^']*frmGlobalEmail\.aspx\?ExportFile=[^']*)'").Groups(1).Value
                Assert.StartsWith("%PDF", LoginSite.GetPage(lsDownload, lcSession))
                LoginSite.PostBack(lsForm, lsFormPage, "lnkSend", lcSession, "txtMessage=Your statement")
                Assert.Contains("RCPT TO:<m58g@example.com>", lsSink.Mail())
            Finally
                LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName LIKE 'SMTP%'")
            End Try
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionID = '{5C580000-0000-4000-8000-0000000000B1}'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M58GP'")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'M58GC'")
        LoginSite.Execute("DELETE FROM Query WHERE QueryName = 'M58G twin'")
        LoginSite.Execute("DELETE FROM ReportList WHERE ReportID = '{5C580000-0000-4000-8000-0000000000A1}'")
    End Sub

End Class
