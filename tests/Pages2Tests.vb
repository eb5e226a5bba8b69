' Jobs of WebSuite's E..N pages, run in process on a company database made from the schema that
' ships with WebSuite: the page's controls stand as they would after a postback, and its own
' handler runs against the session's connection.
Public Class Pages2Tests
    Implements IDisposable

    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "p2" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _cn As OleDbConnection

    Public Sub New()
        IO.Directory.CreateDirectory(IO.Path.Combine(_dir, "Setting"))
        Dim ctx As New Web.HttpContext(New Web.HttpRequest("", "http://localhost/", ""), New Web.HttpResponse(New IO.StringWriter))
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

    Public Sub Dispose() Implements IDisposable.Dispose
        _cn.Close()
        Web.HttpContext.Current = Nothing
        IO.Directory.Delete(_dir, True)
    End Sub

    Private Function Scalar(ByVal sql As String) As String
        Return WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar(sql, _cn)
    End Function

    Private Sub Exec(ByVal sql As String)
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, sql)
    End Sub

    ' The page reads the web configuration when it is made; outside a request it reads the host's,
    ' so it is made before the request context is put back.
    Private Shared Function NewPage(Of T As New)() As T
        Dim ctx As Web.HttpContext = Web.HttpContext.Current
        Web.HttpContext.Current = Nothing
        Dim page As New T
        Web.HttpContext.Current = ctx
        Return page
    End Function

    Private Shared Sub SetText(ByVal page As Object, ByVal name As String, ByVal text As String)
        page.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, New Web.UI.WebControls.TextBox With {.Text = text})
    End Sub

    Private Shared Sub Click(ByVal page As Object, ByVal handler As String)
        page.GetType().GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(page, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>EmployeeClone: Save makes the new employee from the chosen one.</summary>
    Private Sub CloneEmployee(ByVal fromID As String, ByVal toID As String)
        Web.HttpContext.Current.Session("AllowAddNew_Emp") = True
        Dim page As WebSuite.EmployeeClone = NewPage(Of WebSuite.EmployeeClone)()
        SetText(page, "txtEmpClone", fromID)
        SetText(page, "txtCloneID", toID)
        Click(page, "lnkSave_Click1")
    End Sub

    <Fact>
    Public Sub EmployeeCloneCopiesTheEmployeeAndGivesTheCloneItsOwnCustomSecurityHeader()
        Exec("INSERT INTO Employee (EmployeeID, LoginID, EmpLName, EmpNSS) VALUES ('E1', 'E1', 'Smith', 'Custom')")
        Exec("INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('E1', 0, '" & WebSuite.DoEncrypt("E1") & "|1|0|1')")
        CloneEmployee("E1", "E2")
        Assert.Equal("Smith", Scalar("SELECT EmpLName FROM Employee WHERE EmployeeID = 'E2'"))
        Dim header As String = Scalar("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'E2' AND ModuleID = 0")
        Assert.Equal("E2", WebSuite.DoDecrypt(header.Substring(0, header.IndexOf("|"))))
        Assert.Equal("|1|0|1", header.Substring(header.IndexOf("|")))
    End Sub

    <Fact>
    Public Sub EmployeeCloneRefusesAnIDAlreadyInUse()
        Exec("INSERT INTO Employee (EmployeeID, LoginID, EmpLName) VALUES ('E1', 'E1', 'Smith'), ('E2', 'E2', 'Jones')")
        CloneEmployee("E1", "E2")
        Assert.Equal("Jones", Scalar("SELECT EmpLName FROM Employee WHERE EmployeeID = 'E2'"))
    End Sub

End Class
