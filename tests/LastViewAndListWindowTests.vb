' Jobs of WebSuite's time and expense module and list window, run in process on a company
' database made from the schema that ships with WebSuite, through the session connection the
' program opens.
Public Class LastViewAndListWindowTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Employee (EmployeeID, IsSub) VALUES ('EMP1', 0), ('VEN1', -1)")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Project (ProjectID) VALUES ('P1')")
    End Sub

    ''' <summary>The time and expense pages restore the last employee, project or vendor only while it still stands.</summary>
    <Fact>
    Public Sub LastViewByIDIsKeptOnlyWhileItExistsInItsList()
        Assert.Equal("EMP1", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("EMP1", 0))
        Assert.Equal("", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("GONE", 0))
        Assert.Equal("P1", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("P1", 1))
        Assert.Equal("VEN1", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("VEN1", 2))
        Assert.Equal("", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("EMP1", 2))
    End Sub

    ''' <summary>On the simple time card the project view holds vendors, so a project ID no longer passes.</summary>
    <Fact>
    Public Sub SimpleTimeCardProjectViewChecksVendors()
        Assert.Equal("", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("P1", 1, True))
        Assert.Equal("VEN1", WebSuite.mdlTimeExpense.gf_ValidateLastUserInfo("VEN1", 1, True))
    End Sub

    ''' <summary>The list window (TimeExpense/frmList.aspx, txtBx 5) lists the active clients by ID and name.</summary>
    <Fact>
    Public Sub ListWindowListsTheActiveClients()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('C2', 'Beta', 'Active'), ('C1', 'Alpha', 'Active'), ('C3', 'Gone', 'Inactive')")
        Dim ctx As Web.HttpContext = Web.HttpContext.Current
        Dim listCtx As New Web.HttpContext(New Web.HttpRequest("", "http://localhost/TimeExpense/frmList.aspx", "txtBx=5"), New Web.HttpResponse(New IO.StringWriter))
        Dim items As New Web.SessionState.SessionStateItemCollection
        For Each key As String In ctx.Session.Keys
            items(key) = ctx.Session(key)
        Next
        items("ID") = "t"
        items("MaximumRecords") = 0
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(listCtx, New Web.SessionState.HttpSessionStateContainer("t",
            items, New Web.HttpStaticObjectsCollection, 20, True, Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
        Web.HttpContext.Current = Nothing
        Dim page As New WebSuite.frmList
        Web.HttpContext.Current = listCtx
        ' The page's own context, as ProcessRequest gives it.
        GetType(Web.UI.Page).GetField("_context", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, listCtx)
        GetType(Web.UI.Page).GetField("_request", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, listCtx.Request)
        Dim grid As New Web.UI.WebControls.DataGrid
        grid.Columns.Add(New Web.UI.WebControls.HyperLinkColumn)
        grid.Columns.Add(New Web.UI.WebControls.BoundColumn)
        page.GetType().GetProperty("gridlist", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, grid)
        page.GetType().GetProperty("lblTitle", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, New Web.UI.WebControls.Label)
        page.GetType().GetMethod("Page_Load", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(page, {Nothing, EventArgs.Empty})
        Dim dt As DataTable = grid.DataSource
        Assert.Equal({"C1", "C2"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToArray())
        Assert.Equal("Alpha", dt.Rows(0)("Name"))
        Web.HttpContext.Current = ctx
    End Sub

End Class
