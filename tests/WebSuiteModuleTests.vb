' The login looks the user up with SQL built around gf_CleanString (mdlGProc, WebSuite): a quote in
' the login ID must reach the query doubled, so it stays inside the SQL literal. The page error that
' mdlWebUI builds shows the request's query string as text.
Public Class WebSuiteModuleTests

    <Fact>
    Public Sub LoginIDQuotesAreDoubledForTheSQLLiteral()
        Assert.Equal("O''Brien", WebSuite.gf_CleanString("O'Brien"))
        Assert.Equal("x'' OR ''1''=''1", WebSuite.gf_CleanString("x' OR '1'='1"))
        Assert.Equal("", WebSuite.gf_CleanString("   "))
    End Sub

    <Fact>
    Public Sub PageErrorShowsTheQueryStringAsText()
        Web.HttpContext.Current = New Web.HttpContext(New Web.Hosting.SimpleWorkerRequest("/", IO.Path.GetTempPath(), "TimeExpense/frmList.aspx", "txtBx=1&ReqObj=1", New IO.StringWriter))
        Try
            Assert.Contains(">txtBx=1&amp;ReqObj=1<", WebSuite.mdlWebUI.gf_BuildHTMLErrMsg("No list"))
        Finally
            Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
