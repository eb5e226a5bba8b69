' The billing and collection pages, through the running site behind the login: the
' panels that the code shows or hides hold their controls, and the pages' jobs still run through
' them. The test data uses IDs that begin with M39; the project's, W39MI:01, sorts after the projects
' that the time card's list test looks for on the list's first page.
<Collection("Site")>
Public Class CollectionAndBillingMarkupSiteTests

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

    ' Collections are for the Enterprise edition: after the licence page has refused a key they open.
    Private Sub AfterTheLicencePage()
        Post("Company/frmlicense.aspx", Open("Company/frmlicense.aspx"), "lnkValidate", "txtCompName=M39 Works", "txtLicKey=M39-KEY", "txtRegKey=M39-REG")
    End Sub

    ' A client and its project made through the project screens' New Client window and New.
    Private Function NewProject(ByVal psCode As String) As String
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", psCode & ":01")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", psCode & ":01")
        If LoginSite.Scalar("SELECT COUNT(*) FROM Client WHERE ClientID = 'M39C'") = "0" Then
            Post("Project/ProjectAddNewClient.aspx", Open("Project/ProjectAddNewClient.aspx"), "lnkOk", "txtCliID=M39C", "txtCliCom=M39 Works")
        End If
        Dim lsPage As String = Post("Project/ProjectEdit.aspx", Open("Project/ProjectEdit.aspx"), "txtClientAjax", "txtClientAjax=M39C", "txtCode=" & psCode, "txtPhase=01")
        Post("Project/ProjectEdit.aspx", lsPage, "lnkSave", "txtName=M39 " & psCode, "txtMangr=SUPERVISOR")
        Return psCode & ":01"
    End Function

    ' Manual Invoice's confirmation (Yes / No / Cancel) is not on the page until Process asks it;
    ' its No processes the invoice and the page is back without it.
    <Fact>
    Public Sub ManualInvoicesConfirmationShowsOnlyWhenProcessAsks()
        Const Url As String = "Billing/ManualInvoice.aspx"
        Dim lsProject As String = NewProject("W39MI")
        Dim lsPage As String = Post(Url, Open(Url), "txtProjectID", "txtProjectID=" & lsProject)
        Assert.DoesNotContain("name=""btnNo""", lsPage)
        lsPage = Post(Url, lsPage, "lnkAddItem", "grdManualInv$ctl02$txtNewDescription=M39 survey", "grdManualInv$ctl02$txtNewAmount=250")
        lsPage = Post(Url, lsPage, "lnkProcess", "txtDateFrom=4/1/2026", "txtDateTo=4/30/2026")
        Assert.Contains("name=""btnNo""", lsPage)
        Post(Url, lsPage, "!btnNo")
        Assert.Equal("250.0|-1", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || TransactionManInv FROM TransactionTable WHERE ProjectID = @p0", lsProject))
        Assert.DoesNotContain("name=""btnNo""", Open(Url))
    End Sub

    ' An invoice's collection journal lists its notes without the new-note form; opened for a new
    ' note it shows the form alone, which refuses an empty note and stores a typed one.
    <Fact>
    Public Sub CollectionJournalsNewNoteFormShowsOnlyForANewNote()
        AfterTheLicencePage()
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID = 'M39JP'")
        Dim lsList As String = Open("Collection/Collection_Journal.aspx?pInvNum=M39INV&jProjectID=M39JP")
        Assert.Contains("grdProjectJournal", lsList)
        Assert.DoesNotContain("txtNewJournalNote", lsList)
        Const Url As String = "Collection/Collection_Journal.aspx?jProjectID=M39JP&jLinkID=M39INV&JType=2&pOperation=New"
        Dim lsNew As String = Open(Url)
        Assert.Contains("txtNewJournalNote", lsNew)
        Assert.DoesNotContain("grdProjectJournal", lsNew)
        Assert.Contains("Note is required field", Post(Url, lsNew, "lnkNewJournalSave"))
        Post(Url, lsNew, "lnkNewJournalSave", "txtNewJournalNote=M39 left a message")
        Assert.Equal("M39INV|M39 left a message", LoginSite.Scalar("SELECT LinkID || '|' || Notes FROM ProjectJournal WHERE ProjectID = 'M39JP'"))
    End Sub

    ' Collections gives the class that the column chooser sets on its template columns its rule.
    <Fact>
    Public Sub CollectionsHidesTheColumnChoosersHiddenColumns()
        AfterTheLicencePage()
        Assert.Contains(".hiddenColumn { display: none; }", Open("Collection/CollectionInvoices.aspx"))
    End Sub

    ' The column chooser keeps its columns per user: another user's chooser window, opened without a
    ' column list, leaves this user's Save its own columns, the unticked Notes stored hidden.
    <Fact>
    Public Sub TheColumnChooserSavesItsOwnColumnsWhileAnotherUserOpensIt()
        AfterTheLicencePage()
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_CCGRIDIRCCCOLLECTIONINVOICES'")
        Post("Collection/CollectionInvoices.aspx", Open("Collection/CollectionInvoices.aspx"), "lnkColChooser")
        Dim lsChooser As String = Open("ColumnChooser.aspx")
        LoginSite.GetPage("ColumnChooser.aspx", LoginSite.LoggedIn("supervisor", "supervisor"))
        Post("ColumnChooser.aspx", Regex.Replace(lsChooser, "checked=""checked"" (/></td><td>Notes<)", "$1"), "lnkReturn")
        Assert.StartsWith("True,True,True,True,True,True,False,True,", LoginSite.Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_CCGRIDIRCCCOLLECTIONINVOICES'"))
    End Sub

End Class
