' Jobs of WebSuite's P-R pages, run in process on a company database made from the schema that
' ships with WebSuite: the page's controls stand as they would after a postback, and its own save
' handler runs against the session's connection.
Public Class Pages4Tests
    Implements IDisposable

    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "p4" & Guid.NewGuid().ToString("N"))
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
        ctx.Session("gs_Employee_CusLabels_0") = "Employee"
        ctx.Session("MaximumRecords") = 100
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _cn.Close()
        Web.HttpContext.Current = Nothing
        IO.Directory.Delete(_dir, True)
    End Sub

    Private Function Scalar(ByVal sql As String) As String
        Return WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar(sql, _cn)
    End Function

    Private Sub Run(ByVal sql As String)
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, sql)
    End Sub

    ''' <summary>Re-Assign Employee: Save with From (cmbEmpToReassign) and To (cmbReassignWith) filled in.</summary>
    Private Sub Reassign(ByVal fromID As String, ByVal toID As String)
        Dim ctx As Web.HttpContext = Web.HttpContext.Current
        Web.HttpContext.Current = Nothing
        Dim page As New WebSuite.Project_Re_AssignEmployee
        Web.HttpContext.Current = ctx
        For Each c In {New With {.n = "cmbEmpToReassign", .v = fromID}, New With {.n = "cmbReassignWith", .v = toID}}
            page.GetType().GetProperty(c.n, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, New Web.UI.WebControls.TextBox With {.Text = c.v})
        Next
        page.GetType().GetProperty("lnkClose", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, New Web.UI.WebControls.LinkButton)
        page.GetType().GetMethod("lnkSave_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(page, {Nothing, EventArgs.Empty})
    End Sub

    Private Sub AddControls()
        Run("INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID) VALUES ('{11111111-1111-1111-1111-111111111111}', 'ANN', 1, 'P1')")
        Run("INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID) VALUES ('{22222222-2222-2222-2222-222222222222}', 'BOB', 1, 'P1')")
        Run("INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID) VALUES ('{33333333-3333-3333-3333-333333333333}', 'P2', 1, 'ANN')")
        Run("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, IsEmployeeGroup) VALUES ('{44444444-4444-4444-4444-444444444444}', 'ANN', 'P1', 0)")
        Run("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, IsEmployeeGroup) VALUES ('{55555555-5555-5555-5555-555555555555}', 'ANN', 'P1', -1)")
    End Sub

    <Fact>
    Public Sub ReAssignMovesAnEmployeesControlsAndAllocationsToAnother()
        AddControls()
        Reassign("ANN", "BOB")
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = 'ANN'"))
        ' BOB already held P1: the control ANN handed over is kept once.
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = 'BOB' AND ControlID = 'P1'"))
        Assert.Equal("BOB", Scalar("SELECT ControlID FROM ProjectControl WHERE ProjectID = 'P2'"))
        Assert.Equal("BOB", Scalar("SELECT EmployeeID FROM EmployeeProjectData WHERE IsEmployeeGroup = 0"))
        ' An employee group's allocation stays where it was.
        Assert.Equal("ANN", Scalar("SELECT EmployeeID FROM EmployeeProjectData WHERE IsEmployeeGroup <> 0"))
    End Sub

    <Fact>
    Public Sub ReAssignToTheSameEmployeeChangesNothing()
        AddControls()
        Reassign("ANN", "ANN")
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = 'ANN'"))
        Assert.Equal("ANN", Scalar("SELECT ControlID FROM ProjectControl WHERE ProjectID = 'P2'"))
    End Sub

End Class
