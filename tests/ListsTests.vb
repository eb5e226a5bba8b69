' The list handler (ListHandler.ashx, JAY_List.ashx) and the list window's rows it is built on
' (mdlGProc.ff_Build_ddTables), run in process on a company database made from the schema that
' WebSuite ships, through the handler's own ProcessRequest.
Public Class ListsTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
        Run("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('C1', 'Alpha', 'Active'), ('C2', 'Beta', 'Active')",
            "INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus) VALUES ('P1', 'One', 'C1', 'Active'), ('P2', 'Two', 'C2', 'Active'), ('P3', 'Three', 'C1', 'Inactive')")
    End Sub

    ' What the handler writes for one request with the given query string, in a session of the
    ' logged-in user.
    Private Function Ask(ByVal query As String) As String
        Dim ctx As Web.HttpContext = Web.HttpContext.Current
        Dim output As New IO.StringWriter
        Dim listCtx As New Web.HttpContext(New Web.HttpRequest("", "http://localhost/ListHandler.ashx", query), New Web.HttpResponse(output))
        Dim items As New Web.SessionState.SessionStateItemCollection
        For Each key As String In ctx.Session.Keys
            items(key) = ctx.Session(key)
        Next
        items("ID") = "t"
        items("MaximumRecords") = 0
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(listCtx, New Web.SessionState.HttpSessionStateContainer("t",
            items, New Web.HttpStaticObjectsCollection, 20, True, Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
        Web.HttpContext.Current = listCtx
        Try
            Call New WebSuite.ListHandler().ProcessRequest(listCtx)
            For Each key As String In items.Keys
                ctx.Session(key) = items(key)
            Next
        Finally
            Web.HttpContext.Current = ctx
        End Try
        Return output.ToString()
    End Function

    ''' <summary>The handler's project list (txtBx 1, ReqObj 1) under the client rule holds the client's active projects only.</summary>
    <Fact>
    Public Sub ProjectListOfOneClient()
        Dim rows = Newtonsoft.Json.Linq.JArray.Parse(Ask("txtBx=1&ReqObj=1&CRul=1&ClntID=C1"))
        Assert.Equal("1,1", CStr(rows(0)("PageData")))
        Assert.Equal(2, rows.Count)
        Assert.Equal("P1", CStr(rows(1)("ID")))
        Assert.Equal("One", CStr(rows(1)("Name")))
    End Sub

    ''' <summary>A later page (PageNumber) runs the list's query again and writes that page's rows.</summary>
    <Fact>
    Public Sub NextPageOfTheClientList()
        For i As Integer = 10 To 39
            Run("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('C" & i & "', 'X', 'Active')")
        Next
        Dim first = Newtonsoft.Json.Linq.JArray.Parse(Ask("txtBx=5"))
        Assert.Equal("2,1", CStr(first(0)("PageData")))
        Assert.Equal(31, first.Count)
        Dim second = Newtonsoft.Json.Linq.JArray.Parse(Ask("PageNumber=2"))
        Assert.Equal("2,2", CStr(second(0)("PageData")))
        Assert.Equal({"C38", "C39"}, second.Skip(1).Select(Function(r) CStr(r("ID"))).ToArray())
    End Sub

    ''' <summary>A sort request (SortBy) runs the list's query again ordered by that column, flipping the direction.</summary>
    <Fact>
    Public Sub SortByNameFlipsTheClientList()
        Ask("txtBx=5")
        Dim rows = Newtonsoft.Json.Linq.JArray.Parse(Ask("SortBy=Name"))
        Assert.Equal({"C2", "C1"}, rows.Skip(1).Select(Function(r) CStr(r("ID"))).ToArray())
    End Sub

    ''' <summary>The time card's class list (txtBx TEELClass) holds the active classes.</summary>
    <Fact>
    Public Sub ClassListHoldsTheActiveClasses()
        Run("INSERT INTO ClassList (ClassID, ClassName, InActive) VALUES ('{6B000000-0000-0000-0000-000000000001}', 'Field', 0), ('{6B000000-0000-0000-0000-000000000002}', 'Old', -1)")
        Dim rows = Newtonsoft.Json.Linq.JArray.Parse(Ask("frm=tc1&txtBx=TEELClass&ReqObj=0&flts=false"))
        Assert.Equal(2, rows.Count)
        Assert.Equal("Field", CStr(rows(1)("ID")))
    End Sub

End Class
