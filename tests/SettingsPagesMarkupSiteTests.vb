' Through the running site, behind the login: Global Settings' and Preferences' tab
' panels hold their tabs' fields and their tab buttons show captions, Global Settings' dialogs
' are rendered only once opened, and its save stores two settings and refuses an empty purchase
' order number.
<Collection("Site")>
Public Class SettingsPagesMarkupSiteTests

    ''' <summary>
    ''' Every GetPage and PostBack call in this class goes to this path, relative to the site's base
    ''' URL.
    ''' </summary>
    Private Const Settings As String = "ApplicationSettings/GlobalSettings.aspx"
    Private ReadOnly LoginSite As LoginSite
    ''' <summary>
    ''' This is a supervisor's cookie session. xUnit builds a new instance for each test, so each
    ''' test logs in afresh.
    ''' </summary>
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    <Fact>
    Public Sub GlobalSettingsTabsHoldTheirFieldsAndTheDialogsShowOnlyWhenOpened()
        ' This page is fetched with no dialog open, so the checks down to the next postback test
        ' the markup before any dialog is requested.
        Dim lsPage As String = LoginSite.GetPage(Settings, mcSession)
        Assert.Matches("<div id=""pnlTabMisc""[^>]*>\s*Billing and Miscellaneous", lsPage)
        Assert.Matches("<div id=""pnlTabSecurity""[^>]*>\s*Security", lsPage)
        Assert.Contains("id=""txtAgingPeriod""", Panel(lsPage, "pnlMisc"))
        Assert.Contains("Aging period (days)", Panel(lsPage, "pnlMisc"))
        Assert.Contains("id=""chkDCAACompliant""", Panel(lsPage, "pnlSecurity"))
        Assert.DoesNotContain("id=""txtAgingPeriod""", Panel(lsPage, "pnlSecurity"))
        ' Neither password box is in the markup yet, because the dialogs are rendered only once
        ' opened.
        Assert.DoesNotContain("id=""txtDCAAPass""", lsPage)
        Assert.DoesNotContain("id=""txtNewPass""", lsPage)
        ' Opening the DCAA password dialog renders txtNewPass. txtDCAAPass is still absent, so
        ' only the dialog asked for is rendered.
        lsPage = LoginSite.PostBack(Settings, lsPage, "lnkChangeDCAAPassword", mcSession)
        Assert.Contains("Confirm new password", lsPage)
        Assert.Contains("id=""txtNewPass""", lsPage)
        Assert.DoesNotContain("id=""txtDCAAPass""", lsPage)
        ' Closing from the page that shows the dialog removes its fields again.
        Assert.DoesNotContain("id=""txtNewPass""", LoginSite.PostBack(Settings, lsPage, "lnkChangePassClose", mcSession))
    End Sub

    <Fact>
    Public Sub GlobalSettingsSaveStoresTwoSettingsAndRefusesAnEmptyPurchaseOrderNumber()
        ' Every save below, including the one in Finally, is posted from this one fetched page and
        ' not from the previous save's response.
        Dim lsPage As String = LoginSite.GetPage(Settings, mcSession)
        Try
            Assert.Contains("Data Saved Successfully.", LoginSite.PostBack(Settings, lsPage, "lnkSave", mcSession, "txtAgingPeriod=37"))
            ' An aging period of 37 lands in BQSTable under FRMREPORTS_AGING.
            Assert.Equal("37", LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'FRMREPORTS_AGING'"))
            LoginSite.PostBack(Settings, lsPage, "lnkSave", mcSession, "ddDaysofWeek=MONDAY")
            Assert.Equal("MONDAY", LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'WEEK_WEEKBEGINDAY'"))
            ' The stored PO number is read before the refused save, so the check below proves an
            ' empty number leaves it unchanged.
            Dim lsPO As String = LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'PO_LASTPONUM'")
            Assert.Contains("Invalid Purchase Order Number within curly brackets.", LoginSite.PostBack(Settings, lsPage, "lnkSave", mcSession, "txtLastPurchaseOrderNo="))
            Assert.Equal(lsPO, LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'PO_LASTPONUM'"))
        Finally
            ' This puts back an aging period of 30 and SUNDAY even when an assertion above fails,
            ' so other tests in the Site collection meet those values.
            LoginSite.PostBack(Settings, lsPage, "lnkSave", mcSession, "txtAgingPeriod=30", "ddDaysofWeek=SUNDAY")
        End Try
    End Sub

    <Fact>
    Public Sub PreferencesTabsHoldTheirFields()
        Dim lsPage As String = LoginSite.GetPage("ApplicationSettings/UserPreference.aspx", mcSession)
        Assert.Matches("<div id=""pnlTabMore""[^>]*>\s*Notifications and More", lsPage)
        Assert.Contains("Notify me when time and expenses are submitted to me", Panel(lsPage, "pnlMoreMiddle"))
        Assert.Contains("id=""lnkClientFilter""", Panel(lsPage, "pnlFilterMiddle"))
        ' The notification checkbox must not show up in the time-entry tab's panel.
        Assert.DoesNotContain("id=""chkNotifyViaEmail""", Panel(lsPage, "pnlTEMiddle"))
    End Sub

End Class
