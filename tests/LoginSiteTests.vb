' The login through the running site (issue 3): ./start.sh serves WebSuite, and these tests use its
' login page as a browser does: GET the page, post the form back with its hidden fields and cmdOK.
Public Class LoginSiteTests
    Implements IClassFixture(Of LoginSite)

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

End Class

' Uses the site that ./start.sh runs, or starts one on a free port at the first request and stops
' it when the tests of the class are done.
Public Class LoginSite
    Implements IDisposable

    ' What the login page shows when gf_IsLicencedCopy refuses.
    Public Const LicenceRefusalText As String = "Your Evaluation period has expired."

    Private ReadOnly msBaseUrl As New Lazy(Of String)(AddressOf fs_StartSite)
    Private msStartedIn As String = ""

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
    Private Function fs_Request(ByVal psUrl As String, ByVal psForm As String, ByVal pcCookies As System.Net.CookieContainer) As String
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(psUrl)
        lrRequest.CookieContainer = pcCookies
        lrRequest.Timeout = 180000
        If psForm IsNot Nothing Then
            lrRequest.Method = "POST"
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
        Dim lsRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until System.IO.File.Exists(System.IO.Path.Combine(lsRoot, "start.sh"))
            lsRoot = System.IO.Path.GetDirectoryName(lsRoot.TrimEnd("/"c))
        Loop
        Dim lsPortFile As String = System.IO.Path.Combine(lsRoot, "run", "port")
        If fn_RunStart(lsRoot, "status", "") = 0 AndAlso System.IO.File.Exists(lsPortFile) Then
            Return "http://127.0.0.1:" & System.IO.File.ReadAllText(lsPortFile).Trim() & "/"
        End If
        Dim llListener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        llListener.Start()
        Dim lsPort As String = CType(llListener.LocalEndpoint, System.Net.IPEndPoint).Port.ToString()
        llListener.Stop()
        If fn_RunStart(lsRoot, "start", lsPort) <> 0 Then
            Throw New InvalidOperationException("./start.sh did not start the site: see run/")
        End If
        msStartedIn = lsRoot
        Return "http://127.0.0.1:" & lsPort & "/"
    End Function

    Private Function fn_RunStart(ByVal psRoot As String, ByVal psCommand As String, ByVal psPort As String) As Integer
        Dim lpInfo As New System.Diagnostics.ProcessStartInfo("bash", "start.sh " & psCommand)
        lpInfo.WorkingDirectory = psRoot
        lpInfo.UseShellExecute = False
        ' dotnet test has just built the sites.
        lpInfo.EnvironmentVariables("BUILD") = "0"
        If psPort <> "" Then lpInfo.EnvironmentVariables("PORT") = psPort
        Using lpStart As System.Diagnostics.Process = System.Diagnostics.Process.Start(lpInfo)
            lpStart.WaitForExit()
            Return lpStart.ExitCode
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If msStartedIn <> "" Then fn_RunStart(msStartedIn, "stop", "")
    End Sub

End Class
