' The login looks the user up with SQL built around gf_CleanString (mdlGProc, WebSuite): a quote in
' the login ID must reach the query doubled, so it stays inside the SQL literal.
Public Class WebSuiteModuleTests

    <Fact>
    Public Sub LoginIDQuotesAreDoubledForTheSQLLiteral()
        Assert.Equal("O''Brien", WebSuite.gf_CleanString("O'Brien"))
        Assert.Equal("x'' OR ''1''=''1", WebSuite.gf_CleanString("x' OR '1'='1"))
        Assert.Equal("", WebSuite.gf_CleanString("   "))
    End Sub

End Class
