' The server sides of the jobs that the pages' client script carries, through
' the running site behind the login: what the script asks for (the rate lookup, the expense code's
' cost, the lists and engines it reads) and what the page then keeps of what the script wrote.
' Test rows use IDs that start with J2T.
<Collection("Site")>
Public Class ScriptDataSiteTests

    Private Const TimeCard As String = "TimeExpense/TC1_AJAX.aspx"
    Private Const ExpenseLog As String = "TimeExpense/EL1.aspx"
    Private Const Ajax As String = "MultiPurposeAJAXFunctions.aspx?operation="
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As CookieContainer
    Private ReadOnly Day1 As String = Today.AddDays(-1).ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('J2TC', 'Script Co', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus, ProjectConType, NoTax, ACRateSwitch, AutoApproveTE, PreventTEEL, Use_EmpfromBudgetOnly, TEMemoRequired, ProjectControlOff, StopatCtrlHrs, ELMemoRequired) VALUES " &
                          "('J2TP1', 'Script Job', 'J2TC', 'Active', 'Hourly', 0, 0, 0, 0, 0, 0, 0, 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, AC_BillRate, AC_CostRate, IsInActive, OTBR) VALUES ('J2TA1', 'Script Design', -1, 90, 45, 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription, ExpCost, ExpMarkup, ExpBillable, Reimbursable, ExpType, IsInActive) VALUES ('J2TX1', 'Script Meals', 20, 0, -1, 0, 1, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO ClassList (ClassID, ClassName, InActive) VALUES ('{7A2E0000-0000-0000-0000-000000000001}', 'J2T Field', 0)")
    End Sub

    ' An employee of its own for each test (bill rate 100, cost rate 50), without entries.
    Private Function NewEmployee(ByVal psID As String) As String
        LoginSite.Execute("DELETE FROM WorkFlow WHERE LinkedRecordID IN (SELECT TEID FROM TimeEntry WHERE EmployeeID = @p0)", psID)
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", psID)
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = @p0", psID)
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, IsSub, AutoApproveTime) VALUES (@p0, 'Jo', @p0, 'Active', 100, 50, 0, 0, 0, 0)", psID)
        Return psID
    End Function

    ' The time card in the employee view, New, then Save with the entry's boxes as the page holds them.
    Private Function SaveTimeEntry(ByVal psEmployee As String, ParamArray psBoxes As String()) As String
        Dim lsPage As String = LoginSite.PostBack(TimeCard, LoginSite.GetPage(TimeCard, mcSession), "cmbViewBy", mcSession, "cmbViewBy=Employee")
        lsPage = LoginSite.PostBack(TimeCard, lsPage, "lnkNew", mcSession)
        Return LoginSite.PostBack(TimeCard, lsPage, "lnkSave", mcSession, {"txtEmpProj=" & psEmployee, "txtEmpProj2=J2TP1", "txtActivity=J2TA1", "txtTEDate=" & Day1,
                                  "txtaHours=2", "txtTEHours=2", "chkBillable=on"}.Concat(psBoxes).ToArray())
    End Function

    ''' <summary>The rate lookup that fills the time card's rate boxes gives the employee's rates, and the entry saved with them is worth hours x that rate; an unknown activity gets no rates.</summary>
    <Fact>
    Public Sub TheTimeCardKeepsTheRatesThatTheLookupFilledIn()
        Dim lsEmp As String = NewEmployee("J2TE1")
        Dim lsRates As String = LoginSite.GetPage(Ajax & "GETTIMEENTRYRATES&EmployeeID=J2TE1&ProjectID=J2TP1&ActivityID=J2TA1&OT=false", mcSession)
        Assert.Equal("100|50", lsRates)
        Assert.Contains("Data saved successfully", SaveTimeEntry(lsEmp, "txtTEBillRate=" & lsRates.Split("|"c)(0), "txtTECostRate=" & lsRates.Split("|"c)(1)))
        Assert.Equal("200.0|100.0", LoginSite.Scalar("SELECT (TEHours * TEBillRate) || '|' || (TEHours * TECostRate) FROM TimeEntry WHERE EmployeeID = @p0", lsEmp))
        Assert.Equal("", LoginSite.GetPage(Ajax & "GETTIMEENTRYRATES&EmployeeID=J2TE1&ProjectID=J2TP1&ActivityID=J2TNONE&OT=false", mcSession))
    End Sub

    ''' <summary>The class list hands the class's name to the box and its ID to hdnClassID, and the entry saved with them stores the class.</summary>
    <Fact>
    Public Sub APickedClassIsStoredWithTheTimeEntry()
        Dim lsEmp As String = NewEmployee("J2TE2")
        Dim laRows = Newtonsoft.Json.Linq.JArray.Parse(LoginSite.GetPage("ListHandler.ashx?frm=tc1&txtBx=TEELClass&ReqObj=0&reqtextbxName=txtClass&flts=false", mcSession))
        Dim laPicked As String() = laRows.Cast(Of Newtonsoft.Json.Linq.JObject)().First(Function(r) CStr(r("ID")) = "J2T Field").Properties().Select(Function(p) CStr(p.Value)).ToArray()
        Assert.Contains("Data saved successfully", SaveTimeEntry(lsEmp, "txtClass=" & laPicked(0), "hdnClassID=" & laPicked(1)))
        Assert.Equal("{7A2E0000-0000-0000-0000-000000000001}", LoginSite.Scalar("SELECT ClassID || '' FROM TimeEntry WHERE EmployeeID = @p0", lsEmp))
    End Sub

    ''' <summary>The expense code's cost, which the expense log's script puts in its cost box, is stored with the entry.</summary>
    <Fact>
    Public Sub TheExpenseLogStoresTheExpenseCodesCost()
        Dim lsEmp As String = NewEmployee("J2TE3")
        Dim lsCost As String = LoginSite.GetPage(Ajax & "GETEXPENSECOST&ExpID=J2TX1", mcSession)
        Assert.Equal("20", lsCost)
        Dim lsPage As String = LoginSite.PostBack(ExpenseLog, LoginSite.GetPage(ExpenseLog, mcSession), "cmbViewBy", mcSession, "cmbViewBy=Employee")
        lsPage = LoginSite.PostBack(ExpenseLog, lsPage, "lnkRefresh", mcSession, "txtEmpProj=" & lsEmp, "cmbPeriod=All")
        lsPage = LoginSite.PostBack(ExpenseLog, lsPage, "lnkNew", mcSession)
        LoginSite.PostBack(ExpenseLog, lsPage, "lnkSave", mcSession, "txtEmpProj2=J2TP1", "txtExpense=J2TX1", "txtNewDate=" & Day1, "txtUnits=3",
                           "txtForeignCost=" & lsCost, "txtCost=" & lsCost, "hdnActualForeignCost=" & lsCost)
        Assert.Equal("20.0|60.0", LoginSite.Scalar("SELECT ELCost || '|' || ELChgAmt FROM ExpenseLog WHERE EmployeeID = @p0", lsEmp))
        Assert.Equal("", LoginSite.GetPage(Ajax & "GETEXPENSECOST&ExpID=J2TNONE", mcSession))
    End Sub

    ''' <summary>The type-ahead engines answer at the URLs the pages name (TimeExpense/Script/*_Engine.aspx) from the lists that the pages keep.</summary>
    <Fact>
    Public Sub TheTypeAheadEnginesAnswerWhereThePagesNameThem()
        LoginSite.GetPage("Project/ProjectClone.aspx", mcSession)
        Assert.Contains("""ID"":""J2TP1 |. Script Job", LoginSite.GetPage("TimeExpense/Script/Proj_Engine.aspx?ids=J2TP&SnName=ProjCloneData", mcSession))
        Assert.Contains("""ID"":""J2TP1 |. Script Job", LoginSite.GetPage("TimeExpense/Script/Act_Engine.aspx?ids=J2TP&SnName=ProjCloneData", mcSession))
        NewEmployee("J2TE4")
        LoginSite.GetPage("Employee/EmployeeClone.aspx", mcSession)
        ' The employee engine reads who asks (the page the browser names as the referrer).
        Dim lrRequest As HttpWebRequest = WebRequest.Create(LoginSite.BaseUrl & "TimeExpense/Script/EmpVen_Engine.aspx?ids=J2TE&SnName=EmpCloneData")
        lrRequest.CookieContainer = mcSession
        lrRequest.Referer = LoginSite.BaseUrl & "Employee/EmployeeClone.aspx"
        Using lrReader As New IO.StreamReader(lrRequest.GetResponse().GetResponseStream())
            Assert.Contains("""ID"":""J2TE4 |. ", lrReader.ReadToEnd())
        End Using
    End Sub

    ''' <summary>Project Center's time/expense tab: Approve with one row's box changed (the script clears its HdnApprovalSatus) records a workflow step for that row only.</summary>
    <Fact>
    Public Sub TheTimeExpenseTabRecordsOnlyTheChangedRow()
        Dim lsEmp As String = NewEmployee("J2TE5")
        For i As Integer = 1 To 2
            LoginSite.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, ApprovalStatus, TEPosted, TEBill, TEDescription) " &
                              "VALUES (@p0, @p1, 'J2TP1', 'J2TA1', '2026-03-0" & i & " 00:00:00', 2, 2, 100, 50, 1, 0, 0, 0, 0, 0, -1, @p2)", "{7A2E0000-0000-4000-8000-00000000000" & i & "}", lsEmp, "J2T time " & i)
        Next
        Const lsTab As String = "ProjectCenter/frmProjCenterTimeExpense.aspx?projID=J2TP1"
        LoginSite.GetPage("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=J2TP1&pRowindex=0&RowIndexForSelection=1&CurrentPageNo=0", mcSession)
        Dim lsPage As String = LoginSite.PostBack(lsTab, LoginSite.GetPage(lsTab, mcSession), "lnkRefresh", mcSession, "txtDateFrom=03/01/2026", "txtDateTo=03/28/2026")
        Dim lsRow As String = Regex.Match(lsPage, "J2T time 1.*?name=""grdReviewer\$(ctl\d+)\$chkApproved""", RegexOptions.Singleline).Groups(1).Value
        LoginSite.PostBack(lsTab, lsPage, "lnkApprove", mcSession, "grdReviewer$" & lsRow & "$chkApproved=on", "grdReviewer$" & lsRow & "$HdnApprovalSatus=")
        Assert.Equal("2|0", LoginSite.Scalar("SELECT GROUP_CONCAT(ApprovalStatus, '|') FROM (SELECT ApprovalStatus FROM TimeEntry WHERE EmployeeID = @p0 ORDER BY TEDescription)", lsEmp))
        Assert.Equal("1|0", LoginSite.Scalar("SELECT (SELECT COUNT(*) FROM WorkFlow WHERE LinkedRecordID = '{7A2E0000-0000-4000-8000-000000000001}') || '|' || (SELECT COUNT(*) FROM WorkFlow WHERE LinkedRecordID = '{7A2E0000-0000-4000-8000-000000000002}')"))
    End Sub

    ''' <summary>The list window's links hand the pick back to the opener (updateWin) with a script that runs: no Submit flag is false.</summary>
    <Fact>
    Public Sub TheListWindowsLinksHandThePickBack()
        Dim lsPage As String = LoginSite.GetPage("TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtFrom&flts=False", mcSession)
        Assert.Contains("updateWin(&quot;J2TP1&quot;,&#39;1&#39;,&#39;1&#39;, &#39;txtFrom&#39;,this,undefined,false,&#39;&#39;,0);", lsPage)
    End Sub

    ''' <summary>The Report Center's filter lists come from its own list handler, in its own session (WebSuite's link hands the company over).</summary>
    <Fact>
    Public Sub TheReportCentersFullListAnswersInItsOwnSession()
        Dim lrRequest As HttpWebRequest = WebRequest.Create(LoginSite.BaseUrl & "Default.aspx?LoadApp=ReportCenter")
        lrRequest.CookieContainer = mcSession
        lrRequest.AllowAutoRedirect = False
        Dim lsLocation As String
        Using lrResponse As WebResponse = lrRequest.GetResponse()
            lsLocation = lrResponse.Headers("Location")
        End Using
        Dim lcReportCenter As New CookieContainer()
        LoginSite.GetPage(lsLocation.Substring(lsLocation.IndexOf("ReportCenter/")), lcReportCenter)
        Assert.Contains("{""ID"":""J2TC"",""Name"":""Script Co""}", LoginSite.GetPage("ReportCenter/ListHandler.ashx?txtBx=Reports&ReqObj=Client&flts=false", lcReportCenter))
    End Sub

End Class
