' Through the running site, behind the login: the Report Center's statements
' and report viewer.
' The rows this file makes have IDs that start with M58F; they are removed after each test.
<Collection("Site")>
Public Class ReportCenterStatementsSiteTests
    Implements IDisposable

    Private Const Statements As String = "ReportCenter/ReportCenter/Statements.aspx"
    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        LoginSite.GetPage("Default.aspx", New CookieContainer())
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, ClientLName, Status, ClientEmail) VALUES ('M58FC1','Fifty Eight Co','Eight','Active','m58f@example.com')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, ClientID, EmployeeID, PreventTEEL) VALUES ('M58FP1','Fifty eight works','Active','M58FC1','SUPERVISOR',0)")
        LoginSite.Execute("INSERT OR REPLACE INTO TransactionTable (TransactionID, ClientID, ProjectID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionJointInv, TransactionManInv) " &
                          "VALUES ('{58F00000-0000-0000-0000-000000000001}','M58FC1','M58FP1','M58F1','2026-11-03',400,0,0,0)")
        Dim lsPath As String = IO.Path.Combine(LoginSite.Site, "Reports", "Billing", "Statement(by client).rpt")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(lsPath))
        If Not IO.File.Exists(lsPath) Then IO.File.WriteAllText(lsPath, "")
    End Sub

    ''' <summary>Send without preview mails each selected client's statement to the client's own
    ''' address (no address was looked up, so nothing was sent).</summary>
    <Fact>
    Public Sub StatementsSentWithoutPreviewReachTheClient()
        Dim lsPage As String = ""
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", lsPage)
        lsPage = LoginSite.SelectClient(lsPage, lcSession, "M58FC1")
        Using lsSink As New SmtpSink()
            For Each lsSetting As String() In {({"SMTPOUTGOINGMAILSERVER", "127.0.0.1"}), ({"SMTPPORTNO", lsSink.Port.ToString()}), ({"SMTPDELIVERYMETHOD", "1"}), ({"SMTPUSESSL", "0"}), ({"SMTP_EMAIL_FROM", "m58f@example.com"})}
                LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES (@p0, @p1)", lsSetting)
            Next
            LoginSite.PostBack(Statements, lsPage, "lnkSWPreview", lcSession)
            Assert.Contains("RCPT TO:<m58f@example.com>", lsSink.Mail())
        End Using
    End Sub

    ''' <summary>The report viewer of a session that holds no report says that the session expired
    ''' when its page buttons post back (it showed a blank viewer and no message).</summary>
    <Fact>
    Public Sub TheViewerOfAnExpiredSessionSaysSo()
        Const lsViewer As String = "ReportCenter/ReportCenter/Report_View.aspx"
        Dim lcSession As CookieContainer = LoginSite.HandOver("Statements", "")
        Assert.Contains("Your session was expired", LoginSite.PostBack(lsViewer, LoginSite.GetPage(lsViewer, lcSession), "lnknext", lcSession))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName LIKE 'SMTP%'")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionID = '{58F00000-0000-0000-0000-000000000001}'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M58FP1'")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'M58FC1'")
    End Sub

End Class
