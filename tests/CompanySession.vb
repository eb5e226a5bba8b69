' What the tests that run the program's own code in process stand on: a request context with a
' session, and a company database made from the schema that WebSuite ships, opened the way the
' login opens it (settings file, gf_CreateAccessDatabase, gp_cnGlobal), as the supervisor.
Public MustInherit Class CompanySession
    Implements IDisposable

    Protected ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "co" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly _cn As OleDbConnection

    Protected Sub New(Optional ByVal pUrl As String = "http://localhost/")
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Setting"))
        Dim ctx As New Web.HttpContext(New Web.HttpRequest("", pUrl, ""), New Web.HttpResponse(New IO.StringWriter))
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(ctx, New Web.SessionState.HttpSessionStateContainer("t",
            New Web.SessionState.SessionStateItemCollection, New Web.HttpStaticObjectsCollection, 20, True,
            Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
        Web.HttpContext.Current = ctx
        Dim ini As String = _dir & "\Setting\BQWEBIS2015.ini"
        ctx.Session("gs_SettingPath") = ini
        IO.File.Copy(IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "004_WebSuite", "site", "App_Data", "schema.sql"), IO.Path.Combine(_dir, "schema.sql"))
        Dim db As String = _dir & "\Company.mdb"
        Assert.Equal(0, WebSuite.TimeLockRegLic.gf_CreateAccessDatabase("BQ2015", db, Space(100), _dir))
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", db, ini)
        WebSuite.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ProdCode", WebSuite.DoEncrypt("WS2015E"), ini)
        WebSuite.mdlGDataAccess.gp_cnGlobal()
        _cn = ctx.Session("cnGlobal")
        ctx.Session("gs_DataProvider") = "JET"
        ctx.Session("gs_UserID") = "SUPERVISOR"
    End Sub

    Protected ReadOnly Property Session As Web.SessionState.HttpSessionState
        Get
            Return Web.HttpContext.Current.Session
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        _cn.Close()
        Web.HttpContext.Current = Nothing
        IO.Directory.Delete(_dir, True)
    End Sub

    ' Each statement must change a row.
    Protected Sub Run(ByVal ParamArray sql() As String)
        For Each s As String In sql
            Assert.True(WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, s) > 0, s)
        Next
    End Sub

    Protected Function Scalar(ByVal sql As String) As String
        Return WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar(sql, _cn)
    End Function

    Protected Shared Sub SetControl(ByVal page As Object, ByVal name As String, ByVal control As Web.UI.Control)
        page.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, control)
    End Sub

    ' The page reads the web configuration when it is made; outside a request it reads the host's,
    ' so it is made before the request context is put back.
    Protected Shared Function NewPage(Of T As New)() As T
        Dim ctx As Web.HttpContext = Web.HttpContext.Current
        Web.HttpContext.Current = Nothing
        Dim page As New T
        Web.HttpContext.Current = ctx
        Return page
    End Function

End Class
