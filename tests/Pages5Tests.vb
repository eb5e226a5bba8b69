' Jobs of WebSuite's S..W pages, run in process on a company database made from the schema that
' ships with WebSuite: the page's controls stand as they would after a postback, and its own save
' handler runs against the session's connection.
Public Class Pages5Tests
    Implements IDisposable

    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "p5" & Guid.NewGuid().ToString("N"))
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
        ctx.Session("VNDRCustonLabel") = "Vendor"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _cn.Close()
        Web.HttpContext.Current = Nothing
        IO.Directory.Delete(_dir, True)
    End Sub

    Private Function Scalar(ByVal sql As String) As String
        Return WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar(sql, _cn)
    End Function

    Private Shared Sub SetControl(ByVal page As Object, ByVal name As String, ByVal control As Web.UI.Control)
        page.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, control)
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

    ''' <summary>VendorClone: Save copies the vendor under the new ID through its own handler.</summary>
    Private Sub CloneVendor(ByVal fromID As String, ByVal toID As String)
        Dim page As WebSuite.VendorClone = NewPage(Of WebSuite.VendorClone)()
        SetControl(page, "txtEmpClone", New Web.UI.WebControls.TextBox With {.Text = fromID})
        SetControl(page, "txtCloneID", New Web.UI.WebControls.TextBox With {.Text = toID})
        page.GetType().GetMethod("lnkSave_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(page, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub VendorCloneCopiesTheVendorUnderTheNewID()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Employee (EmployeeID, LoginID, IsSub, EmpLName, EmpCity) VALUES ('ACME', 'ACME', -1, 'Acme Supply', 'Springfield')")
        CloneVendor("ACME", "ACME2")
        Assert.Equal("Acme Supply", Scalar("SELECT EmpLName FROM Employee WHERE EmployeeID = 'ACME2'"))
        Assert.Equal("Springfield", Scalar("SELECT EmpCity FROM Employee WHERE EmployeeID = 'ACME2'"))
        Assert.True(CBool(Scalar("SELECT IsSub FROM Employee WHERE EmployeeID = 'ACME2'")))
    End Sub

    <Fact>
    Public Sub VendorCloneNeedsANewID()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Employee (EmployeeID, LoginID, IsSub, EmpCity) VALUES ('ACME', 'ACME', -1, 'Springfield')")
        CloneVendor("ACME", "  ")
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Employee WHERE EmpCity = 'Springfield'"))
    End Sub

End Class
