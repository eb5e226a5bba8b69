' Clients, vendors, employees, activity codes and the lists through the running site,
' behind the login: each page opened where the program links to it and posted back as a browser
' does. The test data uses IDs that begin with C13.
<Collection("Site")>
Public Class ClientsSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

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

    ' The name of the control ending in psSuffix in the grid row that shows psText.
    Private Shared Function RowControl(ByVal psPage As String, ByVal psText As String, ByVal psSuffix As String) As String
        For Each lmRow As Match In Regex.Matches(psPage, "<tr.*?</tr>", RegexOptions.Singleline)
            If Not lmRow.Value.Contains(">" & psText & "<") AndAlso Not lmRow.Value.Contains("value=""" & psText & """") Then Continue For
            Dim lmName As Match = Regex.Match(lmRow.Value, "(?:name=""|__doPostBack\(&#39;)([^""&]*\$" & Regex.Escape(psSuffix) & ")[""&]")
            If lmName.Success Then Return lmName.Groups(1).Value
        Next
        Throw New InvalidOperationException("no row " & psText & " with " & psSuffix)
    End Function

    ' The name of the control ending in psSuffix in the grid's footer (its last such control).
    Private Shared Function LastControl(ByVal psPage As String, ByVal psGrid As String, ByVal psSuffix As String) As String
        Return Regex.Matches(psPage, "(?:name=""|__doPostBack\(&#39;)(" & psGrid & "\$ctl\d+\$" & psSuffix & ")[""&]").Cast(Of Match)().Last().Groups(1).Value
    End Function

    Private Sub NewClient(ByVal psID As String, ByVal psCompany As String)
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = @p0", psID)
        Dim lsPage As String = Post("Client/Client.aspx", Open("Client/Client.aspx"), "lnkNew")
        Post("Client/Client_Edit.aspx", lsPage, "lnkSave", "txtCliID=" & psID, "txtCliCo=" & psCompany)
    End Sub

    ''' <summary>New then Save stores the client and comes back to the edit page; a second Save
    ''' and an ID in use end in the page's message; the list's row link opens the client and
    ''' Update stores what was typed, the custom field's box included.</summary>
    <Fact>
    Public Sub ClientNewSaveAndUpdate()
        LoginSite.Execute("DELETE FROM Client WHERE ClientID IN ('C13CL1', 'C13CL2')")
        Dim lsPage As String = Post("Client/Client.aspx", Open("Client/Client.aspx"), "lnkNew")
        lsPage = Post("Client/Client_Edit.aspx", lsPage, "lnkSave", "txtCliID=C13CL1", "txtCliCo=Acme", "txtOther1=North", "ddClientSalute=Mr.")
        Assert.DoesNotContain("Exception", lsPage)
        Assert.Equal("Acme|North|Mr.|Active", Value("SELECT ClientCompany || '|' || ClientOther1 || '|' || ClientMainSalt || '|' || Status FROM Client WHERE ClientID = 'C13CL1'"))
        lsPage = Post("Client/Client_Edit.aspx", Post("Client/Client_Edit.aspx", lsPage, "lnkNew"), "lnkSave", "txtCliID=C13CL1", "txtCliCo=Other")
        Assert.Contains("You have entered a duplicate Client ID", lsPage)
        Dim lsList As String = Post("Client/Client.aspx", Open("Client/Client.aspx"), "-", "txtFind=C13CL1", "cmdFind.x=1", "cmdFind.y=1")
        Dim lsLink As String = Regex.Match(lsList, "Client_Edit\.aspx\?ClientID=C13CL1.*?(?=&#39;)").Value
        Assert.DoesNotContain(" ", lsLink)
        lsPage = Open("Client/" & WebUtility.HtmlDecode(lsLink))
        Assert.Contains("value=""Acme""", lsPage)
        Post("Client/Client_Edit.aspx", lsPage, "lnkUpdate", "txtCliCity=Lyon", "txtOther1=South")
        Assert.Equal("Lyon|South", Value("SELECT ClientCity || '|' || ClientOther1 FROM Client WHERE ClientID = 'C13CL1'"))
    End Sub

    ''' <summary>Save with Auto Add New Project stores the client with the chosen fee schedule and
    ''' a project under the client's code managed by the client manager; without a manager it ends
    ''' in the page's message and stores nothing.</summary>
    <Fact>
    Public Sub ClientSaveAutoAddsItsProject()
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'C13AA1'")
        LoginSite.Execute("DELETE FROM Project WHERE ClientID = 'C13AA1'")
        LoginSite.Execute("INSERT OR REPLACE INTO FeeSchedule (FSID, FSName, Status) VALUES ('C13FS', 'Standard', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('C13AM', 'Manager', 'Active', 0)")
        Dim lsPage As String = Post("Client/Client_Edit.aspx", Post("Client/Client.aspx", Open("Client/Client.aspx"), "lnkNew"), "chkAutoAdd", "txtCliID=C13AA1", "chkAutoAdd=on")
        Assert.Contains("value=""C13AA1"" name=""txtProjCode""", lsPage)
        Assert.Contains("without specifying the Client Manager", Post("Client/Client_Edit.aspx", lsPage, "lnkSave", "txtCliCo=No manager", "chkAutoAdd=on"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Client WHERE ClientID = 'C13AA1'"))
        Post("Client/Client_Edit.aspx", lsPage, "lnkSave", "txtCliCo=Autoco", "chkAutoAdd=on", "txtcClientManager=C13AM", "cmbsFS=C13FS")
        Assert.Equal("C13FS|C13AM", Value("SELECT FSID || '|' || EmployeeID FROM Client WHERE ClientID = 'C13AA1'"))
        Assert.Equal("C13AA1:|Autoco|C13AM", Value("SELECT ProjectID || '|' || ProjectName || '|' || EmployeeID FROM Project WHERE ClientID = 'C13AA1'"))
        LoginSite.Execute("DELETE FROM Project WHERE ClientID = 'C13AA1'")
    End Sub

    ''' <summary>ChangeClientAddress on a client whose salutation is not in its list stores the
    ''' typed street and keeps the client's city and salutation.</summary>
    <Fact>
    Public Sub ChangeAddressKeepsAnUnlistedSalutation()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status, ClientCity, ClientMainSalt) VALUES ('C13SA', 'Salco', 'Active', 'Bern', 'Prof.')")
        Const Url As String = "Client/ChangeClientAddress.aspx?ClientID=C13SA"
        Post(Url, Open(Url), "lnkSave", "txtCliSt1=3 Hill")
        Assert.Equal("3 Hill|Bern|Prof.", Value("SELECT ClientStreet || '|' || ClientCity || '|' || ClientMainSalt FROM Client WHERE ClientID = 'C13SA'"))
    End Sub

    ''' <summary>A client stored without its joint-invoice flag opens whole: its own default
    ''' group shows, and Update keeps it.</summary>
    <Fact>
    Public Sub ClientWithoutJointInvoiceFlagOpensWhole()
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'C13NF'")
        LoginSite.Execute("INSERT INTO Client (ClientID, ClientCompany, Status, DefaultGroupID) VALUES ('C13NF', 'Noflag', 'Active', 'C13GRP')")
        Const Url As String = "Client/Client_Edit.aspx?ClientID=C13NF&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1"
        Open("Client/Client.aspx")
        Dim lsPage As String = Open(Url)
        Assert.Contains("C13GRP", lsPage)
        Post(Url, lsPage, "lnkUpdate", "txtCliCity=Oslo")
        Assert.Equal("Oslo|C13GRP", Value("SELECT ClientCity || '|' || DefaultGroupID FROM Client WHERE ClientID = 'C13NF'"))
    End Sub

    ''' <summary>CopyTo gives an employee another's module rights and security template; copying
    ''' an employee to itself ends in the page's message.</summary>
    <Fact>
    Public Sub CopyToCopiesSecurity()
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID IN ('C13K1', 'C13K2')")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub, EmpNSS) VALUES ('C13K1', 'From', 'Active', 0, 'Managers'), ('C13K2', 'To', 'Active', 0, 'Default')")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (3, 'C13K1', '1|0|0|'), (4, 'C13K1', '0|1|'), (3, 'C13K2', '1|1|1|')")
        Dim lsPage As String = Post("Security/CopyTo.aspx", Open("Security/CopyTo.aspx"), "lnkSave", "txtCopyFrom=C13K1", "txtCopyTo=C13K2")
        Assert.Equal("3|1|0|0|,4|0|1|", Value("SELECT group_concat(ModuleID || '|' || Settings, ',') FROM (SELECT * FROM SecurityTable WHERE EmployeeID = 'C13K2' ORDER BY ModuleID)"))
        Assert.Equal("Managers", Value("SELECT EmpNSS FROM Employee WHERE EmployeeID = 'C13K2'"))
        Assert.Contains("Security cannot be copied to itself.", Post("Security/CopyTo.aspx", lsPage, "lnkSave", "txtCopyFrom=C13K1", "txtCopyTo=C13K1"))
    End Sub

    ''' <summary>Terms: the grid's footer adds two terms, Edit/Update renames one, Delete removes
    ''' the other; a name in use and days out of range end in the page's messages. The client's
    ''' Update then stores the chosen term, not the new client's default (Net 30).</summary>
    <Fact>
    Public Sub TermsAndTheClientsTerm()
        LoginSite.Execute("DELETE FROM TermsTable WHERE Name LIKE 'C13%'")
        Dim lsPage As String = Open("Terms.aspx")
        lsPage = Post("Terms.aspx", lsPage, LastControl(lsPage, "gridTerm", "lnkInsert"), LastControl(lsPage, "gridTerm", "txtNewName") & "=C13 Net 10", LastControl(lsPage, "gridTerm", "txtNewDays") & "=10")
        lsPage = Post("Terms.aspx", lsPage, LastControl(lsPage, "gridTerm", "lnkInsert"), LastControl(lsPage, "gridTerm", "txtNewName") & "=C13 Net 20", LastControl(lsPage, "gridTerm", "txtNewDays") & "=20")
        Assert.Contains("Value should  be between 0 to 365", Post("Terms.aspx", lsPage, LastControl(lsPage, "gridTerm", "lnkInsert"), LastControl(lsPage, "gridTerm", "txtNewName") & "=C13 Bad", LastControl(lsPage, "gridTerm", "txtNewDays") & "=400"))
        Assert.Contains("already exists", Post("Terms.aspx", lsPage, LastControl(lsPage, "gridTerm", "lnkInsert"), LastControl(lsPage, "gridTerm", "txtNewName") & "=C13 Net 20", LastControl(lsPage, "gridTerm", "txtNewDays") & "=20"))
        Dim lsEdit As String = RowControl(lsPage, "C13 Net 10", "ctl00")
        lsPage = Post("Terms.aspx", lsPage, lsEdit)
        lsPage = Post("Terms.aspx", lsPage, lsEdit, lsEdit.Replace("ctl00", "txtEditName") & "=C13 Net 15", lsEdit.Replace("ctl00", "txtEditDays") & "=15")
        lsPage = Post("Terms.aspx", lsPage, RowControl(lsPage, "C13 Net 20", "imgDeleteButton"))
        Assert.Equal("C13 Net 15|15", Value("SELECT group_concat(Name || '|' || GraceDays) FROM TermsTable WHERE Name LIKE 'C13%'"))

        LoginSite.Execute("INSERT OR REPLACE INTO TermsTable (TermID, Name, GraceDays) VALUES ('{00000000-0000-0000-0000-0000000013A0}', 'Net 30', 30)")
        NewClient("C13CL3", "Termco")
        Dim lsTerm As String = Value("SELECT lower(substr(TermID, 2, 36)) FROM TermsTable WHERE Name = 'C13 Net 15'")
        lsPage = Open("Client/Client_Edit.aspx?ClientID=C13CL3&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1")
        lsPage = Post("Client/Client_Edit.aspx?ClientID=C13CL3&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1", lsPage, "lnkUpdate", "ddClientTerm=" & lsTerm)
        Assert.DoesNotContain("SQLite error", lsPage)
        LoginSite.Execute("DELETE FROM TermsTable WHERE TermID = '{00000000-0000-0000-0000-0000000013A0}'")
        Assert.Equal(Value("SELECT TermID FROM TermsTable WHERE Name = 'C13 Net 15'"), Value("SELECT TermID FROM Client WHERE ClientID = 'C13CL3'"))
    End Sub

    ''' <summary>The client pages the edit page and the list open: Clone copies the open client,
    ''' the batch change sets status and city of the clients the list hands it (their invoice and
    ''' tax flags stay), ChangeClientAddress stores the address, the history lists the client's
    ''' invoices with their total, Merge moves a client's projects to another and removes it, and
    ''' the list's Delete removes a client.</summary>
    <Fact>
    Public Sub ClientCloneBatchChangeAddressHistoryMergeAndDelete()
        NewClient("C13CL4", "Fourco")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID IN ('C13CL5', 'C13CL6')")
        Open("Client/Client.aspx")
        Open("Client/Client_Edit.aspx?ClientID=C13CL4&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1")
        Dim lsPage As String = Post("Client/ClientClone.aspx", Open("Client/ClientClone.aspx"), "lnkSaveClone", "txtCloneID=C13CL5")
        Assert.Equal("Fourco", Value("SELECT ClientCompany FROM Client WHERE ClientID = 'C13CL5'"))
        Assert.Contains("Clone to cannot be empty!", Post("Client/ClientClone.aspx", lsPage, "lnkSaveClone", "txtCloneID="))

        Dim lsBatch As String = "Client/ClientBatchChange.aspx?CIDs=" & Uri.EscapeDataString(ChrW(254) & "C13CL4" & ChrW(254) & "C13CL5")
        LoginSite.Execute("UPDATE Client SET Email_Invoice = -1, Joint_Invoice = -1, NoTax = -1 WHERE ClientID IN ('C13CL4', 'C13CL5')")
        lsPage = Post(lsBatch, Open(lsBatch), "lnkSave", "chkStatus=on", "ddCliStatus=InActive", "chkCity=on", "txtClientCity=Rome")
        Assert.Equal("InActive|Rome|-1|-1|-1,InActive|Rome|-1|-1|-1", Value("SELECT group_concat(Status || '|' || ClientCity || '|' || Email_Invoice || '|' || Joint_Invoice || '|' || NoTax) FROM Client WHERE ClientID IN ('C13CL4', 'C13CL5')"))
        lsPage = Post(lsBatch, Post(lsBatch, Open(lsBatch), "optClientGroup", "ApplyTo=optClientGroup"), "lnkSave")
        Assert.Contains("Please select Client Group to be changed", lsPage)

        lsPage = Open("Client/ChangeClientAddress.aspx?ClientID=C13CL4")
        Post("Client/ChangeClientAddress.aspx?ClientID=C13CL4", lsPage, "lnkSave", "txtCliSt1=1 Main St", "txtCliCity=Madrid")
        Assert.Equal("1 Main St|Madrid", Value("SELECT ClientStreet || '|' || ClientCity FROM Client WHERE ClientID = 'C13CL4'"))

        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionInvNum LIKE 'C13INV%'")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, ClientID, ProjectID, InvoiceDate, TransactionInvNum, TransactionInvBillAmt) VALUES " &
                          "('{00000000-0000-0000-0000-000000001301}', 'C13CL4', 'C13P1', '2026-01-05 00:00:00', 'C13INV1', 250), ('{00000000-0000-0000-0000-000000001302}', 'C13CL4', 'C13P1', '2026-01-20 00:00:00', 'C13INV2', 120)")
        lsPage = Open("Client/ClientHistory.aspx")
        Assert.Contains(">C13INV1<", lsPage)
        Assert.Contains(">C13INV2<", lsPage)
        Assert.Matches("Total: \D*370\.00", lsPage)

        ' The merge page lists the active clients to merge into (none after the batch change on a new company).
        LoginSite.Execute("UPDATE Client SET Status = 'Active' WHERE ClientID = 'C13CL4'")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ClientID, ProjectName) VALUES ('C13P1', 'C13CL5', 'Merged job')")
        lsPage = Open("Client/ClientMerge.aspx")
        Post("Client/ClientMerge.aspx", lsPage, "lnkOK", RowControl(lsPage, "C13CL5", "chkselectRow") & "=on", "txtMergeWith=C13CL4")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Client WHERE ClientID = 'C13CL5'"))
        Assert.Equal("C13CL4", Value("SELECT ClientID FROM Project WHERE ProjectID = 'C13P1'"))

        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'C13P1'")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionInvNum LIKE 'C13INV%'")
        lsPage = Post("Client/Client.aspx", Open("Client/Client.aspx"), "-", "txtFind=C13CL4", "cmdFind.x=1", "cmdFind.y=1")
        Post("Client/Client.aspx", lsPage, RowControl(lsPage, "C13CL4", "imgDeleteButton"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Client WHERE ClientID = 'C13CL4'"))
    End Sub

    ''' <summary>A clone that the company file refuses (a trigger stands here for a field too small
    ''' for the ID) ends in the alert that gives the reason, not in "not available".</summary>
    <Fact>
    Public Sub ClientCloneThatFailsSaysWhy()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('C13CF1', 'Cloned', 'Active')")
        LoginSite.Execute("CREATE TRIGGER IF NOT EXISTS C13CloneRefused BEFORE INSERT ON Client WHEN NEW.ClientID = 'C13CF2' BEGIN SELECT RAISE(ABORT, 'The field is too small'); END")
        Open("Client/Client.aspx")
        Open("Client/Client_Edit.aspx?ClientID=C13CF1&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1")
        Dim lsPage As String = Post("Client/ClientClone.aspx", Open("Client/ClientClone.aspx"), "lnkSaveClone", "txtCloneID=C13CF2")
        LoginSite.Execute("DROP TRIGGER C13CloneRefused")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'C13CF1'")
        Assert.Contains("Cloning the record failed.\nReason:\n", lsPage)
        Assert.Contains("The field is too small", lsPage)
    End Sub

    ''' <summary>A client without a term, opened after one with a term, shows no term rather than the
    ''' other client's.</summary>
    <Fact>
    Public Sub AClientWithoutATermShowsNoneOfTheLastOne()
        LoginSite.Execute("INSERT OR REPLACE INTO TermsTable (TermID, Name, GraceDays) VALUES ('{00000000-0000-0000-0000-0000000013A1}', 'C13 Net 12', 12)")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status, TermID) VALUES ('C13TM1', 'Termed', 'Active', '{00000000-0000-0000-0000-0000000013A1}'), ('C13TM2', 'Unset', 'Active', NULL)")
        Open("Client/Client.aspx")
        Assert.Matches("selected=""selected""[^>]*>C13 Net 12<", Open("Client/Client_Edit.aspx?ClientID=C13TM1&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1"))
        Assert.DoesNotMatch("selected=""selected""[^>]*>C13 Net 12<", Open("Client/Client_Edit.aspx?ClientID=C13TM2&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1"))
        LoginSite.Execute("DELETE FROM Client WHERE ClientID IN ('C13TM1', 'C13TM2')")
        LoginSite.Execute("DELETE FROM TermsTable WHERE Name = 'C13 Net 12'")
    End Sub

    ''' <summary>The merge page refuses a merge into one of the checked clients, and into an ID
    ''' that is no client: both clients and their projects stay.</summary>
    <Fact>
    Public Sub ClientMergeIntoACheckedClientIsRefused()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('C13MG1', 'Merge one', 'Active'), ('C13MG2', 'Merge two', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ClientID) VALUES ('C13MP1', 'C13MG1'), ('C13MP2', 'C13MG2')")
        Dim lsPage As String = Open("Client/ClientMerge.aspx")
        Post("Client/ClientMerge.aspx", lsPage, "lnkOK", RowControl(lsPage, "C13MG1", "chkselectRow") & "=on", RowControl(lsPage, "C13MG2", "chkselectRow") & "=on", "txtMergeWith=C13MG2")
        lsPage = Open("Client/ClientMerge.aspx")
        Post("Client/ClientMerge.aspx", lsPage, "lnkOK", RowControl(lsPage, "C13MG1", "chkselectRow") & "=on", "txtMergeWith=C13MG9")
        Assert.Equal("C13MG1|C13MG2", Value("SELECT group_concat(ClientID, '|') FROM (SELECT ClientID FROM Client WHERE ClientID LIKE 'C13MG%' ORDER BY ClientID)"))
        Assert.Equal("C13MG1|C13MG2", Value("SELECT group_concat(ClientID, '|') FROM (SELECT ClientID FROM Project WHERE ProjectID LIKE 'C13MP%' ORDER BY ProjectID)"))
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID LIKE 'C13MP%'")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID LIKE 'C13MG%'")
    End Sub

    ''' <summary>OK with no client checked ends in the merge page's message, and both clients
    ''' stay.</summary>
    <Fact>
    Public Sub ClientMergeWithNoClientCheckedSaysSo()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('C13MN1', 'Merge one', 'Active'), ('C13MN2', 'Merge two', 'Active')")
        Dim lsPage As String = Post("Client/ClientMerge.aspx", Open("Client/ClientMerge.aspx"), "lnkOK", "txtMergeWith=C13MN2")
        Assert.Contains("alert('Unable to merge the selected clients.')", lsPage)
        Assert.Equal("C13MN1|C13MN2", Value("SELECT group_concat(ClientID, '|') FROM (SELECT ClientID FROM Client WHERE ClientID LIKE 'C13MN%' ORDER BY ClientID)"))
        LoginSite.Execute("DELETE FROM Client WHERE ClientID LIKE 'C13MN%'")
    End Sub

    ''' <summary>A history that can't be filled (an invoice without an amount) ends in the alert
    ''' that tells why.</summary>
    <Fact>
    Public Sub ClientHistoryThatFailsSaysWhy()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('C13HN1', 'History', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO TransactionTable (TransactionID, ClientID, ProjectID, InvoiceDate, TransactionInvNum, TransactionInvBillAmt) VALUES " &
                          "('{00000000-0000-0000-0000-000000001311}', 'C13HN1', 'C13P1', '2026-01-05 00:00:00', 'C13HNV1', NULL)")
        Open("Client/Client.aspx")
        Open("Client/Client_Edit.aspx?ClientID=C13HN1&CurrentPageNo=0&pRowindex=0&RowIndexForSelection=1")
        Assert.Contains("BRINOMEXShowModalAlert('Alert Panel','Operator", Open("Client/ClientHistory.aspx"))
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionInvNum = 'C13HNV1'")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'C13HN1'")
    End Sub

    ''' <summary>Vendors: New opens the edit page without an error, Save stores two vendors and
    ''' refuses an ID in use; the list's row link opens a vendor whose Save updates it; Clone
    ''' copies it; the batch change sets two vendors'
    ''' city and status; the history lists its bills and orders; Convert refuses a vendor with
    ''' bills and makes another an employee.</summary>
    <Fact>
    Public Sub VendorJobs()
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'C13V%'")
        Dim lsPage As String = Post("Vendor/Vendor.aspx", Open("Vendor/Vendor.aspx"), "lnkNew")
        Assert.DoesNotContain("Alert Panel", lsPage)
        lsPage = Post("Vendor/VendorEdit.aspx", lsPage, "lnkSave", "txtEmpID=C13V1", "txtCompany=Vendco", "txtEmpLName=Smith", "txtEmpFName=Vic")
        lsPage = Post("Vendor/VendorEdit.aspx", Post("Vendor/VendorEdit.aspx", lsPage, "lnkNew"), "lnkSave", "txtEmpID=C13V2", "txtCompany=Othco", "txtEmpLName=Jones", "txtEmpFName=Kay")
        Assert.Contains("You have entered a duplicate Vendor ID", Post("Vendor/VendorEdit.aspx", Post("Vendor/VendorEdit.aspx", lsPage, "lnkNew"), "lnkSave", "txtEmpID=C13V2", "txtEmpLName=X"))
        Assert.Equal("Vendco|-1|Active,Othco|-1|Active", Value("SELECT group_concat(EmpCompany || '|' || IsSub || '|' || Status) FROM (SELECT * FROM Employee WHERE EmployeeID IN ('C13V1', 'C13V2') ORDER BY EmployeeID)"))

        Dim lsList As String = Open("Vendor/Vendor.aspx")
        Dim lsLink As String = WebUtility.HtmlDecode(Regex.Match(lsList, "VendorEdit\.aspx\?EmployeeID=C13V1.*?(?=&#39;)").Value)
        Assert.DoesNotContain(" ", lsLink)
        lsPage = Open("Vendor/" & lsLink)
        Assert.DoesNotContain("Alert Panel", lsPage)
        lsPage = Post("Vendor/" & lsLink, lsPage, "lnkSave", "txtEmpCity=Oslo")
        Assert.Equal("Oslo", Value("SELECT EmpCity FROM Employee WHERE EmployeeID = 'C13V1'"))

        Post("Vendor/VendorClone.aspx", Open("Vendor/VendorClone.aspx"), "lnkSave", "txtCloneID=C13V3")
        Assert.Equal("Vendco|Oslo|-1", Value("SELECT EmpCompany || '|' || EmpCity || '|' || IsSub FROM Employee WHERE EmployeeID = 'C13V3'"))

        Dim lsBatch As String = "Vendor/VendorBatchChange.aspx?VIDs=" & Uri.EscapeDataString(ChrW(254) & "C13V2" & ChrW(254) & "C13V3")
        Post(lsBatch, Open(lsBatch), "lnkSave", "chkEmpCity=on", "txtEmpCity=Turku", "chkEmpStatus=on", "ddEmpStatus=Inactive")
        Assert.Equal("Turku|Inactive,Turku|Inactive", Value("SELECT group_concat(EmpCity || '|' || Status) FROM Employee WHERE EmployeeID IN ('C13V2', 'C13V3')"))

        LoginSite.Execute("DELETE FROM VendorBill WHERE VendorID = 'C13V1'")
        LoginSite.Execute("DELETE FROM PurchaseOrder WHERE VendorID = 'C13V1'")
        LoginSite.Execute("DELETE FROM PurchaseOrderDetail WHERE PODetailID = '{C1300D01-0000-0000-0000-000000000000}'")
        LoginSite.Execute("INSERT INTO VendorBill (VendorBillID, BillNumber, BillDate, VendorID, BillDueDate) VALUES ('{C1300B01-0000-0000-0000-000000000000}', 'C13B-1', '2026-01-01 00:00:00', 'C13V1', '2026-02-01 00:00:00')")
        LoginSite.Execute("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID) VALUES ('{C1300F01-0000-0000-0000-000000000000}', 'C13PO-1', '2026-01-02 00:00:00', 'C13V1')")
        LoginSite.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, Units, Rate) VALUES ('{C1300D01-0000-0000-0000-000000000000}', '{C1300F01-0000-0000-0000-000000000000}', 2, 50)")
        lsPage = Open("Vendor/frmVendorHistory.aspx")
        Assert.Contains(">C13B-1<", lsPage)
        Assert.Contains(">C13PO-1<", lsPage)
        Assert.Matches("Total: \D*100\.00", lsPage)

        lsPage = Open("Vendor/" & lsLink)
        Assert.Contains("has some vendor bills associated", Post("Vendor/" & lsLink, lsPage, "lnkCovertToEmp"))
        Const Second As String = "Vendor/VendorEdit.aspx?EmployeeID=C13V2&CurrentPageNo=0&pRowindex=1&RowIndexForSelection=2"
        Assert.Contains("Vendor Converted to Employee Sucessfully.", Post(Second, Open(Second), "lnkCovertToEmp"))
        Assert.Equal("-1|0", Value("SELECT group_concat(IsSub, '|') FROM (SELECT IsSub FROM Employee WHERE EmployeeID IN ('C13V1', 'C13V2') ORDER BY EmployeeID)"))
    End Sub

    ''' <summary>Employees: New and Save store two employees (the filing status as text), missing
    ''' rates end in the page's message; the list's row link opens one, Next moves on and Save
    ''' updates it (its deferred percent and amount each in its column); Clone copies it; the batch
    ''' change sets two employees' city and role.</summary>
    <Fact>
    Public Sub EmployeeJobs()
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'C13E%'")
        Dim lsPage As String = Post("Employee/Employee.aspx", Open("Employee/Employee.aspx"), "lnkNew")
        Assert.Contains("Bill Rate and Cost Rate are required fields", Post("Employee/EmployeeView.aspx", lsPage, "lnkSave", "txtEmpID=C13E0", "txtEmpLName=No", "txtEmpFName=Rates"))
        lsPage = Post("Employee/EmployeeView.aspx", lsPage, "lnkSave", "txtEmpID=C13E1", "txtEmpLName=Park", "txtEmpFName=Jo", "txtEmpBR=100", "txtEmpCR=60", "ddEmpFedStatus=Married")
        lsPage = Post("Employee/EmployeeView.aspx", Post("Employee/EmployeeView.aspx", lsPage, "lnkNew"), "lnkSave", "txtEmpID=C13E2", "txtEmpLName=Quinn", "txtEmpFName=Ed", "txtEmpBR=90", "txtEmpCR=50", "ddEmpFedStatus=")
        Assert.Equal("Park|100.0|Married|0|Default", Value("SELECT EmpLName || '|' || EmpBillRate || '|' || EPFedStatus || '|' || IsSub || '|' || EmpNSS FROM Employee WHERE EmployeeID = 'C13E1'"))
        Assert.Equal("Quinn", Value("SELECT EmpLName FROM Employee WHERE EmployeeID = 'C13E2'"))

        Dim lsList As String = Open("Employee/Employee.aspx")
        lsList = Post("Employee/Employee.aspx", lsList, Regex.Match(lsList, "__doPostBack\(&#39;(gridEmp\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">[^<]*ID:<").Groups(1).Value)
        Dim lsLink As String = WebUtility.HtmlDecode(Regex.Match(lsList, "EmployeeView\.aspx\?EmployeeID=C13E1.*?(?=&#39;)").Value)
        lsPage = Open("Employee/" & lsLink)
        lsPage = Post("Employee/" & lsLink, lsPage, "lnkSave", "txtEmpCity=Riga", "txtEmpDeferPerc=5", "txtEmpDeferAmt=100")
        Assert.Equal("Riga|5.0|100", Value("SELECT EmpCity || '|' || EmpDefPymtPerc || '|' || EmpDefPymt FROM Employee WHERE EmployeeID = 'C13E1'"))
        lsPage = Post("Employee/" & lsLink, lsPage, "lnkNext")
        Dim lsNext As String = WebUtility.HtmlDecode(Regex.Match(lsPage, "value=""([^""]*)""[^>]*name=""txtEmpID""").Groups(1).Value)
        Assert.Equal("C13E2", lsNext)
        Post("Employee/" & lsLink, lsPage, "lnkSave", "txtEmpCity=Vilnius")
        Assert.Equal("Vilnius", Value("SELECT EmpCity FROM Employee WHERE EmployeeID = @p0", lsNext))

        Open("Employee/" & lsLink)
        Post("Employee/EmployeeClone.aspx", Open("Employee/EmployeeClone.aspx"), "lnkSave", "txtCloneID=C13E3")
        Assert.Equal("Park|Riga", Value("SELECT EmpLName || '|' || EmpCity FROM Employee WHERE EmployeeID = 'C13E3'"))

        Dim lsBatch As String = "Employee/EmployeeBatchChange.aspx?EIDs=" & Uri.EscapeDataString(ChrW(254) & "C13E2" & ChrW(254) & "C13E3")
        Post(lsBatch, Open(lsBatch), "lnkSave", "chkEmpCity=on", "txtEmpCity=Tartu", "chkEmpRole=on", "ddEmpRole=Billing")
        Assert.Equal("Tartu|2,Tartu|2", Value("SELECT group_concat(EmpCity || '|' || EmpRole) FROM Employee WHERE EmployeeID IN ('C13E2', 'C13E3')"))
    End Sub

    ''' <summary>Activity codes: Add New and Save store two codes and refuse an ID in use; the
    ''' row's ID link opens one and Update stores it; the row's Delete asks and OK removes it; the
    ''' batch change sets the bill rate of the codes it is handed. The expense batch change sets
    ''' the description and type of two expense codes.</summary>
    <Fact>
    Public Sub ActivityAndExpenseCodeJobs()
        LoginSite.Execute("DELETE FROM Activity WHERE ActivityID LIKE 'C13%'")
        Dim lsPage As String = Post("Activity/ActivityCodes.aspx", Open("Activity/ActivityCodes.aspx"), "lnkAddNew")
        lsPage = Post("Activity/ActivityCodes.aspx", lsPage, "lnkSave", "txtactcode=C13A", "txtactdesc=Design", "txtactbillrate=100")
        lsPage = Post("Activity/ActivityCodes.aspx", Post("Activity/ActivityCodes.aspx", lsPage, "lnkAddNew"), "lnkSave", "txtactcode=C13B", "txtactdesc=Drafting", "txtactbillrate=80")
        Assert.Contains("ID already exists.", Post("Activity/ActivityCodes.aspx", Post("Activity/ActivityCodes.aspx", lsPage, "lnkAddNew"), "lnkSave", "txtactcode=C13B", "txtactdesc=Again"))
        Assert.Equal("Design|100.0,Drafting|80.0", Value("SELECT group_concat(ActivityDescription || '|' || AC_BillRate) FROM (SELECT * FROM Activity WHERE ActivityID LIKE 'C13%' ORDER BY ActivityID)"))

        lsPage = Post("Activity/ActivityCodes.aspx", Open("Activity/ActivityCodes.aspx"), "-", "ddRows=100")
        lsPage = Post("Activity/ActivityCodes.aspx", lsPage, RowControl(lsPage, "C13B:", "lnk_ActivityID"))
        Post("Activity/ActivityCodes.aspx", lsPage, "lnkUpdate", "txtactdesc=Drafting2", "txtactbillrate=85")
        Assert.Equal("Drafting2|85.0", Value("SELECT ActivityDescription || '|' || AC_BillRate FROM Activity WHERE ActivityID = 'C13B:'"))

        lsPage = Post("Activity/ActivityCodes.aspx", Open("Activity/ActivityCodes.aspx"), "-", "ddRows=100")
        lsPage = Post("Activity/ActivityCodes.aspx", lsPage, RowControl(lsPage, "C13A:", "imgDeleteButton"))
        Assert.Contains("Are you sure you want to delete the selected record?", lsPage)
        Post("Activity/ActivityCodes.aspx", lsPage, "cmdPnlOk")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Activity WHERE ActivityID = 'C13A:'"))

        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityCode, ActivityDescription, AC_BillRate) VALUES ('C13C:', 'C13C', 'Review', 60)")
        Dim lsBatch As String = "Activity/ActivityCodesBatchChange.aspx?AIDs=" & Uri.EscapeDataString(ChrW(254) & "C13B:" & ChrW(254) & "C13C:")
        Post(lsBatch, Open(lsBatch), "lnkSave", "chkBillrate=on", "txtBillRate=120", "chkInactive=on", "chkInactive1=on")
        Assert.Equal("120.0|-1,120.0|-1", Value("SELECT group_concat(AC_BillRate || '|' || IsInActive) FROM Activity WHERE ActivityID IN ('C13B:', 'C13C:')"))

        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription, ExpType) VALUES ('C13X1', 'Mileage', 0), ('C13X2', 'Printing', 0)")
        lsBatch = "ExpenseCode/ExpenseCodesBatchChange.aspx?EIDs=" & Uri.EscapeDataString(ChrW(254) & "C13X1" & ChrW(254) & "C13X2")
        Post(lsBatch, Open(lsBatch), "lnkSave", "chkDescription=on", "txtDescription=Changed", "uchkExpenseType=on", "ucmbExpenseType=Product")
        Assert.Equal("Changed|1|-1,Changed|1|-1", Value("SELECT group_concat(ExpDescription || '|' || ExpType || '|' || IsProduct) FROM Expense WHERE ExpID IN ('C13X1', 'C13X2')"))
    End Sub

    ''' <summary>Groups: the list's Group window takes a new group from Groups.aspx (one based on
    ''' another copies its members; an ID in use ends in the message), GroupingMain finds and adds the
    ''' checked clients to a group and removes one, and Delete removes the group.</summary>
    <Fact>
    Public Sub ClientGroups()
        For Each lsID In {"C13GC1", "C13GC2"}
            LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES (@p0, 'Grouped', 'Active')", lsID)
        Next
        LoginSite.Execute("DELETE FROM ClientGroup WHERE CGID LIKE 'C13G%'")
        LoginSite.Execute("DELETE FROM ClientGroupDetail WHERE CGID LIKE 'C13G%'")
        Open("Client/Client.aspx")
        Const Main As String = "Groups/GroupingMain.aspx?VWBY=Client"
        Const NewGroup As String = "Groups/Groups.aspx?VWBY=Client"
        Post(NewGroup, Open(NewGroup), "lnkOk", "txtGrpID=C13G1", "txtGrpName=First")
        Assert.Equal("First", Value("SELECT CGName FROM ClientGroup WHERE CGID = 'C13G1'"))

        ' The available list pages by ten in the database's order: Find narrows it to this test's clients.
        Dim lsPage As String = Post(Main, Post(Main, Open(Main), "txtGrpID", "txtGrpID=C13G1"), "-", "txtFind=C13GC", "cmdFind.x=1", "cmdFind.y=1")
        lsPage = Post(Main, lsPage, "!cmdAdd", RowControl(lsPage, "C13GC1", "chkSelIttem") & "=on", RowControl(lsPage, "C13GC2", "chkSelIttem") & "=on")
        lsPage = Post(Main, lsPage, "lnkSave")
        Assert.Equal("C13GC1,C13GC2", Value("SELECT group_concat(ClientID) FROM (SELECT ClientID FROM ClientGroupDetail WHERE CGID = 'C13G1' ORDER BY ClientID)"))

        Post(NewGroup, Open(NewGroup), "lnkOk", "txtGrpID=C13G2", "txtGrpName=Second", "chkBasedOn=on", "ddBasedOnPrevGrps=C13G1")
        Assert.Equal("2", Value("SELECT COUNT(*) FROM ClientGroupDetail WHERE CGID = 'C13G2'"))
        Assert.Contains("Group already exists.", Post(NewGroup, Open(NewGroup), "lnkOk", "txtGrpID=C13G2", "txtGrpName=Again"))

        lsPage = Post(Main, Open(Main), "txtGrpID", "txtGrpID=C13G1")
        Post(Main, Post(Main, lsPage, "!cmdRemove", RowControl(lsPage, "C13GC2", "chkSelAssignedItem") & "=on"), "lnkSave")
        Assert.Equal("C13GC1", Value("SELECT group_concat(ClientID) FROM ClientGroupDetail WHERE CGID = 'C13G1'"))
        Post(Main, Post(Main, Open(Main), "txtGrpID", "txtGrpID=C13G2"), "lnkDelete")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM ClientGroup WHERE CGID = 'C13G2'"))
    End Sub

    ''' <summary>Groups: a client whose ID holds an apostrophe (O'Brien) goes into a group under its
    ''' own ID, and Remove takes it out again.</summary>
    <Fact>
    Public Sub ClientGroupsTakeAnIDWithAnApostrophe()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('C13GO''BRIEN', 'Grouped', 'Active')")
        LoginSite.Execute("DELETE FROM ClientGroupDetail WHERE CGID = 'C13G3'")
        LoginSite.Execute("INSERT OR REPLACE INTO ClientGroup (CGID, CGName, IncludesAll, IsInActive) VALUES ('C13G3', 'Third', 0, 0)")
        Const Main As String = "Groups/GroupingMain.aspx?VWBY=Client"
        Dim lsPage As String = Post(Main, Post(Main, Open(Main), "txtGrpID", "txtGrpID=C13G3"), "-", "txtFind=C13GO", "cmdFind.x=1", "cmdFind.y=1")
        lsPage = Post(Main, lsPage, "!cmdAdd", RowControl(lsPage, "C13GO&#39;BRIEN", "chkSelIttem") & "=on")
        Assert.Equal("C13GO'BRIEN", Value("SELECT group_concat(ClientID) FROM ClientGroupDetail WHERE CGID = 'C13G3'"))
        Post(Main, lsPage, "!cmdRemove", RowControl(lsPage, "C13GO&#39;BRIEN", "chkSelAssignedItem") & "=on")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM ClientGroupDetail WHERE CGID = 'C13G3'"))
        LoginSite.Execute("DELETE FROM ClientGroup WHERE CGID = 'C13G3'")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'C13GO''BRIEN'")
    End Sub

    ' ppJob runs in a session of the user C13U (password: its ID), logged in with the company's
    ' security on, whose rights are psRights ("module=flags").
    Private Sub AsUserWithRights(ByVal ppJob As Action(Of System.Net.CookieContainer), ParamArray psRights As String())
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpLName, Status, IsSub) VALUES ('C13U', 'C13U', 'User', 'Active', 0)")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'C13U'")
        For Each lsRight As String In psRights
            LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (@p0, 'C13U', @p1)", lsRight.Split("="c))
        Next
        ppJob(LoginSite.LoggedInWithSecurityOn("C13U", "c13u"))
    End Sub

    ''' <summary>With security on, a client row of the list expands, for a user without access to
    ''' all projects, to the projects the user manages only.</summary>
    <Fact>
    Public Sub AClientRowExpandsToTheUsersOwnProjects()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('C13RC', 'Rowco', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, EmployeeID, ProjectStatus) VALUES ('C13RP1:', 'Own job', 'C13RC', 'C13U', 'Active'), ('C13RP2:', 'Other job', 'C13RC', 'SUPERVISOR', 'Active')")
        AsUserWithRights(Sub(pcUser)
                             Dim lsPage As String = LoginSite.PostBack("Client/Client.aspx", LoginSite.GetPage("Client/Client.aspx", pcUser), "-", pcUser, "txtFind=C13RC", "cmdFind.x=1", "cmdFind.y=1")
                             Dim lsRow As String = Regex.Match(lsPage, "gridClient\$ctl\d+\$ImageP").Value
                             lsPage = LoginSite.PostBack("Client/Client.aspx", lsPage, "-", pcUser, lsRow & ".x=2", lsRow & ".y=2")
                             Assert.Contains("Own job", lsPage)
                             Assert.DoesNotContain("Other job", lsPage)
                         End Sub, "6=" & String.Concat(Enumerable.Repeat("1|", 20)), "16=1|1|1|1|0|1|1|1|")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID LIKE 'C13RP%'")
    End Sub

    ''' <summary>With security on, the vendor list's new group window adds no vendor group for a user
    ''' whose vendor rights leave out groups.</summary>
    <Fact>
    Public Sub VendorGroupsNeedTheUsersVendorGroupRights()
        LoginSite.Execute("DELETE FROM EmployeeGroup WHERE EGID = 'C13VG'")
        AsUserWithRights(Sub(pcUser)
                             LoginSite.GetPage("Vendor/Vendor.aspx", pcUser)
                             Const NewGroup As String = "Groups/Groups.aspx?VWBY=Vendor"
                             LoginSite.PostBack(NewGroup, LoginSite.GetPage(NewGroup, pcUser), "lnkOk", pcUser, "txtGrpID=C13VG", "txtGrpName=Vendors")
                         End Sub, "29=1|1|1|1|1|0|0|0|0|1|1|1|1|")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM EmployeeGroup WHERE EGID = 'C13VG'"))
    End Sub

    ''' <summary>The class list and the currency list: the footer adds two rows, Edit/Update
    ''' changes one, Delete removes the other; an empty name ends in the page's message.</summary>
    <Fact>
    Public Sub ClassAndCurrencyLists()
        LoginSite.Execute("DELETE FROM ClassList WHERE ClassName LIKE 'C13%'")
        Const Classes As String = "Company/ClassList.aspx"
        Dim lsPage As String = Open(Classes)
        For Each lsName In {"C13 North", "C13 South"}
            lsPage = Post(Classes, lsPage, LastControl(lsPage, "gridClassList", "lnkInsert"), LastControl(lsPage, "gridClassList", "txtNewClassName") & "=" & lsName)
        Next
        Assert.Contains("Please enter all the required fields.", Post(Classes, lsPage, LastControl(lsPage, "gridClassList", "lnkInsert"), LastControl(lsPage, "gridClassList", "txtNewClassName") & "="))
        Dim lsEdit As String = RowControl(lsPage, "C13 South", "ctl00")
        lsPage = Post(Classes, Post(Classes, lsPage, lsEdit), lsEdit, lsEdit.Replace("ctl00", "txtEditClassName") & "=C13 West", lsEdit.Replace("ctl00", "chkEditInActive") & "=on")
        Post(Classes, lsPage, RowControl(lsPage, "C13 North", "imgClassDeleteButton"))
        Assert.Equal("C13 West|-1", Value("SELECT group_concat(ClassName || '|' || InActive) FROM ClassList WHERE ClassName LIKE 'C13%'"))

        LoginSite.Execute("DELETE FROM CurrencyMultiplier WHERE Country LIKE 'C13%'")
        Const Currencies As String = "CurrencyMultiplier.aspx"
        lsPage = Post(Currencies, Open(Currencies), "-", "ddRows=100")
        For Each lsRow In {"C13 France|1.1|E", "C13 Japan|150|Y"}
            Dim lsParts As String() = lsRow.Split("|"c)
            lsPage = Post(Currencies, lsPage, LastControl(lsPage, "gridCM", "lnkInsert"), LastControl(lsPage, "gridCM", "txtNewCountry") & "=" & lsParts(0),
                          LastControl(lsPage, "gridCM", "txtNewCurrentMultiplier") & "=" & lsParts(1), LastControl(lsPage, "gridCM", "txtNewCurrencySymbol") & "=" & lsParts(2),
                          LastControl(lsPage, "gridCM", "txtNewDecimalCharacter") & "=.", LastControl(lsPage, "gridCM", "txtNewSeparatorCharacter") & "=,")
        Next
        lsEdit = RowControl(lsPage, "C13 Japan", "ctl00")
        lsPage = Post(Currencies, lsPage, lsEdit)
        lsPage = Post(Currencies, lsPage, lsEdit, lsEdit.Replace("ctl00", "txtEditCountry") & "=C13 Japan", lsEdit.Replace("ctl00", "txtEditCurrentMultiplier") & "=155",
                      lsEdit.Replace("ctl00", "txtEditCurrencySymbol") & "=Y", lsEdit.Replace("ctl00", "txtEditDecimalCharacter") & "=.", lsEdit.Replace("ctl00", "txtEditSeparatorCharacter") & "=,")
        Post(Currencies, lsPage, RowControl(lsPage, "C13 France", "imgDeleteButton"))
        Assert.Equal("C13 Japan|155.0", Value("SELECT group_concat(Country || '|' || CurrentMultiplier) FROM CurrencyMultiplier WHERE Country LIKE 'C13%'"))
    End Sub

    ''' <summary>Custom labels and lists: Update stores a field's caption for a table and the
    ''' reset removes it; the custom list page saves a list and adds, edits and deletes its items,
    ''' refusing an item already there.</summary>
    <Fact>
    Public Sub CustomLabelsAndLists()
        LoginSite.Execute("DELETE FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName IN ('Other4', 'Other5')")
        Dim lsPage As String = Open("CustomLabel/CustomLabel.aspx")
        lsPage = Post("CustomLabel/CustomLabel.aspx", lsPage, "lnkUpdate", "hidoprstatus=0", "lblFieldName=Custom4", "lblTableName=Vendor", "txtcaption=C13 Region", "cmbDataType=Text")
        Post("CustomLabel/CustomLabel.aspx", lsPage, "lnkUpdate", "hidoprstatus=0", "lblFieldName=Custom5", "lblTableName=Vendor", "txtcaption=C13 Badge", "cmbDataType=Numeric")
        Assert.Equal("Other4|C13 Region|Text,Other5|C13 Badge|Numeric", Value("SELECT group_concat(cFieldName || '|' || cFieldCaption || '|' || cFieldType) FROM (SELECT * FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName IN ('Other4', 'Other5') ORDER BY cFieldName)"))
        Post("CustomLabel/CustomLabel.aspx", Open("CustomLabel/CustomLabel.aspx"), "lnkDelete", "hidoprstatus=0", "lblFieldName=Custom4", "lblTableName=Vendor")
        Assert.Equal("Other5", Value("SELECT group_concat(cFieldName) FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName IN ('Other4', 'Other5')"))

        LoginSite.Execute("DELETE FROM CustomddListDetail WHERE Description LIKE 'C13%'")
        LoginSite.Execute("DELETE FROM CustomddList WHERE ListName = 'C13 Regions'")
        Const Lists As String = "CustomLabel/CustomList.aspx"
        lsPage = Post(Lists, Post(Lists, Open(Lists), "lnkNew"), "lnkSave", "txtItemName=C13 Regions")
        Dim lsList As String = Value("SELECT lower(substr(ListID, 2, 36)) FROM CustomddList WHERE ListName = 'C13 Regions'")
        lsPage = Post(Lists, lsPage, "ddItemList", "ddItemList=" & lsList)
        For Each lsItem In {"C13 East", "C13 West"}
            lsPage = Post(Lists, lsPage, LastControl(lsPage, "gridList", "lnkInsert"), LastControl(lsPage, "gridList", "txtNewDescription") & "=" & lsItem)
        Next
        Assert.Contains("C13 West already exists.", Post(Lists, lsPage, LastControl(lsPage, "gridList", "lnkInsert"), LastControl(lsPage, "gridList", "txtNewDescription") & "=C13 West"))
        Dim lsEdit As String = RowControl(lsPage, "C13 West", "ctl00")
        lsPage = Post(Lists, Post(Lists, lsPage, lsEdit), lsEdit, lsEdit.Replace("ctl00", "txtEditDescription") & "=C13 Westside")
        Post(Lists, lsPage, RowControl(lsPage, "C13 East", "imgDeleteButton"))
        Assert.Equal("C13 Westside", Value("SELECT group_concat(Description) FROM CustomddListDetail WHERE Description LIKE 'C13%'"))
    End Sub

    ''' <summary>A value that another custom list holds is added to this list too.</summary>
    <Fact>
    Public Sub ACustomListTakesAValueThatAnotherListHolds()
        LoginSite.Execute("DELETE FROM CustomddListDetail WHERE Description = 'C13 Shared'")
        LoginSite.Execute("DELETE FROM CustomddList WHERE ListName IN ('C13 First', 'C13 Second')")
        Const Lists As String = "CustomLabel/CustomList.aspx"
        Dim lsPage As String = Open(Lists)
        For Each lsName In {"C13 First", "C13 Second"}
            lsPage = Post(Lists, Post(Lists, lsPage, "lnkNew"), "lnkSave", "txtItemName=" & lsName)
            lsPage = Post(Lists, lsPage, "ddItemList", "ddItemList=" & Value("SELECT lower(substr(ListID, 2, 36)) FROM CustomddList WHERE ListName = @p0", lsName))
            lsPage = Post(Lists, lsPage, LastControl(lsPage, "gridList", "lnkInsert"), LastControl(lsPage, "gridList", "txtNewDescription") & "=C13 Shared")
        Next
        Assert.Equal("2", Value("SELECT COUNT(DISTINCT ListID) FROM CustomddListDetail WHERE Description = 'C13 Shared'"))
    End Sub

    ''' <summary>The project filter page, at the path the time card's and the lists' filter links
    ''' open, stores the checked projects as the user's project filter, and ticks only those when it
    ''' opens again (C13PF, part of their IDs, stays unticked).</summary>
    <Fact>
    Public Sub ProjectFilterFromTheTimeCard()
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('C13PF1', 'Filtered one', 'Active'), ('C13PF2', 'Filtered two', 'Active'), ('C13PF', 'Not filtered', 'Active')")
        Dim lsPage As String = Post("TimeExpense/TC1_AJAX.aspx", Post("TimeExpense/TC1_AJAX.aspx", Open("TimeExpense/TC1_AJAX.aspx"), "cmbViewBy", "cmbViewBy=Employee"), "lnkEmpProj2Filters")
        Assert.Contains(">C13PF2<", lsPage)
        lsPage = Post("Filters/FilterPageProjectBI.aspx", lsPage, "lnkSaveProjFilters", RowControl(lsPage, "C13PF1", "chkProj") & "=on", RowControl(lsPage, "C13PF2", "chkProj") & "=on")
        Assert.Contains("Changes Applied Successfully", lsPage)
        Assert.Contains("'C13PF1','C13PF2'", Value("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PROJ_FILTERS'"))
        lsPage = Open("Filters/FilterPageProjectBI.aspx")
        Assert.Matches("name=""" & Regex.Escape(RowControl(lsPage, "C13PF1", "chkProj")) & """[^>]*checked", lsPage)
        Assert.DoesNotMatch("name=""" & Regex.Escape(RowControl(lsPage, "C13PF", "chkProj")) & """[^>]*checked", lsPage)
        ' The filter holds for every later list of the user's: the other tests' lists go on without it.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PROJ_FILTERS'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID IN ('C13PF1', 'C13PF2', 'C13PF')")
    End Sub

    ''' <summary>The expense filter page, opened from the expense log's filter link, stores the
    ''' checked expense codes as the user's expense filter.</summary>
    <Fact>
    Public Sub ExpenseFilterFromTheExpenseLog()
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription, IsInActive) VALUES ('C13XF1', 'Filtered one', 0), ('C13XF2', 'Filtered two', 0)")
        Dim lsPage As String = Post("TimeExpense/EL1.aspx", Post("TimeExpense/EL1.aspx", Open("TimeExpense/EL1.aspx"), "cmbViewBy", "cmbViewBy=Employee"), "lnkExpenseFilters")
        lsPage = Post("Filters/FilterPageExpense.aspx", lsPage, "lnkSaveProjFilters", RowControl(lsPage, "C13XF1", "chkSel") & "=on", RowControl(lsPage, "C13XF2", "chkSel") & "=on")
        Assert.Contains("'C13XF1','C13XF2'", Value("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_EXPENSE_FILTERS'"))
        LoginSite.Execute("DELETE FROM Expense WHERE ExpID IN ('C13XF1', 'C13XF2')")
    End Sub

    ''' <summary>ChangeID renames an activity code and a client wherever they are used; the
    ''' filter pages store the checked clients and employees as the user's filter settings.</summary>
    <Fact>
    Public Sub ChangeIDAndFilters()
        LoginSite.Execute("DELETE FROM Activity WHERE ActivityID IN ('C13R:', 'C13S:')")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID IN ('C13CR', 'C13CS')")
        LoginSite.Execute("INSERT INTO Activity (ActivityID, ActivityDescription) VALUES ('C13R:', 'Renamed')")
        LoginSite.Execute("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('C13CR', 'Renamed', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ClientID) VALUES ('C13P2', 'C13CR')")
        Dim lsPage As String = Post("ChangeID.aspx", Open("ChangeID.aspx"), "SelectIDtoChange", "SelectIDtoChange=Activity")
        Assert.Contains("Activity ID has been changed successfully.", Post("ChangeID.aspx", lsPage, "lnkSave", "txtOldID=C13R:", "txtNewID=C13S:", "confirmstatus=true"))
        Assert.Equal("C13S:", Value("SELECT group_concat(ActivityID) FROM Activity WHERE ActivityID IN ('C13R:', 'C13S:')"))
        Post("ChangeID.aspx", Open("ChangeID.aspx"), "lnkSave", "txtOldID=C13CR", "txtNewID=C13CS", "confirmstatus=true")
        Assert.Equal("C13CS", Value("SELECT ClientID FROM Project WHERE ProjectID = 'C13P2'"))
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'C13P2'")

        lsPage = Open("Filters/FilterPageClient.aspx")
        lsPage = Post("Filters/FilterPageClient.aspx", lsPage, "lnkSaveClieFilters", RowControl(lsPage, "C13CS", "chkClie") & "=on")
        Assert.Contains("Changes Applied Successfully", lsPage)
        Assert.Contains("'C13CS'", Value("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_CLIENT_FILTERS'"))
        lsPage = Open("Filters/FilterPageClient.aspx")
        Assert.Matches("name=""" & Regex.Escape(RowControl(lsPage, "C13CS", "chkClie")) & """[^>]*checked", lsPage)

        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('C13EF', 'Filtered', 'Active', 0)")
        lsPage = Open("Filters/FilterPageEmployee.aspx")
        Post("Filters/FilterPageEmployee.aspx", lsPage, "lnkSaveProjFilters", RowControl(lsPage, "C13EF", "chkEmp") & "=on")
        Assert.Contains("'C13EF'", Value("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_EMP_FILTERS'"))
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName IN ('BQWS2015_SUPERVISOR_CLIENT_FILTERS', 'BQWS2015_SUPERVISOR_EMP_FILTERS')")
    End Sub

End Class
