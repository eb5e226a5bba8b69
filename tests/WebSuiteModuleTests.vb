' WebSuite's modules. The login looks the user up with SQL built around gf_CleanString (mdlGProc): a
' quote in the login ID must reach the query doubled, so it stays inside the SQL literal. The
' dashboard's chart rights (mdlDashboard) stay with the request whose user they were loaded for. The
' page error that mdlWebUI builds shows the request's query string as text. The billing review's
' Custom period leaves a date box that holds no date as typed.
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

    ' A user without the dashboard is allowed no chart, though another user's request loads its
    ' chart rights in between.
    <Fact>
    Public Sub ChartRightsStayWithTheirUsersRequest()
        Dim ltDashboard As Type = GetType(WebSuite.mdlEncryption).Assembly.GetType("WebSuite.mdlDashboard")
        Dim lpLoad = Sub(pbDashboard As Boolean)
                         Dim ctx As New Web.HttpContext(New Web.HttpRequest("", "http://localhost/Dashboard.aspx", ""), New Web.HttpResponse(New IO.StringWriter))
                         Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(ctx, New Web.SessionState.HttpSessionStateContainer("d" & pbDashboard,
                             New Web.SessionState.SessionStateItemCollection, New Web.HttpStaticObjectsCollection, 20, True,
                             Web.HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False))
                         ctx.Session("MainSecurity_Dashboard") = pbDashboard
                         ctx.Session("gb_SecurityOn") = False
                         Web.HttpContext.Current = ctx
                         ltDashboard.GetMethod("fp_GetDashBoardSecurity").Invoke(Nothing, {Nothing, True})
                     End Sub
        Try
            lpLoad(False)
            Dim lxOther As Exception = Nothing
            Dim ltOther As New Threading.Thread(Sub()
                                                    Try
                                                        lpLoad(True)
                                                    Catch ex As Exception
                                                        lxOther = ex
                                                    End Try
                                                End Sub)
            ltOther.Start()
            ltOther.Join()
            Assert.Null(lxOther)
            Assert.Equal("", ltDashboard.GetMethod("fp_GetAllowedChartReportName").Invoke(Nothing, {"Monthly Aging"}))
        Finally
            Web.HttpContext.Current = Nothing
        End Try
    End Sub

    ' The billing review's Custom period with the From box left empty: the boxes stay as typed,
    ' with no cast error.
    <Fact>
    Public Sub BillingReviewCustomPeriodKeepsAnEmptyDateBox()
        Dim lf As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim page As New WebSuite.br
        Dim period As New Web.UI.WebControls.DropDownList
        period.Items.Add("Custom")
        page.GetType().GetProperty("cmbPeriod", lf).SetValue(page, period)
        page.GetType().GetProperty("txtDateFrom", lf).SetValue(page, New Web.UI.WebControls.TextBox With {.Text = ""})
        page.GetType().GetProperty("txtDateTo", lf).SetValue(page, New Web.UI.WebControls.TextBox With {.Text = "3/31/2026"})
        page.GetType().GetMethod("fp_FillDateTextBox", lf).Invoke(page, Nothing)
        Assert.Equal("", CType(page.GetType().GetProperty("txtDateFrom", lf).GetValue(page), Web.UI.WebControls.TextBox).Text)
        Assert.Equal("3/31/2026", CType(page.GetType().GetProperty("txtDateTo", lf).GetValue(page), Web.UI.WebControls.TextBox).Text)
    End Sub

End Class
