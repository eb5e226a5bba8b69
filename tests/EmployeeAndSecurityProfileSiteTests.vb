' Through the running site, behind
' the login: a new employee's state withholding, a security profile's rights, a new profile's right,
' an employee's password change, a profile saved over. The rows this file
' makes have IDs and names that start with F8; they are removed after each test.
<Collection("Site")>
Public Class EmployeeAndSecurityProfileSiteTests
    Implements IDisposable

    Private Const EmployeeView As String = "Employee/EmployeeView.aspx"
    Private Const Security As String = "Security/FrmSecurity.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>A new employee saved with a State W-2 ID and a State Withholding ID stores both.</summary>
    <Fact>
    Public Sub ANewEmployeeKeepsItsStateW2AndWithholdingIDs()
        LoginSite.PostBack(EmployeeView, LoginSite.GetPage(EmployeeView, mcSession), "lnkSave", mcSession,
                           "txtEmpID=F8EMP", "txtEmpFName=Fay", "txtEmpLName=Eighth", "txtEmpBR=100", "txtEmpCR=50",
                           "txtEmpStateW2=W2-F8", "txtStateWith=WH-F8")
        Assert.Equal("W2-F8|WH-F8", LoginSite.Scalar("SELECT EPStateW2ID || '|' || EPStatesWH FROM Employee WHERE EmployeeID = 'F8EMP'"))
    End Sub

    ''' <summary>An employee saved with the federal and state extra withholding left blank stores the
    ''' other changes and 0 for both.</summary>
    <Fact>
    Public Sub BlankExtraWithholdingSavesTheEmployee()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpBillRate, EmpCostRate) VALUES ('F8BLANK', 'Bo', 'Blank', 'Active', 0, 100, 50)")
        Const View As String = EmployeeView & "?EmployeeID=F8BLANK"
        LoginSite.PostBack(View, LoginSite.GetPage(View, mcSession), "lnkSave", mcSession, "txtEmpFedExtra=", "txtEmpStateExtra=", "txtEmpCity=Riga")
        Assert.Equal("Riga|0|0", LoginSite.Scalar("SELECT EmpCity || '|' || EPFedExtra || '|' || EPStateExtra FROM Employee WHERE EmployeeID = 'F8BLANK'"))
    End Sub

    ''' <summary>An employee whose ID holds an apostrophe is saved.</summary>
    <Fact>
    Public Sub AnEmployeeWhoseIDHoldsAnApostropheIsSaved()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpBillRate, EmpCostRate) VALUES ('F8O''BRIEN', 'Pat', 'O''Brien', 'Active', 0, 100, 50)")
        Const View As String = EmployeeView & "?EmployeeID=F8O%27BRIEN"
        LoginSite.PostBack(View, LoginSite.GetPage(View, mcSession), "lnkSave", mcSession, "txtEmpCity=Cork")
        Assert.Equal("Cork", LoginSite.Scalar("SELECT EmpCity FROM Employee WHERE EmployeeID = 'F8O''BRIEN'"))
    End Sub

    ''' <summary>A profile's module unticked and saved is still unticked when the profile is opened
    ''' again.</summary>
    <Fact>
    Public Sub AProfilesChangedRightReadsBackAfterReopening()
        LoginSite.Execute("INSERT OR REPLACE INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (0, 'F8PROFILE', @p0)", "|1|" & String.Concat(Enumerable.Repeat("1|", 74)))
        Const Budget As String = "<input[^>]*checked=""checked""[^>]*/></td><td>Budget</td>"
        Dim lsPage As String = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "txtEmployee", mcSession, "txtEmployee=F8PROFILE")
        Assert.Matches(Budget, lsPage)
        ' The user unticks Budget and saves.
        lsPage = Regex.Replace(lsPage, "(<input[^>]*)checked=""checked""([^>]*/></td><td>Budget</td>)", "$1$2")
        LoginSite.PostBack(Security, lsPage, "lnkSave", mcSession, "HiddenField4=1")
        lsPage = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "txtEmployee", mcSession, "txtEmployee=F8PROFILE")
        Assert.DoesNotMatch(Budget, lsPage)
        Assert.Matches("<input[^>]*checked=""checked""[^>]*/></td><td>Billing</td>", lsPage)
    End Sub

    ''' <summary>A profile made from Full Access on a fresh company keeps a Billing right unticked and
    ''' saved on it.</summary>
    <Fact>
    Public Sub ANewProfileKeepsABillingRightSavedOnIt()
        Const AllowToBill As String = "<input[^>]*checked=""checked""[^>]*/></td><td>03. Allow to Bill</td>"
        Dim lsPage As String = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "ddShowList", mcSession, "ddShowList=Security Profiles")
        lsPage = LoginSite.PostBack(Security, LoginSite.PostBack(Security, lsPage, "lnkSave", mcSession), "lnkTemplateNameOk", mcSession, "txtTemplateName=F8P2")
        lsPage = LoginSite.PostBack(Security, lsPage, "txtEmployee", mcSession, "txtEmployee=F8P2")
        Dim lsBilling As String = Regex.Match(lsPage, "(GrdModule\$ctl\d+\$ctl00)[^>]*>Select</a></td><td>4</td>").Groups(1).Value
        lsPage = LoginSite.PostBack(Security, lsPage, lsBilling, mcSession)
        Assert.Matches(AllowToBill, lsPage)
        ' The user unticks "03. Allow to Bill" and saves; the profile is opened again.
        LoginSite.PostBack(Security, Regex.Replace(lsPage, "(<input[^>]*)checked=""checked""([^>]*/></td><td>03. Allow to Bill</td>)", "$1$2"), "lnkSave", mcSession)
        lsPage = LoginSite.PostBack(Security, LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "ddShowList", mcSession, "ddShowList=Security Profiles"), "txtEmployee", mcSession, "txtEmployee=F8P2")
        lsPage = LoginSite.PostBack(Security, lsPage, lsBilling, mcSession)
        Assert.DoesNotMatch(AllowToBill, lsPage)
        Assert.Matches("<input[^>]*checked=""checked""[^>]*/></td><td>02. Allow Update</td>", lsPage)
    End Sub

    ''' <summary>Change Password asks from the employee's first showing, and OK stores the new encrypted
    ''' password in the module-0 row, its flags kept.</summary>
    <Fact>
    Public Sub ChangePasswordStoresTheNewPasswordOnItsFirstClick()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub, EmpNSS) VALUES ('F8PWD', 'Pwd', 'Active', 0, 'Default')")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'F8PWD', @p0)", WebSuite.mdlEncryption.DoEncrypt("F8OLD") & "|1|1|0|1|")
        Dim lsPage As String = LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "ddShowList", mcSession, "ddShowList=Employee")
        lsPage = LoginSite.PostBack(Security, lsPage, "txtEmployee", mcSession, "txtEmployee=F8PWD")
        ' The link's confirm fills HiddenField3; OK gives "true".
        Assert.Contains("document.getElementById('HiddenField3').value=confirm(", WebUtility.HtmlDecode(Regex.Match(lsPage, "<a[^>]*id=""lnkChange""[^>]*>").Value))
        LoginSite.PostBack(Security, lsPage, "lnkChange", mcSession, "txtPassword=F8New77", "txtReType=F8New77", "HiddenField3=true")
        Dim lsSettings As String = LoginSite.Scalar("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'F8PWD' AND ModuleID = 0")
        Assert.Equal("F8New77", WebSuite.mdlEncryption.DoDecrypt(lsSettings.Substring(0, lsSettings.IndexOf("|"c))))
        Assert.Equal("|1|1|0|1|", lsSettings.Substring(lsSettings.IndexOf("|"c)))
    End Sub

    ''' <summary>NSS's Save over a listed profile asks first; agreeing leaves one set of the profile's rows,
    ''' carrying the rights saved now.</summary>
    <Fact>
    Public Sub SavingOverAProfileAfterAgreeingLeavesOneSetOfItsRows()
        Const Nss As String = "NSS.aspx?ddShowList=Employee"
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub, EmpNSS) VALUES ('F8NSS', 'Nss', 'Active', 0, 'Default')")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'F8NSS', @p0)", WebSuite.mdlEncryption.DoEncrypt("F8NSS") & "|1|1|1|1|")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (4, 'F8NSS', '1|0|1|1|')")
        ' The Security page shows the employee, whose rights NSS saves.
        LoginSite.PostBack(Security, LoginSite.PostBack(Security, LoginSite.GetPage(Security, mcSession), "ddShowList", mcSession, "ddShowList=Employee"), "txtEmployee", mcSession, "txtEmployee=F8NSS")
        LoginSite.PostBack(Nss, LoginSite.GetPage(Nss, mcSession), "lnkSave", mcSession, "txtTemplate=F8P2")
        LoginSite.Execute("UPDATE SecurityTable SET Settings = '1|1|0|1|' WHERE EmployeeID = 'F8NSS' AND ModuleID = 4")
        Dim lsPage As String = LoginSite.GetPage(Nss, mcSession)
        ' Save's confirm, answered OK for a listed name, sets hddOverwriteTemplate to 1.
        Assert.Matches("hddOverwriteTemplate.*confirm\(", WebUtility.HtmlDecode(Regex.Match(lsPage, "<a[^>]*id=""lnkSave""[^>]*>").Value))
        LoginSite.PostBack(Nss, lsPage, "lnkSave", mcSession, "txtTemplate=F8P2", "hddOverwriteTemplate=1")
        Assert.Equal("1", LoginSite.Scalar("SELECT MAX(n) FROM (SELECT COUNT(*) AS n FROM EmpSecurityTemplate WHERE SettingName = 'F8P2' GROUP BY ModuleID)"))
        Assert.StartsWith("1|1|0|1|", LoginSite.Scalar("SELECT Settings FROM EmpSecurityTemplate WHERE SettingName = 'F8P2' AND ModuleID = 4"))
    End Sub

    ''' <summary>Refreshing the performance totals with a start date that is not a date says so.</summary>
    <Fact>
    Public Sub TotalsRefreshedWithAnUnreadableDateSaySo()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpBillRate, EmpCostRate) VALUES ('F8TOT', 'Tot', 'Als', 'Active', 0, 100, 50)")
        Const View As String = EmployeeView & "?EmployeeID=F8TOT"
        Dim lsPage As String = LoginSite.GetPage(View, mcSession)
        Dim lsFailed As String = LoginSite.PostBack(View, lsPage, "lnkRefresh", mcSession, "cmbDateShortCuts=Custom", "txtStartDate=F8nodate", "txtEndDate=12/31/2030")
        ' Refresh keeps the range for the user's next visit: the usual one is put back.
        LoginSite.PostBack(View, lsPage, "lnkRefresh", mcSession, "cmbDateShortCuts=This Year")
        Assert.Matches("BRINOMEXShowModalAlert\('Alert Panel','[^']*F8nodate", lsFailed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID LIKE 'F8%'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'F8%'")
        LoginSite.Execute("DELETE FROM EmpSecurityTemplate WHERE SettingName LIKE 'F8%'")
    End Sub

End Class
