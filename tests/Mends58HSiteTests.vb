Imports Xunit

' Issue 58 (helper H) through the running site, behind the login: the message alert of a list
' screen and the global settings' time increment. The messages this file makes have IDs that start
' with M58H; they and the time increment setting are removed after each test.
<Collection("Site")>
Public Class Mends58HSiteTests
    Implements IDisposable

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>The client list's alert of unread client messages points to the newest of those,
    ''' not to a newer message of another kind.</summary>
    <Fact>
    Public Sub TheMessageAlertPointsToAMessageOfItsOwnKind()
        LoginSite.Execute("INSERT OR REPLACE INTO MessageTable (MessageID, DeleteStatus, HasLinkedFiles, MessageDate, MessageReaded, MessageFrom, MessageTo, Message, MessageAction) " &
                          "VALUES ('M58HM5', 0, 0, '2099-05-01 10:00:00', 0, 'M58HE', 'SUPERVISOR', 'M58H client note', '5'), ('M58HM9', 0, 0, '2099-05-02 10:00:00', 0, 'M58HE', 'SUPERVISOR', 'M58H review note', '9')")
        Assert.Matches("gf_displayMessageAlert\(\d+,'M58HM5'", LoginSite.GetPage("Client/Client.aspx", mcSession))
    End Sub

    ''' <summary>A time increment stored as a whole number of hours opens as that time, not as an
    ''' empty box.</summary>
    <Fact>
    Public Sub AWholeHourTimeIncrementOpensAsATime()
        LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('FRMTIMECARD_TIMEINCR', '1')")
        Assert.Matches("value=""1:00"" name=""txtMinTIncVal""", LoginSite.GetPage("ApplicationSettings/GlobalSettings.aspx", mcSession))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM MessageTable WHERE MessageFrom = 'M58HE'")
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'FRMTIMECARD_TIMEINCR'")
    End Sub

End Class

' Issue 58 (helper H): WebSuite's data access on a company file of its own, as in
' DataAccessWebSuiteTests.
Public Class Mends58HModuleTests
    Implements IDisposable

    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "m58h" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _ini As String

    Public Sub New()
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Setting"))
        _ini = _dir & "\Setting\BQWEBIS2015.ini"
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

    ''' <summary>Page 400 of 100 rows (a start row above 32767) is read, not lost.</summary>
    <Fact>
    Public Sub APageStartingAboveRow32767IsRead()
        IO.File.WriteAllText(IO.Path.Combine(_dir, "schema.sql"), "CREATE TABLE Client (ClientID INTEGER); " &
            "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 40005) INSERT INTO Client SELECT i FROM n;")
        Dim ls_DBName As String = _dir & "\Data\Company.mdb"
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Data"))
        Assert.Equal(0, WebSuite.TimeLockRegLic.gf_CreateAccessDatabase("BQ2015", ls_DBName, Space(100), _dir))
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, _ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ProdCode", WebSuite.DoEncrypt("WS2015E"), _ini)
        WebSuite.mdlGDataAccess.gp_cnGlobal()
        Dim dt = WebSuite.mdlGDataAccess.gf_GetDataTable(Web.HttpContext.Current.Session("cnGlobal"), "SELECT ClientID FROM Client ORDER BY ClientID", 400, 100, 0)
        Assert.Equal({40001, 40002, 40003, 40004, 40005}, dt.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ClientID"))))
    End Sub

End Class
