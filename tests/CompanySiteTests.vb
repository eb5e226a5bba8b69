' Company settings, security, users, log, attachments, charts and list engines through
' the running site, behind the login: each page opened where the program links to it and posted
' back as a browser does. The test data uses IDs that begin with T18.
<Collection("Site")>
Public Class CompanySiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ' An employee with the module-0 security row (password first) that a new employee gets.
    Private Sub NewEmployee(ByVal psID As String, ByVal psPassword As String)
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub) VALUES (@p0, @p0, 'Tess', @p0, 'Active', 0)", psID)
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = @p0", psID)
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, @p0, @p1)", psID, WebSuite.mdlEncryption.DoEncrypt(psPassword) & "|1|")
    End Sub

    ' The page posted back with a file in its file input, as a browser posts a multipart form.
    Private Function PostFile(ByVal psPath As String, ByVal psPage As String, ByVal psButton As String, ByVal psFileField As String,
                              ByVal psFileName As String, ByVal pbContent As Byte()) As String
        Dim lsBoundary As String = Guid.NewGuid().ToString("N")
        Dim lsHead As New Text.StringBuilder
        For Each lmInput As Match In Regex.Matches(psPage, "<input[^>]*type=""hidden""[^>]*>")
            lsHead.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & Regex.Match(lmInput.Value, "name=""([^""]*)""").Groups(1).Value & """" & vbCrLf & vbCrLf &
                          WebUtility.HtmlDecode(Regex.Match(lmInput.Value, "value=""([^""]*)""").Groups(1).Value) & vbCrLf)
        Next
        lsHead.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & psButton & """" & vbCrLf & vbCrLf & "x" & vbCrLf)
        lsHead.Append("--" & lsBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & psFileField & """; filename=""" & psFileName & """" & vbCrLf &
                      "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        Dim lrRequest As HttpWebRequest = WebRequest.Create(LoginSite.BaseUrl & psPath)
        lrRequest.CookieContainer = mcSession
        lrRequest.Method = "POST"
        lrRequest.ContentType = "multipart/form-data; boundary=" & lsBoundary
        Using lsStream As IO.Stream = lrRequest.GetRequestStream()
            For Each lbPart As Byte() In {Text.Encoding.UTF8.GetBytes(lsHead.ToString()), pbContent, Text.Encoding.UTF8.GetBytes(vbCrLf & "--" & lsBoundary & "--" & vbCrLf)}
                lsStream.Write(lbPart, 0, lbPart.Length)
            Next
        End Using
        Using lrReader As New IO.StreamReader(lrRequest.GetResponse().GetResponseStream())
            Return lrReader.ReadToEnd()
        End Using
    End Function

    ' A 120 x 100 picture in the .bmp form (24 bits, 96 dpi).
    Private Shared Function BmpBytes() As Byte()
        Dim lbPixels(120 * 3 * 100 - 1) As Byte
        Dim lmFile As New IO.MemoryStream
        Using lwFile As New IO.BinaryWriter(lmFile)
            lwFile.Write(Text.Encoding.ASCII.GetBytes("BM")) : lwFile.Write(54 + lbPixels.Length) : lwFile.Write(0) : lwFile.Write(54)
            lwFile.Write(40) : lwFile.Write(120) : lwFile.Write(100) : lwFile.Write(CShort(1)) : lwFile.Write(CShort(24))
            lwFile.Write(0) : lwFile.Write(lbPixels.Length) : lwFile.Write(3780) : lwFile.Write(3780) : lwFile.Write(0) : lwFile.Write(0)
            lwFile.Write(lbPixels)
        End Using
        Return lmFile.ToArray()
    End Function

    ' Company page: a save stores the typed fields and custom field, and the page opens again with
    ' them (its custom-field lists are laid over the boxes on each postback).
    <Fact>
    Public Sub TheCompanyPageSavesItsFields()
        LoginSite.Execute("DELETE FROM Company")
        Dim lsPage As String = LoginSite.GetPage("Company/frmComp.aspx", mcSession)
        lsPage = LoginSite.PostBack("Company/frmComp.aspx", lsPage, "lnkSave", mcSession, "txtCompName=T18 Works", "txtCity=Springfield", "txtCust1=Blue", "txtMST=5.5")
        Assert.Contains("Data Updated successfully.", lsPage)
        Assert.Equal("T18 Works|Springfield|Blue|5.5", LoginSite.Scalar("SELECT CoName || '|' || CoCity || '|' || Other1 || '|' || MainServiceTax FROM Company"))
        lsPage = LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "lnkSave", mcSession, "txtCust2=Red")
        Assert.Equal("Blue|Red", LoginSite.Scalar("SELECT Other1 || '|' || Other2 FROM Company"))
    End Sub

    ' A new company name waits for the licence warning's OK; the message on invoice goes to the
    ' clients that have none (Yes) or to every client (Yes to all).
    <Fact>
    Public Sub TheCompanyNameAndInvoiceMessageAskFirst()
        LoginSite.Execute("DELETE FROM Company")
        LoginSite.Execute("INSERT INTO Company (CoName) VALUES ('T18 Works')")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status, MessageOnInvoice) VALUES ('T18C1', 'C one', 'Active', ''), ('T18C2', 'C two', 'Active', 'Keep')")
        Dim lsPage As String = LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "lnkSave", mcSession, "txtCompName=T18 Holdings")
        Assert.Contains("id=""PanelAlert""", lsPage)
        Assert.Equal("T18 Works", LoginSite.Scalar("SELECT CoName FROM Company"))
        LoginSite.PostBack("Company/frmComp.aspx", lsPage, "!cmdPnlOk", mcSession)
        Assert.Equal("T18 Holdings", LoginSite.Scalar("SELECT CoName FROM Company"))
        lsPage = LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "!btnYes", mcSession, "txtMsgOnInvoice=Thanks")
        Assert.Equal("Thanks|Keep", LoginSite.Scalar("SELECT group_concat(MessageOnInvoice, '|') FROM (SELECT MessageOnInvoice FROM Client WHERE ClientID IN ('T18C1', 'T18C2') ORDER BY ClientID)"))
        LoginSite.PostBack("Company/frmComp.aspx", lsPage, "!btnYesToAll", mcSession, "txtMsgOnInvoice=Net 30")
        Assert.Equal("Net 30|Net 30", LoginSite.Scalar("SELECT group_concat(MessageOnInvoice, '|') FROM (SELECT MessageOnInvoice FROM Client WHERE ClientID IN ('T18C1', 'T18C2') ORDER BY ClientID)"))
    End Sub

    ' The logo: a .bmp is stored and frmCompanyLogo serves it shrunk, as a JPEG; another file type
    ' gets the page's message, and Remove clears it.
    <Fact>
    Public Sub TheCompanyLogoIsAddedShownAndRemoved()
        LoginSite.Execute("DELETE FROM Company")
        LoginSite.Execute("INSERT INTO Company (CoName) VALUES ('T18 Works')")
        Dim lsPage As String = PostFile("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "cmdAddLogo", "myFile", "t18note.txt", Text.Encoding.UTF8.GetBytes("not a picture"))
        Assert.Contains("Please select either .bmp or .jpg file.", lsPage)
        PostFile("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "cmdAddLogo", "myFile", "t18logo.bmp", BmpBytes())
        Assert.Equal("blob", LoginSite.Scalar("SELECT typeof(CompanyLogo) FROM Company"))
        Assert.Contains("JFIF", LoginSite.GetPage("Company/frmCompanyLogo.aspx", mcSession))
        LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "lnkRemove", mcSession)
        Assert.Equal("null", LoginSite.Scalar("SELECT typeof(CompanyLogo) FROM Company"))
    End Sub

    ' The closing date takes the closing-date password that Global Settings sets: a wrong one keeps
    ' the stored date and says so, and so does a Save that skips the password.
    <Fact>
    Public Sub TheClosingDateNeedsThePasswordGlobalSettingsSets()
        LoginSite.Execute("DELETE FROM Company")
        LoginSite.Execute("INSERT INTO Company (CoName, ClosingDate) VALUES ('T18 Works', '1900-01-01 00:00:00')")
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'GENERAL_CLOSINGPASSWORD'")
        Dim lsPage As String = LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", LoginSite.GetPage("ApplicationSettings/GlobalSettings.aspx", mcSession), "lnkSetClosingDatePassword", mcSession)
        lsPage = LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", lsPage, "lnkChangePassOk", mcSession, "txtNewPass=close18", "txtConfirmPass=close19")
        Assert.Contains("are not matching", lsPage)
        LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", lsPage, "lnkChangePassOk", mcSession, "txtNewPass=close18", "txtConfirmPass=close18")
        lsPage = LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "!btnClosingDateOk", mcSession, "txtClosingDate=6/30/2026", "txtClosingDatePassword=wrong")
        Assert.Contains("Invalid Password!", lsPage)
        Assert.Equal("1900-01-01", LoginSite.Scalar("SELECT substr(ClosingDate, 1, 10) FROM Company"))
        ' With the password asked for (Global Settings' box), the plain Save keeps the stored date too.
        LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('GENERAL_CLOSINGDATEPWD', '-1')")
        LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "lnkSave", mcSession, "txtClosingDate=6/30/2026")
        LoginSite.Execute("UPDATE BQSTable SET ParamValue = '0' WHERE ParamName = 'GENERAL_CLOSINGDATEPWD'")
        Assert.Equal("1900-01-01", LoginSite.Scalar("SELECT substr(ClosingDate, 1, 10) FROM Company"))
        LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "!btnClosingDateOk", mcSession, "txtClosingDate=6/30/2026", "txtClosingDatePassword=close18")
        Assert.Equal("2026-06-30", LoginSite.Scalar("SELECT substr(ClosingDate, 1, 10) FROM Company"))
    End Sub

    ' The licence page, where the company page's License link goes: keys that the licence library
    ' refuses are refused, blank keys get the page's message, and nothing is stored.
    <Fact>
    Public Sub TheLicencePageRefusesKeys()
        Dim lsPage As String = LoginSite.PostBack("Company/frmComp.aspx", LoginSite.GetPage("Company/frmComp.aspx", mcSession), "lnkLicense", mcSession)
        Assert.Contains("id=""txtLicKey""", lsPage)
        Assert.Contains("cannot be blank", LoginSite.PostBack("Company/frmlicense.aspx", lsPage, "lnkValidate", mcSession))
        Assert.Contains("Invalid License Key", LoginSite.PostBack("Company/frmlicense.aspx", lsPage, "lnkSave", mcSession, "txtCompName=T18 Works", "txtLicKey=T18-1234", "txtRegKey=T18-5678"))
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM BQLicense"))
    End Sub

    ' Global settings: a save stores the interest terms, decimal places and invoice reference
    ' method, and writes the week's saved queries again.
    <Fact>
    Public Sub GlobalSettingsSaveStoresTheSettings()
        Dim lsPage As String = LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", LoginSite.GetPage("ApplicationSettings/GlobalSettings.aspx", mcSession), "lnkSave", mcSession,
                                                  "txtInterestRate=1.5", "txtIntrestDays=45", "ddDecNo=3", "ddCalculationMethod=RF Creditor Reference")
        Assert.Contains("Data Saved Successfully.", lsPage)
        Assert.Equal("3|1.5|45", LoginSite.Scalar("SELECT group_concat(ParamValue, '|') FROM (SELECT ParamValue FROM BQSTable WHERE ParamName IN ('INTEREST_RATE', 'INTEREST_DAYS', 'MISC_DECIMAL_PLACES') ORDER BY ParamName DESC)"))
        Assert.Equal("RF Creditor Reference", LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'GENERAL_ELECTRONIC_INVOICE_CALC_METHOD'"))
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM sqlite_master WHERE type = 'view' AND name LIKE 'EPD%Details'"))
        LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", lsPage, "lnkSave", mcSession, "ddDecNo=2", "ddCalculationMethod=137 Method")
    End Sub

    ' Preferences: the e-mail body of the chosen kind is saved; Migrate moves last version's rows
    ' to this version's names, over a current row of the same name.
    <Fact>
    Public Sub PreferencesSaveAndMigrate()
        Dim lsPage As String = LoginSite.GetPage("ApplicationSettings/UserPreference.aspx", mcSession)
        lsPage = LoginSite.PostBack("ApplicationSettings/UserPreference.aspx", lsPage, "rReports", mcSession, "EmailBody=rReports")
        LoginSite.PostBack("ApplicationSettings/UserPreference.aspx", lsPage, "lnkSave", mcSession, "txtEmailBdyReports=T18 report body", "ddAutoFillSimpleTECount=20")
        Assert.Equal("T18 report body", LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_EMAIL_MESSAGEREPORTS'"))
        LoginSite.Execute("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2014_T18A_CLIENT_FILTERS', 'Old'), ('BQWS2014_T18B_PROJECT_FILTERS', 'Older'), ('BQWS2015_T18B_PROJECT_FILTERS', 'New')")
        LoginSite.PostBack("ApplicationSettings/UserPreference.aspx", LoginSite.GetPage("ApplicationSettings/UserPreference.aspx", mcSession), "!btnMigrate", mcSession)
        Assert.Equal("Old|Older", LoginSite.Scalar("SELECT group_concat(ParamValue, '|') FROM (SELECT ParamValue FROM BQSTable WHERE ParamName IN ('BQWS2015_T18A_CLIENT_FILTERS', 'BQWS2015_T18B_PROJECT_FILTERS') ORDER BY ParamName)"))
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM BQSTable WHERE ParamName LIKE 'BQWS2014_T18%'"))
    End Sub

    ' Password page: the old password must match, the new one twice; then the user logs in with it.
    <Fact>
    Public Sub ThePasswordPageChangesTheUsersPassword()
        NewEmployee("T18PWD", "old18")
        Dim lcUser As System.Net.CookieContainer = LoginSite.LoggedIn("T18PWD", "old18")
        Dim lsPage As String = LoginSite.GetPage("ApplicationSettings/changePwd.aspx", lcUser)
        Assert.Contains("incorrect 'Old Password'", LoginSite.PostBack("ApplicationSettings/changePwd.aspx", lsPage, "lnkSave", lcUser, "txtPW=bad", "txtNewPwd=new18", "txtConfirmPwd=new18"))
        Assert.Contains("are not matching", LoginSite.PostBack("ApplicationSettings/changePwd.aspx", lsPage, "lnkSave", lcUser, "txtPW=old18", "txtNewPwd=new18", "txtConfirmPwd=new19"))
        Assert.Contains("Password changed successfully.", LoginSite.PostBack("ApplicationSettings/changePwd.aspx", lsPage, "lnkSave", lcUser, "txtPW=old18", "txtNewPwd=new18", "txtConfirmPwd=new18"))
        Assert.Throws(Of InvalidOperationException)(Function() LoginSite.LoggedIn("T18PWD", "old18"))
        LoginSite.LoggedIn("T18PWD", "new18")
    End Sub

    ' Security, from the employee form's link: the employee's rights show, an unticked right is
    ' saved for the first module, and a password change is stored.
    <Fact>
    Public Sub SecuritySavesAnEmployeesRightsAndPassword()
        NewEmployee("T18SEC", "sec18")
        For liModule As Integer = 1 To 74
            LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (" & liModule & ", 'T18SEC', '1|1|1|1|1|1|1|1|')")
        Next
        Const lsUrl As String = "Security/FrmSecurity.aspx?FromEmployee=True&EmployeeID=T18SEC"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Contains("value=""T18SEC""", lsPage)
        Dim lsFirstModule As String = Regex.Match(lsPage, "Select</a></td><td>(\d+)</td>").Groups(1).Value
        Dim lsRight2 As String = Regex.Match(lsPage, "name=""(grdAccessName\$ctl\d+\$CheckBox2)""").NextMatch().Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage.Replace("name=""" & lsRight2 & """", "name=""unticked"""), "lnkSave", mcSession)
        Assert.StartsWith("1|0|", LoginSite.Scalar("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'T18SEC' AND ModuleID = " & lsFirstModule))
        Assert.Equal("Custom", LoginSite.Scalar("SELECT EmpNSS FROM Employee WHERE EmployeeID = 'T18SEC'"))
        LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "lnkChange", mcSession, "txtPassword=sec19", "txtReType=sec19", "HiddenField3=true")
        LoginSite.LoggedIn("T18SEC", "sec19")
    End Sub

    ' Security profiles: a built-in profile is saved under a new name, which a reserved name can't be.
    <Fact>
    Public Sub SecurityProfilesAreSavedUnderANewName()
        LoginSite.Execute("DELETE FROM EmpSecurityTemplate WHERE SettingName = 'T18 Profile'")
        Dim lsPage As String = LoginSite.PostBack("Security/FrmSecurity.aspx", LoginSite.GetPage("Security/FrmSecurity.aspx", mcSession), "lnkSave", mcSession)
        Assert.Contains("reserved template name", LoginSite.PostBack("Security/FrmSecurity.aspx", lsPage, "lnkTemplateNameOk", mcSession, "txtTemplateName=Default"))
        LoginSite.PostBack("Security/FrmSecurity.aspx", lsPage, "lnkTemplateNameOk", mcSession, "txtTemplateName=T18 Profile")
        Assert.NotEqual("0", LoginSite.Scalar("SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName = 'T18 Profile'"))
    End Sub

    ' User management: unticking a web user removes it; ticking one more than the licences allow
    ' (none are bought here) is refused with the page's message.
    <Fact>
    Public Sub UserManagementRemovesAndRefusesWebUsers()
        NewEmployee("T18WEB", "web18")
        LoginSite.Execute("INSERT OR REPLACE INTO WebUsers (EmployeeID, Misc1, ProductID) VALUES ('T18WEB', 'WS2015E', 'WS2015E')")
        Dim lsPage As String = LoginSite.PostBack("UserManagement.aspx", LoginSite.GetPage("UserManagement.aspx", mcSession), "ddRows", mcSession, "ddRows=100")
        Dim lsBox As String = Regex.Match(lsPage, "<input[^>]*name=""([^""]*ichkWebUsers)""[^>]*>(?:(?!<tr).)*?>T18WEB<", RegexOptions.Singleline).Groups(1).Value
        Assert.Matches("checked[^>]*name=""" & Regex.Escape(lsBox) & """|name=""" & Regex.Escape(lsBox) & """[^>]*checked", lsPage)
        LoginSite.PostBack("UserManagement.aspx", lsPage.Replace("name=""" & lsBox & """", "name=""unticked"""), "ilnkbtnSave", mcSession)
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM WebUsers WHERE EmployeeID = 'T18WEB'"))
        lsPage = LoginSite.PostBack("UserManagement.aspx", LoginSite.GetPage("UserManagement.aspx", mcSession), "ddRows", mcSession, "ddRows=100")
        Assert.Contains("Number of purchased licenses", LoginSite.PostBack("UserManagement.aspx", lsPage, "ilnkbtnSave", mcSession, lsBox & "=on"))
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM WebUsers WHERE EmployeeID = 'T18WEB'"))
    End Sub

    ' Log viewer: this month's log lines are listed, and Delete removes the chosen one from the file.
    <Fact>
    Public Sub TheLogViewerListsAndDeletesEntries()
        Dim lsSite As String = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(LoginSite.Scalar("SELECT file FROM pragma_database_list")))
        Dim lsLog As String = IO.Path.Combine(lsSite, "Company.mdb_Log_WS2015_" & Today.Month & Today.Year & ".txt")
        Dim lsFirst As String = Today.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture) & " 8:00:00 AM"
        IO.File.WriteAllText(lsLog, lsFirst & "~ö~T18LOG~ö~Client~ö~New~ö~T18C1~ö~" & vbLf &
                             Today.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture) & " 9:00:00 AM~ö~T18LOG~ö~Client~ö~Modify~ö~T18C1~ö~" & vbLf)
        Try
            Dim lsPage As String = LoginSite.GetPage("Logviewer.aspx", mcSession)
            Assert.Equal(2, Regex.Matches(lsPage, ">T18LOG<").Count)
            Dim lsDelete As String = Regex.Match(lsPage, "8:00:00 AM</td><td>T18LOG</td>.*?(gridLogviewer\$ctl\d+\$lnkDeleteRow)", RegexOptions.Singleline).Groups(1).Value
            LoginSite.PostBack("Logviewer.aspx", lsPage, lsDelete, mcSession)
            Assert.DoesNotContain("8:00:00 AM", IO.File.ReadAllText(lsLog))
            Assert.Contains("Modify", IO.File.ReadAllText(lsLog))
        Finally
            IO.File.Delete(lsLog)
        End Try
    End Sub

    ' Notifications of an allocation line: a subscriber is added (an empty one is refused), edited
    ' and deleted.
    <Fact>
    Public Sub NotificationSubscribersAreAddedEditedAndDeleted()
        Const lsUrl As String = "Project/NotificationSubscribers.aspx?LineID=6a0e1c01-1800-4000-8000-000000000018"
        LoginSite.Execute("DELETE FROM NotificationMembers WHERE LinkedRecordID = '{6A0E1C01-1800-4000-8000-000000000018}'")
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Dim lsRow As String = Regex.Match(lsPage, "name=""(grdNotification\$ctl\d+)\$txtNewEmpID""").Groups(1).Value
        Assert.Contains("Please enter all the required fields.", LoginSite.PostBack(lsUrl, lsPage, lsRow & "$imgInsertButton", mcSession))
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsRow & "$imgInsertButton", mcSession, lsRow & "$txtNewEmpID=T18EMP", lsRow & "$ddlNewHow=Email")
        Assert.Equal("T18EMP|1|1", LoginSite.Scalar("SELECT EmployeeID || '|' || NotificationMethod || '|' || NotifyUpon FROM NotificationMembers WHERE LinkedRecordID = '{6A0E1C01-1800-4000-8000-000000000018}'"))
        lsRow = Regex.Match(lsPage, "(grdNotification\$ctl\d+)\$imgEditButton").Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsRow & "$imgEditButton", mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsRow & "$imgUpdateButton", mcSession, lsRow & "$txtEditEmpID=SUPERVISOR", lsRow & "$ddlEditWhen=Upon Completion")
        Assert.Equal("SUPERVISOR|2", LoginSite.Scalar("SELECT EmployeeID || '|' || NotifyUpon FROM NotificationMembers WHERE LinkedRecordID = '{6A0E1C01-1800-4000-8000-000000000018}'"))
        LoginSite.PostBack(lsUrl, lsPage, lsRow & "$imgDeleteButton", mcSession)
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM NotificationMembers WHERE LinkedRecordID = '{6A0E1C01-1800-4000-8000-000000000018}'"))
    End Sub

    ' Attachments of a client: a file uploaded where the attach link opens is listed, opened by its
    ' link, renamed and removed; a program file (.exe) is refused.
    <Fact>
    Public Sub AnAttachmentIsUploadedListedOpenedAndRemoved()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('T18C3', 'C three', 'Active')")
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE LinkedRecordID = 'T18C3'")
        Const lsUpload As String = "FileAttach/UploadFile.aspx?ID=T18C3&Type=4"
        PostFile(lsUpload, LoginSite.GetPage(lsUpload, mcSession), "cmdAttach", "myFile", "t18first.txt", Text.Encoding.UTF8.GetBytes("first T18 file"))
        PostFile(lsUpload, LoginSite.GetPage(lsUpload, mcSession), "cmdAttach", "myFile", "t18second.txt", Text.Encoding.UTF8.GetBytes("second T18 file"))
        Assert.Contains("This type of file cannot be attached.", PostFile(lsUpload, LoginSite.GetPage(lsUpload, mcSession), "cmdAttach", "myFile", "t18setup.exe", Text.Encoding.UTF8.GetBytes("third T18 file")))
        Assert.Equal("True", LoginSite.Scalar("SELECT HasLinkedFiles FROM Client WHERE ClientID = 'T18C3'"))
        Const lsList As String = "FileAttach/FileAttach.aspx?ID=T18C3&Type=4"
        Dim lsPage As String = LoginSite.GetPage(lsList, mcSession)
        Dim lsLinks As MatchCollection = Regex.Matches(lsPage, "href=""(FileAttach\.aspx\?FID=[^""]*)"">(t18\w+\.txt)<")
        Assert.Equal(2, lsLinks.Count)
        Assert.StartsWith(If(lsLinks(0).Groups(2).Value.StartsWith("t18first"), "first", "second") & " T18 file", LoginSite.GetPage("FileAttach/" & lsLinks(0).Groups(1).Value, mcSession))
        LoginSite.PostBack(lsList, lsPage, "gridFileAttach", mcSession, "__EVENTARGUMENT=Select$0", "gridFileAttach$ctl02$txtDescription=T18 renamed")
        Assert.Equal("1", LoginSite.Scalar("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = 'T18C3' AND Description = 'T18 renamed'"))
        LoginSite.PostBack(lsList, LoginSite.GetPage(lsList, mcSession), "gridFileAttach", mcSession, "__EVENTARGUMENT=Delete$1")
        Assert.Equal("1", LoginSite.Scalar("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = 'T18C3'"))
    End Sub

    ' The attachments page's attach link hands the attachment type on to the upload window as a URL
    ' value, an apostrophe in it included.
    <Fact>
    Public Sub TheAttachLinkCarriesTheTypeAsAURLValue()
        Assert.Contains("&amp;Type=4%27&#39;,&#39;FileUpload&#39;", LoginSite.GetPage("FileAttach/FileAttach.aspx?ID=T18C3&Type=4'", mcSession))
    End Sub

    ' A dashboard chart shows, through the chart stand-in, the billable hours entered per month.
    <Fact>
    Public Sub TheTimeChartShowsTheHoursEntered()
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'T18CHT'")
        LoginSite.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBill) VALUES " &
                          "('{A1800000-0000-4000-8000-000000000001}', 'T18CHT', 'T18P', '2025-03-10 00:00:00', 5, 5, -1), ('{A1800000-0000-4000-8000-000000000002}', 'T18CHT', 'T18P', '2025-04-12 00:00:00', 3, 3, -1)")
        Dim lsPage As String = LoginSite.GetPage("TE/chart.aspx?ReportName=Billable%20Hours&Year=2025&ID=T18CHT", mcSession)
        Assert.Contains("Billable Hours - 2025", lsPage)
        ' DateValue's month reads as a date, which the chart names by its month.
        Assert.Matches("Mar</th><td>5</td>(?s:.*)Apr</th><td>3</td>", lsPage)
    End Sub

    ' The list engine that the list windows' scripts call: a client list as JSON, its sort turned
    ' over by a second request.
    <Fact>
    Public Sub TheListHandlerAnswersAndSorts()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('T18C1', 'C one', 'Active'), ('T18C2', 'C two', 'Active')")
        Dim lsList As String = LoginSite.GetPage("ListHandler.ashx?txtBx=5&ReqObj=0", mcSession)
        Assert.StartsWith("[{""CustomString"":", lsList)
        Assert.True(lsList.IndexOf("""ID"":""T18C1""") < lsList.IndexOf("""ID"":""T18C2"""), lsList)
        lsList = LoginSite.GetPage("JAY_List.ashx?SortBy=ID", mcSession)
        Assert.True(lsList.IndexOf("""ID"":""T18C2""") < lsList.IndexOf("""ID"":""T18C1"""), lsList)
    End Sub

End Class
