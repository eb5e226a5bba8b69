' Data jobs of WebSuite's own modules on Mono: the settings file through kernel32's INI calls
' (stubs/native), the company database made from the schema file and opened by gp_cnGlobal from
' those settings, and mdlGDataAccess's paging, scalar and keyed delete on it.
Public Class DataAccessWebSuiteTests
    Implements IDisposable

    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ws" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _ini As String

    Public Sub New()
        IO.Directory.CreateDirectory(_dir)
        _ini = _dir & "\Setting\BQWEBIS2015.ini"
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Setting"))
        Dim ctx As New Web.HttpContext(New Web.HttpRequest("", "http://localhost/", ""), New Web.HttpResponse(New IO.StringWriter))
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(ctx, New Web.SessionState.HttpSessionStateContainer("t",
            New Web.SessionState.SessionStateItemCollection, New Web.HttpStaticObjectsCollection, 20, True,
            Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
        Web.HttpContext.Current = ctx
        ctx.Session("gs_SettingPath") = _ini
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Web.HttpContext.Current = Nothing
        IO.Directory.Delete(_dir, True)
    End Sub

    ''' <summary>A company file from a small schema, opened through the settings file.</summary>
    Private Function OpenCompany(ByVal schema As String) As OleDbConnection
        IO.File.WriteAllText(IO.Path.Combine(_dir, "schema.sql"), schema)
        Dim ls_DBName As String = _dir & "\Data\Company.mdb"
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Data"))
        Assert.Equal(0, WebSuite.TimeLockRegLic.gf_CreateAccessDatabase("BQ2015", ls_DBName, Space(100), _dir))
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ProdCode", WebSuite.DoEncrypt("WS2015E"), _ini)
        WebSuite.mdlGDataAccess.gp_cnGlobal()
        Return Web.HttpContext.Current.Session("cnGlobal")
    End Function

    <Fact>
    Public Sub SettingsAreWrittenAndReadBackThroughTheIniFile()
        Assert.NotEqual(0, WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", "C:\Data\Co.mdb", _ini))
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", _ini)
        Assert.Equal("SQL", WebSuite.TimeLockRegLic.ff_GetSettings("appsettings", "DataProvider", _ini))
        Assert.Equal("C:\Data\Co.mdb", WebSuite.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", _ini))
        Assert.Equal("", WebSuite.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", _ini))
        Assert.Equal("", WebSuite.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", _dir & "\none.ini"))
    End Sub

    <Fact>
    Public Sub RegistrationKeyIsRefused()
        Assert.False(WebSuite.TimeLockRegLic.gf_IsRegKeyOK("KEY", "Company", "WS2015E", "2015V160"))
    End Sub

    <Fact>
    Public Sub CompanyDatabaseFromTheSchemaOpensFromTheSettings()
        Dim cn = OpenCompany("CREATE TABLE Miscellaneous (VersionNum TEXT); INSERT INTO Miscellaneous VALUES ('16.00');")
        Assert.Equal(ConnectionState.Open, cn.State)
        Assert.Equal("16.00", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT VersionNum FROM Miscellaneous", cn))
    End Sub

    <Fact>
    Public Sub GetDataTableReturnsTheRequestedPage()
        Dim cn = OpenCompany("CREATE TABLE Client (ClientID TEXT); INSERT INTO Client VALUES ('A'),('B'),('C'),('D'),('E');")
        Dim dt = WebSuite.mdlGDataAccess.gf_GetDataTable(cn, "SELECT ClientID FROM Client ORDER BY ClientID", 1, 2, 0)
        Assert.Equal({"C", "D"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ClientID"))))
        dt = WebSuite.mdlGDataAccess.gf_GetDataTable(cn, "SELECT TOP 4 ClientID FROM Client ORDER BY ClientID DESC", 0, 1, 3, True)
        Assert.Equal({"E", "D", "C"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ClientID"))))
    End Sub

    <Fact>
    Public Sub ScalarOfNoRowsIsEmptyOrZero()
        Dim cn = OpenCompany("CREATE TABLE Client (ClientID TEXT, Rate DOUBLE);")
        Assert.Equal(String.Empty, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ClientID FROM Client", cn))
        Assert.Equal(0.0, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Max(Rate) FROM Client", cn, "Double"))
    End Sub

    <Fact>
    Public Sub DeleteRecordByGuidRemovesOnlyThatRow()
        Dim keep = Guid.NewGuid(), gone = Guid.NewGuid()
        Dim cn = OpenCompany("CREATE TABLE TimeEntry (TEID GUID, TEMemo TEXT);")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(cn, "INSERT INTO TimeEntry VALUES ({guid {" & keep.ToString() & "}}, 'k')")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(cn, "INSERT INTO TimeEntry VALUES ({guid {" & gone.ToString() & "}}, 'g')")
        Assert.Equal(0S, WebSuite.mdlGDataAccess.gf_DeleteRecord(gone.ToString(), "GUID", "TEID", "TimeEntry", "JET", cn))
        Assert.Equal("k", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT TEMemo FROM TimeEntry", cn))
        Assert.Equal(1.0, WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Count(*) FROM TimeEntry", cn, "Int"))
    End Sub

End Class
