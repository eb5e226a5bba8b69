' Pages that the code opens and no file held, through the running site behind
' the login: each opened from the URL its link writes and posted back as a browser does. The test
' data uses IDs that begin with G1.
<Collection("Site")>
Public Class LinkedPagesSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('G1TC1', 'G1Findable Works', 'Active'), ('G1TC2', 'G1Findable Two', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, EmployeeID, ProjectStatus) VALUES ('G1TP1', 'G1 build', 'G1TC1', 'G1TM1', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('G1TM1', 'Manager', 'Active', 0)")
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

    ' The name of the control ending in psSuffix in the grid row that shows psText.
    Private Shared Function RowControl(ByVal psPage As String, ByVal psText As String, ByVal psSuffix As String) As String
        For Each lmRow As Match In Regex.Matches(psPage, "<tr.*?</tr>", RegexOptions.Singleline)
            If Not lmRow.Value.Contains(">" & psText & "<") Then Continue For
            Dim lmName As Match = Regex.Match(lmRow.Value, "__doPostBack\(&#39;([^&]*\$" & Regex.Escape(psSuffix) & ")&#39;")
            If lmName.Success Then Return lmName.Groups(1).Value
        Next
        Throw New InvalidOperationException("no row " & psText & " with " & psSuffix)
    End Function

    ' The page that a main menu entry loads (pageLoadfromTabs of the entry's id).
    Private Function MenuPage(ByVal psEntry As String) As String
        Dim lsMain As String = WebUtility.HtmlDecode(Open("wbFrmMain.aspx"))
        Return Regex.Match(lsMain, "id=""" & psEntry & """ href=""javascript:pageLoadfromTabs\('([^']*)'").Groups(1).Value
    End Function

    ''' <summary>The menu's Receive Items and Receive Items and Create Bill entries open the receiving
    ''' page, the second with its Create Vendor Bill box ticked.</summary>
    <Fact>
    Public Sub TheReceiveItemsEntriesOpenTheReceivingPage()
        Dim lsPlain As String = Open(MenuPage("tab_receiveitem"))
        Dim lsCreateBill As String = Open(MenuPage("tab_receiveitemandcreatebill"))
        Assert.Contains("name=""ChkBxCreateVndrBill"" />", lsPlain)
        Assert.Contains("name=""ChkBxCreateVndrBill"" checked=""checked""", lsCreateBill)
    End Sub

    ''' <summary>The journal opened from a project's link saves a note on that project, the client's
    ''' and the manager's links list it, and an invoice's link stores and reopens its own note.</summary>
    <Fact>
    Public Sub TheJournalWorksOnTheRecordItsLinkNames()
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID = 'G1TP1'")
        Const Project As String = "Project/ProjectJournal.aspx?jProjectID=G1TP1&ViewBy=4"
        Post(Project, Post(Project, Open(Project), "lnkNew"), "lnkNewJournalSave", "txtNewJournalNote=G1 survey booked")
        Assert.Equal("4", Value("SELECT JType FROM ProjectJournal WHERE ProjectID = 'G1TP1' AND Notes = 'G1 survey booked'"))
        Assert.Contains("G1 survey booked", Open("Project/ProjectJournal.aspx?jClientID=G1TC1&ViewBy=0"))
        Assert.Contains("G1 survey booked", Open("Project/ProjectJournal.aspx?jEmployeeID=G1TM1&ViewBy=2"))
        Const Invoice As String = "Project/ProjectJournal.aspx?jProjectID=G1TP1&jLinkID=G1TINV1&JType=5"
        Post(Invoice, Open(Invoice), "lnkNewJournalSave", "txtNewJournalNote=G1 invoice sent")
        Assert.Equal("G1TP1|5", Value("SELECT ProjectID || '|' || JType FROM ProjectJournal WHERE LinkID = 'G1TINV1'"))
        Assert.Contains("G1 invoice sent</textarea>", Open(Invoice))
    End Sub

    ''' <summary>The statement template picker of the project page (FolderList at the root) lists the
    ''' reports folder's folders, a folder's reports on expanding it, and hands the picked one back;
    ''' a node whose path leads up out of the reports folder (..) lists nothing.</summary>
    <Fact>
    Public Sub TheTemplatePickerListsAndHandsBackAReport()
        Dim lsIni As String = IO.File.ReadAllText(IO.Path.Combine(LoginSite.Site, "Setting", "BQWEBIS2015.ini"))
        Dim lsFolder As String = IO.Path.Combine(Regex.Match(lsIni, "ReportsPath=(.*)").Groups(1).Value.Trim().Replace("\", "/"), "G1Layouts")
        IO.Directory.CreateDirectory(lsFolder)
        IO.File.WriteAllText(IO.Path.Combine(lsFolder, "G1 Statement.rpt"), "")
        Try
            Const Picker As String = "FolderList.aspx?frm=Statements&txtBox=txtStatFile&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False"
            Dim lsPage As String = Open(Picker)
            Dim lsNode As String = Regex.Match(lsPage, "__doPostBack\(&#39;tv&#39;,&#39;sel\|([0-9_]+)&#39;\)"">G1Layouts</a>").Groups(1).Value
            Assert.NotEqual("", lsNode)
            Dim lsFiles As String = Post(Picker, lsPage, "", "__CALLBACKID=tv", "__CALLBACKPARAM=" & lsNode & "|G1Layouts||||")
            Dim lsFile As String = Regex.Match(lsFiles, "sel\|([0-9_]+)&#39;\)""[^>]*>G1 Statement\.rpt<").Groups(1).Value
            ' The callback's answer starts with the event validation that takes in the new nodes
            ' (length|value), which the tree's script puts into the page.
            Dim lmValidation As Match = Regex.Match(lsFiles, "^(\d+)\|")
            Dim lsValidation As String = lsFiles.Substring(lmValidation.Length, CInt(lmValidation.Groups(1).Value))
            Dim lsPicked As String = Post(Picker, lsPage, "tv", "__EVENTARGUMENT=sel|" & lsFile, "tv_PopulatedStates=|" & lsNode & "|", "__EVENTVALIDATION=" & lsValidation)
            Assert.Contains("updateWin('G1Layouts\\G1 Statement.rpt','txtStatFile')", lsPicked)
            Assert.DoesNotContain(">App_Data<", Post(Picker, lsPage, "", "__CALLBACKID=tv", "__CALLBACKPARAM=" & lsNode & "|..||||"))
        Finally
            IO.Directory.Delete(lsFolder, True)
        End Try
    End Sub

    ''' <summary>Find's result page lists the clients and the expense codes found by keyword, each
    ''' linking to its record (the expense code's link opens it in the form); a keyword that finds
    ''' nothing gets the page's message.</summary>
    <Fact>
    Public Sub FindListsWhatItFoundWithLinks()
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription) VALUES ('G1TF:', 'G1TF', '', 'G1Findable fare')")
        Dim lsFind As String = Post("Wbfrm_Find.aspx", Open("Wbfrm_Find.aspx"), "lb_DataTables", "lb_DataTables=Client")
        Dim lsResult As String = Post("Wbfrm_Find.aspx", lsFind, "cmdSearch", "ckb_1=on", "txt_keyword1=G1Findable", "chk_optall=All")
        Assert.Contains("2 record(s) found.", lsResult)
        Assert.Contains("pageLoadfromTabs(&#39;Client/client_Edit.aspx?ClientID=G1TC2&#39;", lsResult)
        lsFind = Post("Wbfrm_Find.aspx", Open("Wbfrm_Find.aspx"), "lb_DataTables", "lb_DataTables=Expense")
        lsResult = WebUtility.HtmlDecode(Post("Wbfrm_Find.aspx", lsFind, "cmdSearch", "ckb_1=on", "txt_keyword1=G1Findable", "chk_optall=All"))
        Dim lsLink As String = Regex.Match(lsResult, "pageLoadfromTabs\('(ExpenseCode/[^']*)'").Groups(1).Value
        Assert.Equal("ExpenseCode/ExpenseCode.aspx?ExpenseID=G1TF%3A", lsLink)
        Assert.Contains("value=""G1Findable fare""", Open(lsLink))
        Assert.Contains("No matching records found.", Post("Wbfrm_Find.aspx", lsFind, "cmdSearch", "ckb_1=on", "txt_keyword1=G1Nowhere", "chk_optall=All"))
    End Sub

    ''' <summary>The expense codes page, opened from the menu, saves two codes, updates one opened
    ''' from the list and deletes it; a code without a description, an ID in use, and deleting a
    ''' code the expense log uses end in the page's messages.</summary>
    <Fact>
    Public Sub ExpenseCodesAreSavedUpdatedAndDeleted()
        LoginSite.Execute("DELETE FROM Expense WHERE ExpID LIKE 'G1TE%'")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE ExpID LIKE 'G1TE%'")
        Dim lsUrl As String = MenuPage("tab_expense")
        Assert.Equal("ExpenseCode/ExpenseCode.aspx", lsUrl)
        Dim lsPage As String = Post(lsUrl, Post(lsUrl, Open(lsUrl), "lnkNew"), "lnkSave", "txtexpcode=G1TE1", "txtexpsub=AIR", "txtexpdesc=Air fare", "txtexpcost=200", "txtexpmarkup=10", "chkReimbursable=on")
        lsPage = Post(lsUrl, Post(lsUrl, lsPage, "lnkNew"), "lnkSave", "txtexpcode=G1TE2", "txtexpdesc=Meals", "txtexpcost=30")
        Assert.Equal("G1TE1|AIR|Air fare|200.0|10.0|-1|-1", Value("SELECT ExpCode || '|' || ExpSub || '|' || ExpDescription || '|' || ExpCost || '|' || ExpMarkup || '|' || ExpBillable || '|' || Reimbursable FROM Expense WHERE ExpID = 'G1TE1:AIR'"))
        Assert.Contains("Code and Description are required fields.", Post(lsUrl, Post(lsUrl, lsPage, "lnkNew"), "lnkSave", "txtexpcode=G1TE3"))
        Assert.Contains("ID already exists.", Post(lsUrl, Post(lsUrl, lsPage, "lnkNew"), "lnkSave", "txtexpcode=G1TE2", "txtexpdesc=Again"))
        lsPage = Post(lsUrl, lsPage, RowControl(lsPage, "G1TE2:", "lnk_ExpID"))
        Assert.Contains("value=""Meals""", lsPage)
        lsPage = Post(lsUrl, lsPage, "lnkUpdate", "txtexpdesc=Team meals", "chkinactive=on")
        Assert.Equal("Team meals|-1", Value("SELECT ExpDescription || '|' || IsInActive FROM Expense WHERE ExpID = 'G1TE2:'"))
        lsPage = Post(lsUrl, lsPage, RowControl(lsPage, "G1TE2:", "imgDeleteButton"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Expense WHERE ExpID = 'G1TE2:'"))
        LoginSite.Execute("INSERT INTO ExpenseLog (ELID, ExpID, EmployeeID) VALUES ('{61e00000-0000-4000-8000-000000000001}', 'G1TE1:AIR', 'SUPERVISOR')")
        Assert.Contains("You cannot delete it.", Post(lsUrl, lsPage, RowControl(lsPage, "G1TE1:AIR", "imgDeleteButton")))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM Expense WHERE ExpID = 'G1TE1:AIR'"))
    End Sub

    ''' <summary>The batch change that the expense codes page opens changes the cost, markup and
    ''' description of the codes picked (the cost and markup need the rights the page sets).</summary>
    <Fact>
    Public Sub TheExpenseBatchChangeChangesThePickedCodes()
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpCost, ExpMarkup) VALUES ('G1TB1:', 'G1TB1', '', 'One', 1, 0), ('G1TB2:', 'G1TB2', '', 'Two', 2, 0)")
        Dim lsList As String = WebUtility.HtmlDecode(Open("ExpenseCode/ExpenseCode.aspx"))
        Dim lsBatch As String = Regex.Match(lsList, "OpenBatchScreen\('\.\./(ExpenseCode/ExpenseCodesBatchChange\.aspx\?EIDs=)'").Groups(1).Value
        Assert.NotEqual("", lsBatch)
        lsBatch &= Uri.EscapeDataString(ChrW(254) & "G1TB1:" & ChrW(254) & "G1TB2:")
        Post(lsBatch, Open(lsBatch), "lnkSave", "chkCost=on", "hdnOriginalExpCost=7.5", "chkMU=on", "txtMU=12", "chkDescription=on", "txtDescription=Batched")
        Assert.Equal("Batched|7.5|12.0,Batched|7.5|12.0", Value("SELECT group_concat(ExpDescription || '|' || ExpCost || '|' || ExpMarkup) FROM Expense WHERE ExpID IN ('G1TB1:', 'G1TB2:')"))
    End Sub

    ''' <summary>A client's contacts, opened from the client page's contact link: two are saved, the
    ''' second opened from the list and updated as the main contact (the first is no longer),
    ''' then deleted; a contact without an ID and an ID in use end in the page's messages.</summary>
    <Fact>
    Public Sub ClientContactsAreSavedUpdatedAndDeleted()
        LoginSite.Execute("DELETE FROM ClientContact WHERE CliConID LIKE 'G1T%'")
        Open("Client/Client.aspx")
        Dim lsEdit As String = Open("Client/Client_Edit.aspx?ClientID=G1TC2&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1")
        Dim lsUrl As String = "Client/" & Regex.Match(lsEdit, "(ClientContact\.aspx\?cliID=G1TC2)&#39;").Groups(1).Value
        Dim lsPage As String = Post(lsUrl, Open(lsUrl), "lnkSave", "txtCliConID=G1TCC1", "txtFName=Ada", "txtLName=Lane", "txtEmail=ada@example.com", "chkMain=on")
        lsPage = Post(lsUrl, Post(lsUrl, lsPage, "lnkNew"), "lnkSave", "txtCliConID=G1TCC2", "txtFName=Bob", "txtCity=Lyon")
        Assert.Equal("G1TC2|Ada|Lane|ada@example.com|-1", Value("SELECT ClientID || '|' || CliConFName || '|' || CliConLName || '|' || CliConEmail || '|' || CliConMain FROM ClientContact WHERE CliConID = 'G1TCC1'"))
        Assert.Contains("ID are required fields.", Post(lsUrl, Post(lsUrl, lsPage, "lnkNew"), "lnkSave", "txtCliConID="))
        Assert.Contains("You have entered a duplicate", Post(lsUrl, Post(lsUrl, lsPage, "lnkNew"), "lnkSave", "txtCliConID=G1TCC1"))
        lsPage = Post(lsUrl, lsPage, RowControl(lsPage, "G1TCC2", "lnk_CliConID"))
        lsPage = Post(lsUrl, lsPage, "lnkUpdate", "txtCity=Rome", "chkMain=on")
        Assert.Equal("G1TCC1|0,G1TCC2|-1", Value("SELECT group_concat(CliConID || '|' || CliConMain) FROM (SELECT * FROM ClientContact WHERE ClientID = 'G1TC2' ORDER BY CliConID)"))
        Assert.Equal("Rome", Value("SELECT CliConCity FROM ClientContact WHERE CliConID = 'G1TCC2'"))
        Post(lsUrl, lsPage, RowControl(lsPage, "G1TCC2", "imgDeleteButton"))
        Assert.Equal("G1TCC1", Value("SELECT group_concat(CliConID) FROM ClientContact WHERE ClientID = 'G1TC2'"))
    End Sub

    ''' <summary>Clone of the contact open in the form opens the clone window, whose copy is stored
    ''' under the contact's client.</summary>
    <Fact>
    Public Sub AContactIsClonedUnderItsClient()
        LoginSite.Execute("DELETE FROM ClientContact WHERE CliConID IN ('G1TK1', 'G1TK2')")
        LoginSite.Execute("INSERT INTO ClientContact (CliConID, ClientID, CliConFName, CliConMain) VALUES ('G1TK1', 'G1TC1', 'Cy', -1)")
        Const Contacts As String = "Client/ClientContact.aspx?cliID=G1TC1"
        Dim lsPage As String = Open(Contacts)
        lsPage = WebUtility.HtmlDecode(Post(Contacts, lsPage, RowControl(lsPage, "G1TK1", "lnk_CliConID")))
        Dim lsClone As String = "Client/" & Regex.Match(lsPage, "window\.open\('\.\./Client/(ClientContactClone\.aspx)'").Groups(1).Value
        Dim lsCloned As String = Post(lsClone, Open(lsClone), "lnkSave", "txtCloneID=G1TK2")
        Assert.Contains("window.close()", lsCloned)
        Assert.Equal("G1TC1|Cy|0", Value("SELECT ClientID || '|' || CliConFName || '|' || CliConMain FROM ClientContact WHERE CliConID = 'G1TK2'"))
    End Sub

    ''' <summary>Linked documents open again with the period saved by Refresh, and list the files of
    ''' that period (All: an old file too), not of this month's dates.</summary>
    <Fact>
    Public Sub LinkedDocumentsOpenWithTheSavedPeriodsFiles()
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE LinkedRecordID = 'G1TPTO'")
        LoginSite.Execute("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, EmployeeID, LastUpdated) VALUES ('{61000000-0000-4000-8000-0000000000D1}', 'G1TPTO', 18, 'webdocs/g1old.txt', 'G1 old', 'SUPERVISOR', '2020-05-01 00:00:00')")
        Const lsUrl As String = "FileAttach/LinkedDocuments.aspx"
        Dim lsPage As String = Post(lsUrl, Open(lsUrl), "ddPeriod", "ddViewBy=Personal Time Off", "ddPeriod=All")
        Assert.Contains(">g1old.txt<", Post(lsUrl, lsPage, "lnkRefresh"))
        Assert.Contains(">g1old.txt<", Open(lsUrl))
    End Sub

End Class
