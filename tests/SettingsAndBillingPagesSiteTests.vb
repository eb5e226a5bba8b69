' Faults seen on good input through the running site, behind
' the login: each page opened where the program links to it and posted back as a browser does. The
' test data uses IDs that begin with K2.
<Collection("Site")>
Public Class SettingsAndBillingPagesSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    Private Function Open(ByVal psPath As String) As String
        Return LoginSite.GetPage(psPath, mcSession)
    End Function

    Private Function Post(ByVal psPath As String, ByVal psPage As String, ByVal psTarget As String, ParamArray psFields As String()) As String
        Return LoginSite.PostBack(psPath, psPage, psTarget, mcSession, psFields)
    End Function

    Private Function Value(ByVal psSQL As String, ParamArray psValues As String()) As String
        Return LoginSite.Scalar(psSQL, psValues)
    End Function

    ' The names of the grid's module-select link and access boxes are found by the module's ID.
    Private Shared Function ModuleLink(ByVal psPage As String, ByVal psModuleID As String) As String
        Return Regex.Match(psPage, "__doPostBack\(&#39;(GrdModule\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select</a></td><td[^>]*>" & psModuleID & "</td>").Groups(1).Value
    End Function

    ' The security page showing an employee (the list switched to Employee, the ID typed), with
    ' psFlags after its password and security switch.
    Private Function SecurityOf(ByVal psEmployee As String, ByVal psFlags As String) As String
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub, EmpNSS) VALUES (@p0, 'Sec', 'Active', 0, 'Default')", psEmployee)
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = @p0", psEmployee)
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, @p0, @p1)", psEmployee, WebSuite.mdlEncryption.DoEncrypt(psEmployee) & "|1|" & psFlags)
        Dim lsPage As String = Post("Security/FrmSecurity.aspx", Open("Security/FrmSecurity.aspx"), "ddShowList", "ddShowList=Employee")
        Return Post("Security/FrmSecurity.aspx", lsPage, "txtEmployee", "txtEmployee=" & psEmployee)
    End Function

    ''' <summary>Selecting the Client module shows its 18 rights, the last one included.</summary>
    <Fact>
    Public Sub SecurityShowsTheClientModulesRights()
        Dim lsPage As String = SecurityOf("K2S1", "1|1|1|1|")
        lsPage = Post("Security/FrmSecurity.aspx", lsPage, ModuleLink(lsPage, "4"))
        Assert.Contains("13. Disable Employee Control", lsPage)
        lsPage = Post("Security/FrmSecurity.aspx", lsPage, ModuleLink(lsPage, "6"))
        Assert.Contains("18. Allow Access to Client Notes", lsPage)
        Assert.DoesNotContain("13. Disable Employee Control", lsPage)
    End Sub

    ''' <summary>Saving a right of an employee keeps the employee's own module flags, in their
    ''' places, and its security switch.</summary>
    <Fact>
    Public Sub SecuritySaveKeepsTheEmployeesModules()
        Const Flags As String = "1|1|0|1|1|1|0|0|1|"
        Dim lsPage As String = SecurityOf("K2S2", Flags)
        lsPage = Post("Security/FrmSecurity.aspx", lsPage, ModuleLink(lsPage, "4"))
        Post("Security/FrmSecurity.aspx", lsPage, "lnkSave", "hddChangeUserSecurity=-1")
        Dim lsSettings As String = Value("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'K2S2' AND ModuleID = 0")
        Assert.StartsWith("1|" & Flags, lsSettings.Substring(lsSettings.IndexOf("|") + 1))
    End Sub

    ''' <summary>The TE chart shows each month's billable hours as summed (2, then 2.75).</summary>
    <Fact>
    Public Sub TheTEChartShowsTheSummedHours()
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'K2CH'")
        For Each lsEntry As String In {"01-10|2", "02-01|1.5", "02-02|1.25"}
            LoginSite.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, aHours, TEHours, TEBill) VALUES (@p0, 'K2CH', 'K2CHP', @p1, @p2, @p2, -1)",
                              "{" & Guid.NewGuid().ToString().ToUpper() & "}", "2026-" & lsEntry.Split("|"c)(0) & " 00:00:00", lsEntry.Split("|"c)(1))
        Next
        Dim lsChart As String = Open("TE/chart.aspx?ReportName=Billable%20Hours&Year=2026&ID=K2CH")
        Assert.Matches(">Jan<.*>2<.*>Feb<.*>2\.75<", Regex.Replace(lsChart, "\s+", ""))
    End Sub

    ''' <summary>A logo picture that names no resolution is stored at its own size (120 x 100).</summary>
    <Fact>
    Public Sub TheCompanyLogoKeepsItsSize()
        If Value("SELECT COUNT(*) FROM Company") = "0" Then LoginSite.Execute("INSERT INTO Company (CoName) VALUES ('K2 Works')")
        Dim lbPixels(120 * 3 * 100 - 1) As Byte
        Dim lmFile As New IO.MemoryStream
        Using lwFile As New IO.BinaryWriter(lmFile)
            lwFile.Write(Text.Encoding.ASCII.GetBytes("BM")) : lwFile.Write(54 + lbPixels.Length) : lwFile.Write(0) : lwFile.Write(54)
            lwFile.Write(40) : lwFile.Write(120) : lwFile.Write(100) : lwFile.Write(CShort(1)) : lwFile.Write(CShort(24))
            lwFile.Write(0) : lwFile.Write(lbPixels.Length) : lwFile.Write(0) : lwFile.Write(0) : lwFile.Write(0) : lwFile.Write(0)
            lwFile.Write(lbPixels)
        End Using
        ' The page posted with the picture in its file input, as a browser posts a multipart form.
        Dim lsBoundary As String = Guid.NewGuid().ToString("N")
        Dim lsHead As New Text.StringBuilder
        For Each lmInput As Match In Regex.Matches(Open("Company/frmComp.aspx"), "<input[^>]*type=""hidden""[^>]*>")
            lsHead.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & Regex.Match(lmInput.Value, "name=""([^""]*)""").Groups(1).Value & """" & vbCrLf & vbCrLf &
                          WebUtility.HtmlDecode(Regex.Match(lmInput.Value, "value=""([^""]*)""").Groups(1).Value) & vbCrLf)
        Next
        lsHead.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""cmdAddLogo""" & vbCrLf & vbCrLf & "x" & vbCrLf)
        lsHead.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""myFile""; filename=""k2logo.bmp""" & vbCrLf & "Content-Type: image/bmp" & vbCrLf & vbCrLf)
        Dim lrRequest As HttpWebRequest = WebRequest.Create(LoginSite.BaseUrl & "Company/frmComp.aspx")
        lrRequest.CookieContainer = mcSession
        lrRequest.Method = "POST"
        lrRequest.ContentType = "multipart/form-data; boundary=" & lsBoundary
        Using lsStream As IO.Stream = lrRequest.GetRequestStream()
            For Each lbPart As Byte() In {Text.Encoding.UTF8.GetBytes(lsHead.ToString()), lmFile.ToArray(), Text.Encoding.UTF8.GetBytes(vbCrLf & "--" & lsBoundary & "--" & vbCrLf)}
                lsStream.Write(lbPart, 0, lbPart.Length)
            Next
        End Using
        lrRequest.GetResponse().Close()
        ' The stored .bmp's width and height (its header's bytes 19 to 26).
        Assert.Equal("7800000064000000", Value("SELECT hex(substr(CompanyLogo, 19, 8)) FROM Company"))
    End Sub

    ''' <summary>Global Settings' link opens the start-up options on the company file's form
    ''' (JET), not on SQL Server's.</summary>
    <Fact>
    Public Sub TheStartupOptionsOpenTheCompanysProvider()
        Dim lsDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "k2-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(lsDir, "Setting"))
        Try
            IO.File.WriteAllText(IO.Path.Combine(lsDir, "Setting", "BQWEBIS2015.ini"), "[APPSETTINGS]" & vbLf & "DataProvider=JET" & vbLf & "BQAPPMODE=Exists" & vbLf)
            Dim lsPage As String = LoginSite.GetPage("Admin/frmStartupOptions.aspx?CalledFromGlobalSetting=True&OpenAs=Open&Mode=Open&DataProviderType=JET&ReturnURL=" &
                                                     LoginSite.BaseUrl & "default.aspx&ReturnPath=" & lsDir, New CookieContainer())
            Assert.Contains("Please enter full path of your company data file", lsPage)
            Assert.DoesNotContain("SQL Server name", lsPage)
        Finally
            IO.Directory.Delete(lsDir, True)
        End Try
    End Sub

    ''' <summary>The start-up options opened again in the same session by a link that names no
    ''' ReturnURL or ReturnPath open the company file's form.</summary>
    <Fact>
    Public Sub TheStartupOptionsOpenWithoutAReturnURL()
        Dim lsDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "m52-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(lsDir, "Setting"))
        Try
            IO.File.WriteAllText(IO.Path.Combine(lsDir, "Setting", "BQWEBIS2015.ini"), "[APPSETTINGS]" & vbLf & "DataProvider=JET" & vbLf & "BQAPPMODE=Exists" & vbLf)
            Dim lcSession As New CookieContainer()
            LoginSite.GetPage("Admin/frmStartupOptions.aspx?ReturnURL=" & LoginSite.BaseUrl & "default.aspx&ReturnPath=" & lsDir, lcSession)
            Assert.Contains("Please enter full path of your company data file", LoginSite.GetPage("Admin/frmStartupOptions.aspx?OpenAs=Open", lcSession))
        Finally
            IO.Directory.Delete(lsDir, True)
        End Try
    End Sub

    ''' <summary>MoreReports: marking as favourite a report that another Report Center session has
    ''' marked since it was found stores it again without an error.</summary>
    <Fact>
    Public Sub AFavouriteReportIsMarkedAgain()
        Const ReportID As String = "{5C500000-0000-0000-0000-0000000000C2}"
        LoginSite.Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportGroup, ReportFileName, isSystemReport, Description) VALUES (@p0, 'K2 Favourite', 'K2Group', 'K2 Favourite.rpt', 1, 'K2')", ReportID)
        LoginSite.Execute("DELETE FROM MyReports WHERE ReportID = @p0", ReportID)
        Dim lsFile As String = IO.Path.Combine(LoginSite.Site, "Reports", "K2Group", "K2 Favourite.rpt")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(lsFile))
        If Not IO.File.Exists(lsFile) Then IO.File.WriteAllText(lsFile, "")
        Const Reports As String = "ReportCenter/ReportCenter/MoreReports.aspx"
        ' Two Report Center sessions find the report before either marks it.
        Dim lcSessions(1) As CookieContainer
        Dim lsPages(1) As String
        For i As Integer = 0 To 1
            ' WebSuite's link hands the company over to a Report Center session of its own.
            Dim lrRequest As HttpWebRequest = WebRequest.Create(LoginSite.BaseUrl & "Default.aspx?LoadApp=ReportCenter")
            lrRequest.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
            lrRequest.AllowAutoRedirect = False
            Dim lsLocation As String
            Using lrResponse As WebResponse = lrRequest.GetResponse()
                lsLocation = lrResponse.Headers("Location")
            End Using
            lcSessions(i) = New CookieContainer()
            lsPages(i) = LoginSite.GetPage(lsLocation.Substring(lsLocation.IndexOf("ReportCenter/")), lcSessions(i))
            lsPages(i) = LoginSite.PostBack(Reports, lsPages(i), "", lcSessions(i), "txtFind=K2 Favourite.rpt", "HiddenFind=K2 Favourite")
        Next
        For i As Integer = 0 To 1
            Assert.DoesNotContain("constraint", LoginSite.PostBack(Reports, lsPages(i), "lnkFavorite", lcSessions(i)))
        Next
        Assert.Equal("2", Value("SELECT COUNT(*) FROM MyReports WHERE ReportID = @p0", ReportID))
        LoginSite.Execute("DELETE FROM MyReports WHERE ReportID = @p0", ReportID)
    End Sub

    ' A client and a project made through their own pages.
    Private Function NewProject(ByVal psCode As String) As String
        If Value("SELECT COUNT(*) FROM Client WHERE ClientID = 'K2CL'") = "0" Then
            Post("Client/Client_Edit.aspx", Post("Client/Client.aspx", Open("Client/Client.aspx"), "lnkNew"), "lnkSave", "txtCliID=K2CL", "txtCliCo=K2 Works")
        End If
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", psCode & ":01")
        Dim lsPage As String = Post("Project/ProjectEdit.aspx", Open("Project/ProjectEdit.aspx"), "txtClientAjax", "txtClientAjax=K2CL", "txtCode=" & psCode, "txtPhase=01")
        Post("Project/ProjectEdit.aspx", lsPage, "lnkSave", "txtName=K2 " & psCode, "txtMangr=SUPERVISOR")
        Return psCode & ":01"
    End Function

    ''' <summary>Billing Review with the period This Month reviews the month's entries; without an
    ''' ID it shows its own message.</summary>
    <Fact>
    Public Sub BillingReviewTakesThePeriodsDates()
        Dim lsProject As String = NewProject("K2BR")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('K2A', 'K2 design', -1, 0)")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID = @p0", lsProject)
        For Each lsEntry As String In {"1.5|" & Today.ToString("yyyy-MM-01"), "4|" & Today.AddMonths(-1).ToString("yyyy-MM-01")}
            LoginSite.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, aHours, TEHours, TEBill, TEBillStatus, TEPosted, ApprovalStatus, WUD) VALUES (@p0, 'SUPERVISOR', @p1, 'K2A', @p2, @p3, @p3, -1, 'N', -1, 2, 1)",
                              "{" & Guid.NewGuid().ToString().ToUpper() & "}", lsProject, lsEntry.Split("|"c)(1) & " 00:00:00", lsEntry.Split("|"c)(0))
        Next
        Dim lsPage As String = Post("Billing/BR.aspx", Open("Billing/BR.aspx"), "cmbViewBy", "cmbViewBy=Project")
        Assert.Contains("You must enter a Project ID", Post("Billing/BR.aspx", lsPage, "lnkRefresh", "txtIDFrom=", "txtIDTo=", "cmbPeriod=This Month"))
        lsPage = Post("Billing/BR.aspx", lsPage, "lnkRefresh", "txtIDFrom=" & lsProject, "txtIDTo=" & lsProject, "cmbPeriod=This Month")
        Assert.Matches("(?s)>" & lsProject & "<.*?>1\.5<", lsPage)
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID = @p0", lsProject)
    End Sub

    ''' <summary>Receive Items opens the receive page on a new purchase order.</summary>
    <Fact>
    Public Sub ReceiveItemsOpensOnANewOrder()
        Const Url As String = "PurchaseOrder/PurchaseOrder.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('K2V', 'K2', 'Vendor', -1, 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('K2PC', 'K2 Alder', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('K2PP', 'K2 Build', 'K2PC', 'Hourly', 0, 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription) VALUES ('K2X', 'K2 lumber')")
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO'")
        LoginSite.Execute("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO', '-1')")
        LoginSite.Execute("DELETE FROM PurchaseOrder WHERE PONumber = 'K2-1'")
        Dim lsPage As String = Post(Url, Open(Url), "TxtAjxVendor", "TxtAjxVendor=K2V")
        lsPage = Post(Url, lsPage, "txtShipToAjx", "cmbShipTo=0", "txtShipToAjx=K2PC")
        lsPage = Post(Url, lsPage, "txtItemIDajxForPoDet", "TxtPONOAjx=K2-1", "txtProjectIDajxForPoDet=K2PP", "txtItemIDajxForPoDet=K2X")
        lsPage = Post(Url, lsPage, "LnkSave", "txtUnits=3", "txtrate=12.5", "TxtDescription=K2 boards")
        lsPage = Post(Url, lsPage, "LinkBtnRI")
        Assert.Contains("Create Vendor Bill", lsPage)
        Assert.Contains(">K2X<", lsPage)
    End Sub

    ''' <summary>A billing schedule row saved with a date stores it as the date it is (as Update
    ''' does), in the one form the file keeps dates in.</summary>
    <Fact>
    Public Sub BillingScheduleStoresItsDate()
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus) VALUES ('K2BS', 'K2 Fixed', 'K2PC', 'Fixed Fee', 1000, 'Active')")
        LoginSite.Execute("DELETE FROM BillingScheduleDetail WHERE ProjectID = 'K2BS'")
        Dim lsUrl As String = "Billing/BillingSchedule.aspx?FromProjects=true&ProjectID=K2BS"
        Dim lsPage As String = Post(lsUrl, Open(lsUrl), "lnkNew")
        Post(lsUrl, lsPage, "lnkSave", "txtAmtEdtble=250", "txtRemainderDate=1/15/2027")
        Assert.Equal("2027-01-15 00:00:00", Value("SELECT BSDDate || '' FROM BillingScheduleDetail WHERE ProjectID = 'K2BS'"))
    End Sub

    ''' <summary>After the licence page has refused a key, Collections lists a client's invoices,
    ''' and a row's notes page stores a note for the invoice; a row selected with an apostrophe typed
    ''' into its invoice number opens the notes page with that number as a URL value, and prints with
    ''' that number whole in the selection.</summary>
    <Fact>
    Public Sub CollectionsListInvoicesAndStoreTheirNotes()
        Post("Company/frmlicense.aspx", Open("Company/frmlicense.aspx"), "lnkValidate", "txtCompName=K2 Works", "txtLicKey=K2-KEY", "txtRegKey=K2-REG")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus) VALUES ('K2CP', 'K2 Collect', 'K2CC', 'Active')")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'K2CP'")
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID = 'K2CP'")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, ClientID, ProjectID, InvoiceDate, TransactionInvNum, TransactionInvBillAmt, ServiceAmt, ExpAmt) VALUES (@p0, 'K2CC', 'K2CP', '2025-06-15 00:00:00', 'K2INV1', 450, 450, 0)",
                          "{" & Guid.NewGuid().ToString().ToUpper() & "}")
        Const Url As String = "Collection/CollectionInvoices.aspx"
        Dim lsPage As String = Post(Url, Open(Url), "lnkRefresh", "cmbViewBy=Client", "txtFrom=K2CC", "txtTo=K2CC", "ddPTOPeriod=Custom", "txtDateFrom1=1/1/2025", "txtDateTo1=12/31/2025")
        Dim lsRow As String = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*value=""K2INV1""(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Assert.Contains("$450.00", lsRow)
        Dim lsSelect As String = Regex.Match(lsRow, "name=""(gridIRCC\$ctl\d+\$chkSelect)""").Groups(1).Value
        lsPage = Post(Url, lsPage, "-", lsSelect & ".x=1", lsSelect & ".y=1")
        Assert.Contains("Collection_Journal.aspx?pInvNum=K2INV1&jProjectID=K2CP", lsPage)
        Dim lsNew As String = "Collection/Collection_Journal.aspx?jProjectID=K2CP&jLinkID=K2INV1&JType=2&pOperation=New"
        Post(lsNew, Open(lsNew), "lnkNewJournalSave", "txtNewJournalNote=K2 called about the invoice")
        Assert.Equal("K2INV1|K2 called about the invoice", Value("SELECT LinkID || '|' || Notes FROM ProjectJournal WHERE ProjectID = 'K2CP'"))
        Assert.Contains(">K2 called about the invoice<", Open("Collection/Collection_Journal.aspx?pInvNum=K2INV1&jProjectID=K2CP"))
        lsPage = Post(Url, lsPage, "-", lsSelect & ".x=1", lsSelect & ".y=1", lsSelect.Replace("chkSelect", "txtInvoiceNo") & "=K2INV1'A", lsSelect.Replace("chkSelect", "txtInvoiceTemplate") & "=Hourly Invoices\Hourly Invoice.rpc")
        Assert.Contains("Collection_Journal.aspx?pInvNum=K2INV1%27A&jProjectID=K2CP';", lsPage)
        Dim lcReportCenter As New CookieContainer()
        LoginSite.GetPage(Regex.Match(Post(Url, lsPage, "lnkPrint"), "RptWnd=window.open\('[^']*?(ReportCenter/Default\.aspx[^']*)'").Groups(1).Value, lcReportCenter)
        Assert.Contains("{TransactionTable.TransactionInvNum} = 'K2INV1''A'", WebUtility.HtmlDecode(LoginSite.GetPage("ReportCenter/ReportCenter/Report_View.aspx", lcReportCenter)))
    End Sub

End Class
