' The administration site through the running site (./start.sh serves it at /Admin/): company file
' options and the new company database, posted as a browser does. Each test names its own WebSuite
' folder in ReturnPath, so the settings file it writes is <that folder>\Setting\BQWEBIS2015.ini;
' only the test of the new JET database names the served WebSuite folder, and puts its file back after.
Public Class AdminTests
    Implements IClassFixture(Of AdminSite), IDisposable

    Private ReadOnly Site As AdminSite
    Private ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "admin-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal pSite As AdminSite)
        Site = pSite
        IO.Directory.CreateDirectory(IO.Path.Combine(Dir, "Setting"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Dir, True)
    End Sub

    Private Function Settings(ByVal psKey As String) As String
        For Each lsLine As String In IO.File.ReadAllLines(IO.Path.Combine(Dir, "Setting", "BQWEBIS2015.ini"))
            If lsLine.StartsWith(psKey & "=") Then Return lsLine.Substring(psKey.Length + 1)
        Next
        Return Nothing
    End Function

    Private Function Win(ByVal psName As String) As String
        Return IO.Path.Combine(Dir, psName).Replace("/", "\")
    End Function

    ' Company file options, an existing company file: fp_checkValidDB passes it and the settings
    ' file that WebSuite reads names it; the page then sends the browser to WebSuite's login.
    <Fact>
    Public Sub OpenAnExistingCompanyFile()
        IO.File.Copy(IO.Path.Combine(Site.Root, "002_WebSuiteAdmin", "site", "Setting", "Sample_Datafile2015.mdb"), IO.Path.Combine(Dir, "Old.mdb"))
        Dim page As String = Site.CompanyFile(Dir, "0", "radStandard", "txtDatabaseName=" & Win("Old.mdb"), "txtFileAttachment=" & Win("files\"), "txtLogPath=" & Win("log\"))
        Assert.Equal(Win("Old.mdb"), Settings("DBName"))
        Assert.Equal("JET", Settings("DataProvider"))
        Assert.Contains("txtPW", page)
    End Sub

    ' The page's own messages: no file name, a file that isn't there, a file of another version.
    <Fact>
    Public Sub EmptyOrInvalidEntryShowsThePagesMessage()
        Assert.Contains("Please provide your company data file name.", Site.CompanyFile(Dir, "0", "radStandard", "txtDatabaseName="))
        Assert.Contains("does not exists", Site.CompanyFile(Dir, "0", "radStandard", "txtDatabaseName=" & Win("None.mdb")))
        IO.File.Copy(IO.Path.Combine(Site.Root, "002_WebSuiteAdmin", "site", "Setting", "Sample_Datafile2015.mdb"), IO.Path.Combine(Dir, "V15.mdb"))
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(Dir, "V15.mdb"))
            cn.Open()
            Using cmd As Mono.Data.Sqlite.SqliteCommand = cn.CreateCommand()
                cmd.CommandText = "UPDATE Miscellaneous SET VersionNum = '15.00';"
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Assert.Contains("needs to be updated", Site.CompanyFile(Dir, "0", "radStandard", "txtDatabaseName=" & Win("V15.mdb")))
        Assert.Null(Settings("DBName"))
    End Sub

    ' A new JET company database, made from the schema by the BQNewDB stand-in, is the one that
    ' WebSuite's login then opens: the login shows its company name.
    <Fact>
    Public Sub NewJetDatabaseIsTheOneWebSuiteOpens()
        Dim lsWebSuite As String = TestSite.WebSuite
        Dim lsIni As String = IO.Path.Combine(lsWebSuite, "Setting", "BQWEBIS2015.ini")
        Dim lbIni As Byte() = IO.File.ReadAllBytes(lsIni)
        Try
            Dim page As String = Site.CompanyFile(lsWebSuite, "1", "radStandard", "txtCompanyName=Admin Test Co", "txtDatabaseName=" & Win("data\New.mdb"),
                "txtFileAttachment=" & Win("files\"), "txtLogPath=" & Win("log\"), "txtReportsLocation=" & Win(""), "txtInvoicesLocation=" & Win(""))
            Assert.True(IO.File.Exists(IO.Path.Combine(Dir, "data", "New.mdb")))
            Assert.Contains("Your data file was created successfully", page)
            Assert.Contains("Admin Test Co", page)
        Finally
            IO.File.WriteAllBytes(lsIni, lbIni)
        End Try
    End Sub

    ' A new SQL Server database: the stand-in refuses (no SQL Server here) and the page says so.
    <Fact>
    Public Sub NewSqlDatabaseShowsTheRefusal()
        Dim page As String = Site.CompanyFile(Dir, "1", "radSQL", "txtCompanyName=Co", "txtSQLServerName=db", "txtDatabaseName=Co", "txtSQLUserID=sa", "txtSQLPassword=pw", "chkSQLDB=on")
        Assert.Contains("An error occurred while creating data base ( No SQL Server", page)
        Assert.Null(Settings("DataProvider"))
    End Sub

End Class

' Starts the tests' own site (TestSite) at the first request and stops it when done.
Public Class AdminSite
    Implements IDisposable

    Public ReadOnly Root As String = TestSite.Root
    Private ReadOnly msBaseUrl As New Lazy(Of String)(AddressOf fs_StartSite)
    Private mtSite As TestSite

    ' Opens the options page as WebSuite's link does (ReturnPath = psWebSuite), picks an option
    ' (0 open, 1 new) and a provider, then posts the database page with the given fields.
    Public Function CompanyFile(ByVal psWebSuite As String, ByVal psOption As String, ByVal psProvider As String, ByVal ParamArray pFields As String()) As String
        Dim lcCookies As New System.Net.CookieContainer
        Dim lsAdmin As String = msBaseUrl.Value & "Admin/"
        fs_Request(lsAdmin & "frmStartupOptions.aspx?ReturnURL=" & msBaseUrl.Value & "default.aspx&ReturnPath=" & psWebSuite, Nothing, lcCookies)
        Dim lsPage As String = fs_Request(lsAdmin & "frmStartupOptions.aspx", Nothing, lcCookies)
        lsPage = fs_Request(lsAdmin & "frmStartupOptions.aspx", fs_Form(lsPage, "__EVENTTARGET=cmdOK", "radCompanyFileOptions=" & psOption, "DataProvider=" & psProvider), lcCookies)
        Dim lsAction As String = System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Match(lsPage, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Dim lsFields As New List(Of String)(pFields)
        lsFields.Add("cmdOK=OK")
        Return fs_Request(lsAdmin & lsAction, fs_Form(lsPage, lsFields.ToArray()), lcCookies)
    End Function

    ' The given fields and the page's other hidden fields, url-encoded.
    Private Function fs_Form(ByVal psPage As String, ByVal ParamArray pFields As String()) As String
        Dim lsForm As New List(Of String)(pFields)
        For Each lmInput As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(psPage, "<input[^>]*type=""hidden""[^>]*>")
            Dim lsName As String = System.Text.RegularExpressions.Regex.Match(lmInput.Value, "name=""([^""]*)""").Groups(1).Value
            If Not lsForm.Exists(Function(f) f.StartsWith(lsName & "=")) Then
                lsForm.Add(lsName & "=" & System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Match(lmInput.Value, "value=""([^""]*)""").Groups(1).Value))
            End If
        Next
        For i As Integer = 0 To lsForm.Count - 1
            Dim n As Integer = lsForm(i).IndexOf("=")
            lsForm(i) = Uri.EscapeDataString(lsForm(i).Substring(0, n)) & "=" & Uri.EscapeDataString(lsForm(i).Substring(n + 1))
        Next
        Return String.Join("&", lsForm)
    End Function

    ' The body of the response (redirects followed), an error page's too.
    Private Function fs_Request(ByVal psUrl As String, ByVal psForm As String, ByVal pcCookies As System.Net.CookieContainer) As String
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(psUrl)
        lrRequest.CookieContainer = pcCookies
        lrRequest.Timeout = 180000
        If psForm IsNot Nothing Then
            lrRequest.Method = "POST"
            lrRequest.ContentType = "application/x-www-form-urlencoded"
            Dim lbBody As Byte() = System.Text.Encoding.UTF8.GetBytes(psForm)
            Using lsBody As IO.Stream = lrRequest.GetRequestStream()
                lsBody.Write(lbBody, 0, lbBody.Length)
            End Using
        End If
        Dim lrResponse As System.Net.WebResponse
        Try
            lrResponse = lrRequest.GetResponse()
        Catch ex As System.Net.WebException When ex.Response IsNot Nothing
            lrResponse = ex.Response
        End Try
        Using lrReader As New IO.StreamReader(lrResponse.GetResponseStream())
            Return lrReader.ReadToEnd()
        End Using
    End Function

    Private Function fs_StartSite() As String
        mtSite = New TestSite()
        Return mtSite.BaseUrl
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mtSite IsNot Nothing Then mtSite.Dispose()
    End Sub

End Class
