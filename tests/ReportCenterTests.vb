' The Report Center through the running site (issue 9). WebSuite hands the company over in the
' ReportCenterConfigInfo of the landing URL, built here as gf_BuildReportCenterLandingPageURL
' builds it, with the program's own mdlEncryption.
Public Class ReportCenterTests
    Implements IClassFixture(Of ReportCenterSite)

    Private ReadOnly Site As ReportCenterSite

    Public Sub New(ByVal pSite As ReportCenterSite)
        Site = pSite
    End Sub

    <Fact>
    Public Sub TheHandOverOpensTheReportList()
        Dim lrResponse As System.Net.HttpWebResponse = Site.GetResponse("ReportCenter.ashx?LoadApp=ReportCenter&ReportCenterConfigInfo=" & Site.ConfigInfo("supervisor"))
        Assert.Equal(System.Net.HttpStatusCode.Found, lrResponse.StatusCode)
        Assert.EndsWith("/ReportCenter/ReportCenter/MoreReports.aspx", lrResponse.Headers("Location"))
    End Sub

    <Fact>
    Public Sub AHandOverWithoutItsConfigIsRefused()
        Dim lrResponse As System.Net.HttpWebResponse = Site.GetResponse("ReportCenter.ashx?LoadApp=ReportCenter")
        Using lrReader As New System.IO.StreamReader(lrResponse.GetResponseStream())
            Assert.Contains("Report Center Application needs calling parameter", lrReader.ReadToEnd())
        End Using
    End Sub

End Class

' The Report Center at /ReportCenter/ of the site that ./start.sh runs, started on a free port
' when it does not run yet.
Public Class ReportCenterSite
    Implements IDisposable

    Private ReadOnly msRoot As String
    Private ReadOnly msBaseUrl As String
    Private ReadOnly mbStarted As Boolean

    Public Sub New()
        msRoot = AppDomain.CurrentDomain.BaseDirectory
        Do Until System.IO.File.Exists(System.IO.Path.Combine(msRoot, "start.sh"))
            msRoot = System.IO.Path.GetDirectoryName(msRoot.TrimEnd("/"c))
        Loop
        If fn_Start("bash start.sh status") <> 0 Then
            Dim llListener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
            llListener.Start()
            Dim lsPort As String = CType(llListener.LocalEndpoint, System.Net.IPEndPoint).Port.ToString()
            llListener.Stop()
            If fn_Start("PORT=" & lsPort & " bash start.sh start") <> 0 Then Throw New InvalidOperationException("./start.sh did not start the site: see run/")
            mbStarted = True
        End If
        msBaseUrl = "http://127.0.0.1:" & System.IO.File.ReadAllText(System.IO.Path.Combine(msRoot, "run", "port")).Trim() & "/ReportCenter/"
    End Sub

    ' What WebSuite's session holds for a JET company: its OLE DB connection string and the user.
    Public Function ConfigInfo(ByVal psUserID As String) As String
        Dim lsConnect As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & System.IO.Path.Combine(msRoot, "004_WebSuite", "site", "App_Data", "Company.mdb") & ";Jet OLEDB:Database Password="
        Dim lsConfig As String = "&DataProvider=JET&DBConString=" & fs_Encrypt(lsConnect) & "&IsSecurityOn=False&UserID=" & fs_Encrypt(psUserID) &
            "&UserPassword= " & fs_Encrypt(psUserID) & "&currentCulture=en-US&FileAttachmentPath=" & System.IO.Path.GetTempPath() & "&DBID=&ReportExportsPath="
        Return fs_Encrypt(lsConfig)
    End Function

    Private Function fs_Encrypt(ByVal psText As String) As String
        Return System.Web.HttpUtility.UrlEncode(WebSuite.mdlEncryption.DoEncryptSafeMode(psText))
    End Function

    ' The response as it comes, redirects not followed, an error page's too.
    Public Function GetResponse(ByVal psPath As String) As System.Net.HttpWebResponse
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(msBaseUrl & psPath)
        lrRequest.AllowAutoRedirect = False
        lrRequest.Timeout = 180000
        Try
            Return lrRequest.GetResponse()
        Catch ex As System.Net.WebException When ex.Response IsNot Nothing
            Return ex.Response
        End Try
    End Function

    ' psArgs: the start.sh command, with the variables it reads before it (dotnet test has built).
    Private Function fn_Start(ByVal psArgs As String) As Integer
        Dim lpInfo As New System.Diagnostics.ProcessStartInfo("env", "BUILD=0 " & psArgs) With {.WorkingDirectory = msRoot, .UseShellExecute = False}
        Using lpStart As System.Diagnostics.Process = System.Diagnostics.Process.Start(lpInfo)
            lpStart.WaitForExit()
            Return lpStart.ExitCode
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mbStarted Then fn_Start("bash start.sh stop")
    End Sub

End Class
