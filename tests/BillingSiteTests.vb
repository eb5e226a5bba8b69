' Billing, retainers, memorized invoices, time and expense details, purchase orders and other
' pages, through the running site behind the login (LoginSite). The rows these
' tests put into the site's company database carry IDs that start with BST.
<Collection("Site")>
Public Class BillingSiteTests

    ''' <summary>
    ''' The LoginSite fixture passed into the constructor, kept for every helper and test of the
    ''' class. Each test makes all its requests through it: LoggedIn hands back a CookieContainer
    ''' that acts as that user's session, GetPage and PostBack take that container, and Execute and
    ''' Scalar read and write the site's database directly.
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this setup runs before every
    ''' test. The Collection attribute makes xUnit pass in one shared LoginSite and keeps the
    ''' collection's tests from running in parallel, which is why the tests can share rows and
    ''' sessions in one database.
    ''' </summary>
    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        ' The site starts at the first request; its company database is there from then on.
        LoginSite.LoggedIn("supervisor", "supervisor")
        ' Clears every invoice whose number starts with BST- so the fixed numbers the tests insert
        ' (BST-901 and the rest) are free again. A renamed invoice such as BST-908 is also caught
        ' by the pattern. A draft's bracketed number or a posted numeric one is not, so the draft
        ' test removes its own row.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionInvNum LIKE 'BST-%'")
        ' INSERT OR REPLACE keeps this setup repeatable: the client and the project below are
        ' written again before each test instead of failing on the existing key. The project is
        ' Hourly with a contract amount of 0, and the review, retainer and details tests bill
        ' against it.
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('BST-C1', 'Bst Alder', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus) VALUES ('BST-P1', 'Bst Build', 'BST-C1', 'Hourly', 0, 'Active')")
    End Sub

    ' An invoice of BST-P1 in TransactionTable, as the billing review writes it.
    Private Function NewInvoice(ByVal psInvNum As String, ByVal psAmount As String) As String
        Dim lsID As String = "{" & Guid.NewGuid().ToString().ToUpper() & "}"
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv) " &
                          "VALUES (@p0, @p1, 'BST-P1', 'BST-C1', '2026-05-04 00:00:00', '2026-05-04 00:00:00', @p2, @p2, 0, 0, 0, 0, 0, 0)", lsID, psInvNum, psAmount)
        Return lsID
    End Function

    ' The name of the invoice review's row check box whose invoice number box holds psInvNum.
    Private Shared Function ReviewRow(ByVal psPage As String, ByVal psInvNum As String) As String
        Return Regex.Match(psPage, "value=""" & Regex.Escape(psInvNum) & """ name=""(gridIR\$ctl\d+)\$txtInvoiceNo""").Groups(1).Value
    End Function

    ' Invoice Review lists the invoices; a checked invoice's memo is saved by the memo window, and
    ' Invoice Details opens it from the link the review writes.
    <Fact>
    Public Sub TheReviewListsAnInvoiceWhoseMemoAndDetailsOpenFromIt()
        ' Each test logs in again and gets its own cookie container, so session state built up by
        ' one test does not carry into the next.
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewInvoice("BST-901", "275")
        Dim lsPage As String = LoginSite.GetPage("Billing/InvReview.aspx", lcSession)
        Dim lsRow As String = ReviewRow(lsPage, "BST-901")
        Assert.NotEqual("", lsRow)
        ' Clicking a row's check box is sent as a postback whose event target is the check box,
        ' with "on" as its value. The page returned here, not the first one, is posted next, so
        ' the following click carries the selection.
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, lsRow & "$chkSelected", lcSession, lsRow & "$chkSelected=on")
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "LinkInvoiceDetails", lcSession)
        ' The review answers the details link with a page that names InvoiceDetails.aspx and the
        ' invoice number, rather than going there itself, so the test only checks that URL and
        ' then opens it with its own GET.
        Assert.Contains("InvoiceDetails.aspx?InvoiceNo=BST-901", lsPage)
        Dim lsDetails As String = LoginSite.GetPage("Billing/InvoiceDetails.aspx?InvoiceNo=BST-901", lcSession)
        Assert.Contains("value=""BST-P1""", lsDetails)
        Assert.Contains("value=""Bst Build""", lsDetails)
        ' The memo window is opened without an invoice number. The stored memo still lands on
        ' BST-901, so the site carries the checked invoice over from the review's postbacks in
        ' this session.
        Dim lsMemo As String = LoginSite.GetPage("Billing/IRMemo.aspx", lcSession)
        LoginSite.PostBack("Billing/IRMemo.aspx", lsMemo, "lnkSave", lcSession, "txtMemo=Bst net 30", "txtMemo2=Bst second")
        ' The two memo columns are joined with '|' so that one scalar checks both.
        Assert.Equal("Bst net 30|Bst second", LoginSite.Scalar("SELECT TransactionMemo || '|' || TransactionMemo2 FROM TransactionTable WHERE TransactionInvNum = 'BST-901'"))
    End Sub

    ' Update Invoice No. renames the checked invoice and stores the printed-on date typed in its row.
    <Fact>
    Public Sub UpdateInvoiceNoRenamesTheCheckedInvoice()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewInvoice("BST-907", "80")
        Dim lsPage As String = LoginSite.GetPage("Billing/InvReview.aspx", lcSession)
        Dim lsRow As String = ReviewRow(lsPage, "BST-907")
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, lsRow & "$chkSelected", lcSession, lsRow & "$chkSelected=on")
        ' The new number, the printed-on date and the row's check box are all sent in this one
        ' postback. The date is typed as 5/6/2026; the query finds the row under its new number
        ' and compares only the first 10 characters, 2026-05-06, so any time part stored after it
        ' does not matter.
        LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "lnkUpdateInvNo", lcSession, lsRow & "$chkSelected=on", lsRow & "$txtInvoiceNo=BST-908", lsRow & "$txtPrintedOn=5/6/2026")
        Assert.Equal("2026-05-06", LoginSite.Scalar("SELECT substr(LastPrintedOn, 1, 10) FROM TransactionTable WHERE TransactionInvNum = 'BST-908'"))
    End Sub

    ' Post turns a checked draft that has no custom number into an invoice with the next number.
    <Fact>
    Public Sub PostingADraftWithoutACustomNumberGivesItTheNextNumber()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsID As String = NewInvoice("BST-909", "90")
        ' The row becomes a draft: the number is wrapped in angle brackets and IsDraft is -1, the
        ' value Visual Basic uses for True. The row is reached by its TransactionID because its
        ' number will change.
        LoginSite.Execute("UPDATE TransactionTable SET TransactionInvNum = '<BST-909>', IsDraft = -1 WHERE TransactionID = @p0", lsID)
        Try
            Dim lsPage As String = LoginSite.GetPage("Billing/InvReview.aspx", lcSession)
            ' The draft filter is switched on by a postback. Every later postback in this test
            ' sends chkDraftInv=on again so the drafts stay listed.
            lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "chkDraftInv", lcSession, "chkDraftInv=on")
            ' The page writes '<' in the attribute value as &lt; but leaves '>' as it is, so the
            ' row is looked up by the encoded form, not by the raw number.
            Dim lsRow As String = ReviewRow(lsPage, "&lt;BST-909>")
            lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, lsRow & "$chkSelected", lcSession, "chkDraftInv=on", lsRow & "$chkSelected=on")
            LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "lnkMarkPrinted", lcSession, "chkDraftInv=on", lsRow & "$chkSelected=on")
            ' The expected result is digits only followed by |0: the draft gets a plain numeric
            ' number and is no longer a draft. The exact number depends on the numbering already
            ' in the database, so only its shape is checked.
            Assert.Matches("^\d+\|0$", LoginSite.Scalar("SELECT TransactionInvNum || '|' || IsDraft FROM TransactionTable WHERE TransactionID = @p0", lsID))
        Finally
            ' The deletion is in Finally and goes by TransactionID because the new numeric number
            ' does not match the constructor's BST-% cleanup; without it a failed run would leave
            ' the row behind.
            LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionID = @p0", lsID)
        End Try
    End Sub

    ' Opened bare, as nothing but the review links it, Invoice Details is an empty form.
    <Fact>
    Public Sub InvoiceDetailsWithoutAnInvoiceIsAnEmptyForm()
        ' No InvoiceNo is given. The page must still render its invoice-number label and no
        ' exception text.
        Dim lsPage As String = LoginSite.GetPage("Billing/InvoiceDetails.aspx", LoginSite.LoggedIn("supervisor", "supervisor"))
        Assert.Contains("lblInvNum", lsPage)
        Assert.DoesNotContain("Exception", lsPage)
    End Sub

    ' Invoice Details shows the totals of an invoice whose transactions carry no tax amounts.
    <Fact>
    Public Sub InvoiceDetailsShowsTheTotalsOfAnInvoiceWithoutTaxes()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewInvoice("BST-905", "120")
        Dim lsPage As String = LoginSite.GetPage("Billing/InvReview.aspx", lcSession)
        Dim lsRow As String = ReviewRow(lsPage, "BST-905")
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, lsRow & "$chkSelected", lcSession, lsRow & "$chkSelected=on")
        LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "LinkInvoiceDetails", lcSession)
        ' The inserted invoice has no payment applied (TransactionPayAmtApplied is 0), so the
        ' received-payment box shows $0.00. The review postbacks before it are needed only to
        ' reach Invoice Details the way a user does.
        Assert.Contains("value=""$0.00"" name=""lblPayRec""", LoginSite.GetPage("Billing/InvoiceDetails.aspx?InvoiceNo=BST-905", lcSession))
    End Sub

    ' The review's Memorize link opens the schedule form; an empty name is refused with the page's
    ' message, a named schedule is saved for the invoice, then renamed and deleted from the schedule list.
    <Fact>
    Public Sub AnInvoiceIsMemorizedAndItsScheduleUpdated()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsID As String = NewInvoice("BST-902", "300").Trim("{"c, "}"c)
        ' Old schedules named Bst are removed first so the name lookups below find only the rows
        ' this test saves.
        LoginSite.Execute("DELETE FROM RecurringSchedules WHERE RecurringName LIKE 'Bst%'")
        Dim lsUrl As String = "Billing/MemorizedInvoicesMain.aspx?TransactionID=" & lsID & "&TransactionInvNum=BST-902&TransactionInvBillAmt=300&CalledFrom=IR"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
        ' Posted with no fields, the save is refused with the page's own message. The original
        ' lsPage is kept and reused for the real save.
        Assert.Contains("Please enter memorized record name.", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession))
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession, "txtName=Bst monthly", "txtProcessedByEmp=SUPERVISOR", "txtStartDate=5/1/2026", "ddFrequency=Monthly")
        ' One scalar checks four stored columns: the chosen Monthly frequency, the employee from
        ' the form, and the 1 and 0 the page wrote on its own for AlertType and BQTableID.
        Assert.Equal("Monthly|1|SUPERVISOR|0", LoginSite.Scalar("SELECT Frequency || '|' || AlertType || '|' || EmployeeID || '|' || BQTableID FROM RecurringSchedules WHERE RecurringName = 'Bst monthly' AND TransactionID = @p0", "{" & lsID & "}"))
        lsPage = LoginSite.GetPage("Billing/MemorizedInvoicesMain.aspx", lcSession)
        ' Singleline lets .*? run across line breaks. The lazy match takes the first edit button
        ' after the schedule's name cell; &#39; is the HTML-encoded quote inside the __doPostBack
        ' call. The captured control name becomes the event target of the next postback.
        Dim lsEdit As String = Regex.Match(lsPage, ">Bst monthly<.*?__doPostBack\(&#39;(gridMI\$ctl\d+\$imgEdit)", RegexOptions.Singleline).Groups(1).Value
        lsPage = LoginSite.PostBack("Billing/MemorizedInvoicesMain.aspx", lsPage, lsEdit, lcSession)
        ' The update sends only the new name and frequency; the later lookup by the new name shows
        ' that the same row was changed.
        LoginSite.PostBack("Billing/MemorizedInvoicesMain.aspx", lsPage, "lnkUpdate", lcSession, "txtName=Bst quarterly", "ddFrequency=Quarterly")
        Assert.Equal("Quarterly", LoginSite.Scalar("SELECT Frequency FROM RecurringSchedules WHERE RecurringName = 'Bst quarterly'"))
        lsPage = LoginSite.GetPage("Billing/MemorizedInvoicesMain.aspx", lcSession)
        ' The delete button is found the same way as the edit button, after the renamed schedule's
        ' cell, on a freshly loaded list.
        Dim lsDelete As String = Regex.Match(lsPage, ">Bst quarterly<.*?__doPostBack\(&#39;(gridMI\$ctl\d+\$imgDeleteButton)", RegexOptions.Singleline).Groups(1).Value
        LoginSite.PostBack("Billing/MemorizedInvoicesMain.aspx", lsPage, lsDelete, lcSession)
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM RecurringSchedules WHERE RecurringName = 'Bst quarterly'"))
    End Sub

    ' An annual schedule memorized to repeat once shows one repetition when it is opened again.
    <Fact>
    Public Sub AnAnnualScheduleShowsItsRepetitions()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsID As String = NewInvoice("BST-906", "300").Trim("{"c, "}"c)
        LoginSite.Execute("DELETE FROM RecurringSchedules WHERE RecurringName LIKE 'Bst%'")
        Dim lsUrl As String = "Billing/MemorizedInvoicesMain.aspx?TransactionID=" & lsID & "&TransactionInvNum=BST-906&TransactionInvBillAmt=300&CalledFrom=IR"
        ' Expire=optRepeat picks the radio choice that ends the schedule after a count of runs,
        ' and txtRepeat gives that count, 1.
        LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, lcSession), "lnkSave", lcSession, "txtName=Bst yearly", "txtProcessedByEmp=SUPERVISOR", "txtStartDate=5/1/2026", "ddFrequency=Annually", "Expire=optRepeat", "txtRepeat=1")
        Dim lsPage As String = LoginSite.GetPage("Billing/MemorizedInvoicesMain.aspx", lcSession)
        Dim lsEdit As String = Regex.Match(lsPage, ">Bst yearly<.*?__doPostBack\(&#39;(gridMI\$ctl\d+\$imgEdit)", RegexOptions.Singleline).Groups(1).Value
        ' Reopening through the row's edit button must refill the repeat box with the saved count
        ' of 1.
        Assert.Contains("value=""1"" name=""txtRepeat""", LoginSite.PostBack("Billing/MemorizedInvoicesMain.aspx", lsPage, lsEdit, lcSession))
        ' This cleanup is not in Finally; if an assertion fails, the deletion at the start of this
        ' test and of the memorize test removes the leftover at the next run.
        LoginSite.Execute("DELETE FROM RecurringSchedules WHERE RecurringName LIKE 'Bst%'")
    End Sub

    ' Retainer History lists the clients; a client's row shows the invoices that used its retainer.
    <Fact>
    Public Sub RetainerHistoryShowsAClientsInvoices()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewInvoice("BST-903", "410")
        Dim lsPage As String = LoginSite.GetPage("Billing/RetainerHistory.aspx", lcSession)
        ' The pattern takes the Select link of the grid row whose next cell is BST-C1 and captures
        ' its control name as the postback target.
        Dim lsSelect As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridClientRH\$ctl\d+\$ctl00)&#39;[^>]*>Select</a></td><td>BST-C1<").Groups(1).Value
        Assert.NotEqual("", lsSelect)
        lsPage = LoginSite.PostBack("Billing/RetainerHistory.aspx", lsPage, lsSelect, lcSession)
        Assert.Contains("( BST-C1 )", lsPage)
        ' In the selected client's invoice list, BST-903 is followed by one plain cell and then a
        ' span whose text includes 410, the amount NewInvoice stored as service.
        Assert.Matches("BST-903</td><td>[^<]*</td><td>\s*<span[^>]*>[^<]*410", lsPage)
    End Sub

    ' The manual invoice's Time and Expense details save the hours, exclusions, units and the
    ' mark-billed choice typed into their grids.
    <Fact>
    Public Sub TimeAndExpenseDetailsSaveTheirRows()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Time and expense rows of BST-P1 are cleared first so the details grids list only the two
        ' pairs inserted below.
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID = 'BST-P1'")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE ProjectID = 'BST-P1'")
        ' Each string is "n|date|hours". The n is appended to a fixed ID prefix, so the assertions
        ' can name each row exactly. The two dates fall inside the April build range used below.
        For Each lsTE In {"1|2026-04-02|6", "2|2026-04-03|1.5"}
            Dim la() As String = lsTE.Split("|"c)
            LoginSite.Execute("INSERT INTO TimeEntry (TEID, ProjectID, EmployeeID, ActivityID, TEDate, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TEPosted, TEBillStatus, CreatedOn) " &
                              "VALUES (@p0, 'BST-P1', 'SUPERVISOR', 'A1', @p1, @p2, 100, 1, 0, 0, 0, -1, -1, 'N', @p1)", "{B5700000-0000-0000-0000-00000000000" & la(0) & "}", la(1) & " 00:00:00", la(2))
            ' Each expense is 2 units at a cost of 50 with a markup of 10, and its charge is 2 ×
            ' 50 × 1.10 = 110.
            LoginSite.Execute("INSERT INTO ExpenseLog (ELID, ProjectID, EmployeeID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, ELTax1, ELTax2, ELTax3, ELBillable, ELBilled, ELPosted, CurrencyMultiplier, CreatedOn) " &
                              "VALUES (@p0, 'BST-P1', 'SUPERVISOR', 'X1', @p1, 2, 50, 10, 110, 0, 0, 0, -1, 'N', -1, 1, @p1)", "{B5E00000-0000-0000-0000-00000000000" & la(0) & "}", la(1) & " 00:00:00")
        Next
        Dim lsPage As String = LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession)
        ' Typing a project is sent as a postback with the project box as event target, which loads
        ' the project before the details links are used.
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "txtProjectID", lcSession, "txtProjectID=BST-P1")
        ' The Time details link, with an April range that covers both entries, prepares the
        ' details for this session. The details page is then opened by its own GET with no query
        ' string.
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkTD", lcSession, "txtBuildDateFrom=4/1/2026", "txtBuildDateTo=4/30/2026")
        Dim lsDetails As String = LoginSite.GetPage("Billing/TEDetails.aspx", lcSession)
        ' Row names in an ASP.NET grid start at ctl02 after the header row. The assertions expect
        ' ctl02 to hold entry 1 (its hours become 5) and ctl03 entry 2 (excluded).
        LoginSite.PostBack("Billing/TEDetails.aspx", lsDetails, "lnkSave", lcSession, "gridTD$ctl02$txtBHrs=5", "gridTD$ctl03$chkExclude=on")
        ' Changing the hours stores 5.0 and moves the entry's status from N to L.
        Assert.Equal("5.0|L", LoginSite.Scalar("SELECT TEHours || '|' || TEBillStatus FROM TimeEntry WHERE TEID = '{B5700000-0000-0000-0000-000000000001}'"))
        ' The excluded entry keeps status N and gets no BRID.
        Assert.Equal("N|1", LoginSite.Scalar("SELECT TEBillStatus || '|' || (BRID IS NULL) FROM TimeEntry WHERE TEID = '{B5700000-0000-0000-0000-000000000002}'"))
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkExpDetails", lcSession, "txtBuildDateFrom=4/1/2026", "txtBuildDateTo=4/30/2026")
        lsDetails = LoginSite.GetPage("Billing/ExpDetails.aspx", lcSession)
        LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "lnkSave", lcSession, "gridED$ctl02$txtUnits=3", "gridED$ctl03$chkMarkBilled=on")
        ' Changing units from 2 to 3 recomputes the charge from cost and markup: 3 × 50 × 1.10 =
        ' 165.0. The entry's billed state becomes L.
        Assert.Equal("3|165.0|L", LoginSite.Scalar("SELECT ELUnits || '|' || ELChgAmt || '|' || ELBilled FROM ExpenseLog WHERE ELID = '{B5E00000-0000-0000-0000-000000000001}'"))
        ' Ticking mark-billed on the second expense row stores P as its billed state.
        Assert.Equal("P", LoginSite.Scalar("SELECT ELBilled FROM ExpenseLog WHERE ELID = '{B5E00000-0000-0000-0000-000000000002}'"))
    End Sub

    ' Two users pick their own project on the manual invoice, then each opens the Time details:
    ' the second user's entries are held for that user's invoice too (the first user's click had
    ' marked them handled for everyone, and the second got 'no associated Time Entry entries').
    <Fact>
    Public Sub TwoUsersOpenTheTimeDetailsOfTheirOwnInvoices()
        ' A second project for the same client gives the second user a project of their own.
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus) VALUES ('BST-P6', 'Bst Second', 'BST-C1', 'Hourly', 0, 'Active')")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID IN ('BST-P1', 'BST-P6')")
        Dim lcSessions As New List(Of System.Net.CookieContainer)
        Dim lsPages As New List(Of String)
        For Each lsProject As String In {"BST-P1", "BST-P6"}
            ' One time entry per project with an April date, so each user's Time details have
            ' something to list. The ID is a new GUID so the two inserts never collide.
            LoginSite.Execute("INSERT INTO TimeEntry (TEID, ProjectID, EmployeeID, ActivityID, TEDate, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TEPosted, TEBillStatus, CreatedOn) " &
                              "VALUES (@p0, @p1, 'SUPERVISOR', 'A1', '2026-04-02 00:00:00', 2, 100, 1, 0, 0, 0, -1, -1, 'N', '2026-04-02 00:00:00')", "{" & Guid.NewGuid().ToString().ToUpper() & "}", lsProject)
            lcSessions.Add(LoginSite.LoggedIn("supervisor", "supervisor"))
            ' lcSessions.Last is the session added just above, so each new login both loads the
            ' page and picks its own project. The page after the pick is kept for the clicks
            ' below.
            lsPages.Add(LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSessions.Last), "txtProjectID", lcSessions.Last, "txtProjectID=" & lsProject))
        Next
        For i As Integer = 0 To 1
            ' Both sessions click the Time details link one after the other. Each answer must
            ' contain the script that opens TEDetails.aspx, which is only checked, not followed.
            Assert.Contains("OpenTEELDetailsScreen('../Billing/TEDetails.aspx')", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPages(i), "lnkTD", lcSessions(i), "txtBuildDateFrom=4/1/2026", "txtBuildDateTo=4/30/2026"))
        Next
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID IN ('BST-P1', 'BST-P6')")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'BST-P6'")
    End Sub

    ' Two users pick their own project and type their own lines; the first user's invoice is
    ' processed with that user's client and total (it took the second user's client and lines).
    <Fact>
    Public Sub TwoUsersProcessManualInvoicesWithTheirOwnClientsAndLines()
        ' Two logins as the same user give two separate cookie containers and so two separate
        ' sessions.
        Dim lcA As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lcB As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProjectA As String = NewProjectThroughThePages("BSTM7", lcA)
        Dim lsProjectB As String = NewProjectThroughThePages("BSTM8", lcB)
        ' Project B is moved to client BST-C1 so the two invoices would differ in client as well
        ' as in lines.
        LoginSite.Execute("UPDATE Project SET ClientID = 'BST-C1' WHERE ProjectID = @p0", lsProjectB)
        Dim lsPageA As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcA), "txtProjectID", lcA, "txtProjectID=" & lsProjectA)
        Dim lsPageB As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcB), "txtProjectID", lcB, "txtProjectID=" & lsProjectB)
        ' A types one line of 100, then B types two lines, 200 and 300, before A processes.
        lsPageA = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPageA, "lnkAddItem", lcA, "grdManualInv$ctl02$txtNewDescription=Bst survey", "grdManualInv$ctl02$txtNewAmount=100")
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPageB, "lnkAddItem", lcB, "grdManualInv$ctl02$txtNewDescription=Bst frame", "grdManualInv$ctl02$txtNewAmount=200",
            "grdManualInv$ctl03$txtNewDescription=Bst trim", "grdManualInv$ctl03$txtNewAmount=300")
        ' The inner postback processes; the outer one answers the confirmation with "!btnNo",
        ' passed in the form PostBack takes. Both answers are needed before the invoice row
        ' exists.
        LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPageA, "lnkProcess", lcA, "txtDateFrom=4/1/2026", "txtDateTo=4/30/2026"), "!btnNo", lcA)
        ' A's invoice must carry A's client BSTMC and A's single line of 100.0, not B's client and
        ' its 200 + 300.
        Assert.Equal("BSTMC|100.0", LoginSite.Scalar("SELECT ClientID || '|' || TransactionInvBillAmt FROM TransactionTable WHERE ProjectID = @p0", lsProjectA))
        For Each lsProject As String In {lsProjectA, lsProjectB}
            ' Detail rows are removed first because they are found through their invoice's
            ' TransactionID. If TransactionTable were cleared first, the subquery would find
            ' nothing and the lines would stay.
            LoginSite.Execute("DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0)", lsProject)
            LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", lsProject)
            LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
        Next
    End Sub

    ' A line typed and then processed without Add: the invoice is saved with the total of the
    ' lines it is saved with, 150 (it kept the 100 of the lines before the typed one).
    <Fact>
    Public Sub ManualInvoiceProcessedAfterATypedLineKeepsTheTotalOfItsLines()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProject As String = NewProjectThroughThePages("BSTM9", lcSession)
        Dim lsPage As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkAddItem", lcSession, "grdManualInv$ctl02$txtNewDescription=Bst survey", "grdManualInv$ctl02$txtNewAmount=100")
        ' The second line (ctl03, 50) is sent with the process click without pressing Add. The
        ' stored total and the sum of stored lines must both be 100 + 50 = 150.
        LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession, "grdManualInv$ctl03$txtNewDescription=Bst stakes",
            "grdManualInv$ctl03$txtNewAmount=50", "txtDateFrom=4/1/2026", "txtDateTo=4/30/2026"), "!btnNo", lcSession)
        Assert.Equal("150.0|150.0", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || (SELECT SUM(ManInvDetailAmt) FROM ManInvDetail d WHERE d.TransactionID = t.TransactionID) FROM TransactionTable t WHERE ProjectID = @p0", lsProject))
        LoginSite.Execute("DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0)", lsProject)
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", lsProject)
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
    End Sub

    ' The invoice period is optional: a period that is no date keeps the invoice on the page (it
    ' went back to a new invoice, saved as if processed), and processing it again with the period
    ' blank stores it at 150 (before: only its lines were stored).
    <Fact>
    Public Sub ManualInvoiceProcessedWithoutAPeriodIsStored()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProject As String = NewProjectThroughThePages("BSTMP", lcSession)
        Dim lsPage As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkAddItem", lcSession, "grdManualInv$ctl02$txtNewDescription=Bst survey", "grdManualInv$ctl02$txtNewAmount=100")
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession, "grdManualInv$ctl03$txtNewDescription=Bst stakes",
            "grdManualInv$ctl03$txtNewAmount=50", "txtDateFrom=4/31/2026"), "!btnNo", lcSession)
        Assert.Contains("value=""" & lsProject & """", lsPage)
        ' Processing again from that page with both period boxes blank must store the invoice with
        ' both lines, 100 + 50 = 150.
        LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession, "txtDateFrom=", "txtDateTo="), "!btnNo", lcSession)
        Assert.Equal("150.0|150.0", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || (SELECT SUM(ManInvDetailAmt) FROM ManInvDetail d WHERE d.TransactionID = t.TransactionID) FROM TransactionTable t WHERE ProjectID = @p0", lsProject))
        LoginSite.Execute("DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0)", lsProject)
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", lsProject)
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
    End Sub

    ' A memo typed for one expense entry stays with it when the user sorts the grid (twice on
    ' Date, latest first) and picks another row; the save writes each entry's foreign cost.
    <Fact>
    Public Sub ExpenseDetailsKeepEachMemoWithItsEntryAfterASort()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE ProjectID = 'BST-P1'")
        ' Each string is "n|date|currency multiplier". Entry 1 has a multiplier of 1.25 and entry
        ' 2 has 1; each starts with the memo "Memo n".
        For Each lsEL In {"1|2026-04-02|1.25", "2|2026-04-03|1"}
            Dim la() As String = lsEL.Split("|"c)
            LoginSite.Execute("INSERT INTO ExpenseLog (ELID, ProjectID, EmployeeID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, ELTax1, ELTax2, ELTax3, ELBillable, ELBilled, ELPosted, CurrencyMultiplier, CreatedOn, ELMemo) " &
                              "VALUES (@p0, 'BST-P1', 'SUPERVISOR', 'X1', @p1, 2, 50, 10, 110, 0, 0, 0, -1, 'N', -1, @p2, @p1, @p3)", "{B5E10000-0000-0000-0000-00000000000" & la(0) & "}", la(1) & " 00:00:00", la(2), "Memo " & la(0))
        Next
        Dim lsPage As String = LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "txtProjectID", lcSession, "txtProjectID=BST-P1")
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkExpDetails", lcSession, "txtBuildDateFrom=4/1/2026", "txtBuildDateTo=4/30/2026")
        Dim lsDetails As String = LoginSite.GetPage("Billing/ExpDetails.aspx", lcSession)
        ' The first postback uses the row control at ctl02, which picks that row. The expected
        ' result ties the memo typed next to the 2026-04-02 entry.
        lsDetails = LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "gridED$ctl02$ctl00", lcSession)
        ' The memo "Parking" is sent with the first click on the header control at ctl01, which
        ' sorts the grid. The memo must stay with the row picked before the sort.
        lsDetails = LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "gridED$ctl01$ctl00", lcSession, "txtELMemo=Parking")
        lsDetails = LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "gridED$ctl01$ctl00", lcSession)
        ' After the second sort the latest date comes first, so the row at ctl02 is now the other
        ' entry. Picking it must not move the memo onto it.
        lsDetails = LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "gridED$ctl02$ctl00", lcSession)
        LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "lnkSave", lcSession)
        ' The subquery orders by ELDate so group_concat lists entry 1 before entry 2. The foreign
        ' cost is the cost times the multiplier: 50 × 1.25 = 62.5 and 50 × 1 = 50.0.
        Dim lsSaved As String = LoginSite.Scalar("SELECT group_concat(ELMemo || '|' || ELCostForeign, ';') FROM (SELECT * FROM ExpenseLog WHERE ProjectID = 'BST-P1' ORDER BY ELDate)")
        ' The rows are deleted before the assertion so that they are removed even when the
        ' comparison fails.
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE ProjectID = 'BST-P1'")
        Assert.Equal("Parking|62.5;Memo 2|50.0", lsSaved)
    End Sub

    ' The pages opened from the menu and from their links open without an error page, and the ones
    ' with a harmless mistake to check answer with their own message.
    <Fact>
    Public Sub ThePagesOpenWhereTheyAreLinkedAndCheckTheirInput()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Guid.Empty and BST1 are IDs that match no row, so these pages must also render for a
        ' record that is not there.
        For Each lsUrl In {"PurchaseOrder/PurchaseOrder.aspx", "PurchaseOrder/POClone.aspx?PONumberToBeCloned=BST1&POID=" & Guid.Empty.ToString(),
                           "PurchaseOrder/POTransHistory.aspx?ParamPOID=" & Guid.Empty.ToString() & "&TermID=&ParamchkShowAll=True",
                           "Billing/MemorizedInvoicesList.aspx", "Billing/InvoiceChange.aspx", "Billing/CreateManualInvoice.aspx?fBBFInvNum=BST1",
                           "Payments/CreditMemo.aspx"}
            Dim lsOpened As String = LoginSite.GetPage(lsUrl, lcSession)
            Assert.DoesNotContain("Exception", lsOpened)
            ' __VIEWSTATE shows that a full WebForms page came back and not a bare error answer.
            Assert.Contains("__VIEWSTATE", lsOpened)
        Next
        ' Collections are for the Enterprise edition: without a licence key the invoices page says
        ' so and the journal ends its answer empty. A refused key makes the site's edition Enterprise, so
        ' this class runs before the ones that post a key to the licence page (classes run in file order).
        Assert.Contains("This feature is not available in", LoginSite.GetPage("Collection/CollectionInvoices.aspx", lcSession))
        Assert.Equal("", LoginSite.GetPage("Collection/Collection_Journal.aspx", lcSession).Trim())
        ' The paid amount of 500 is larger than the total of 440, so the page answers with its own
        ' check message.
        Assert.Contains("Paid amount must be less than invoice amount", LoginSite.GetPage("Billing/frmPaymentDetail.aspx?pPaidToday=500&pTotal=440", lcSession))
        Dim lsPage As String = LoginSite.GetPage("ChartofAccounts/ChartofAccounts.aspx", lcSession)
        ' Only an account number is posted, so the save is refused for the missing type and name.
        Assert.Contains("Account Type, Account Number and Account Name are required fields.", LoginSite.PostBack("ChartofAccounts/ChartofAccounts.aspx", lsPage, "lnkSave", lcSession, "txtaccno=BST1"))
    End Sub

    ' A project made through the project screens (its client through the project's new-client
    ' window), as the opening balance needs: saving it is what puts its ID in the session.
    Private Function NewProjectThroughThePages(ByVal psCode As String, ByVal pcSession As System.Net.CookieContainer) As String
        ' The project's ID is the code and phase 01 joined by a colon, and that ID is returned at
        ' the end. Its invoices and the project itself are deleted first so a rerun with the same
        ' code starts clean.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", psCode & ":01")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", psCode & ":01")
        ' The shared client BSTMC is created through the new-client window only when it is not in
        ' the database yet, so every project made here belongs to it.
        If LoginSite.Scalar("SELECT COUNT(*) FROM Client WHERE ClientID = 'BSTMC'") = "0" Then
            Dim lsClient As String = LoginSite.GetPage("Project/ProjectAddNewClient.aspx", pcSession)
            LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsClient, "lnkOk", pcSession, "txtCliID=BSTMC", "txtCliCom=Bst Opening")
        End If
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectEdit.aspx", pcSession)
        ' The client box postback sends the client, code and phase together, and the page that
        ' comes back is the one saved.
        lsPage = LoginSite.PostBack("Project/ProjectEdit.aspx", lsPage, "txtClientAjax", pcSession, "txtClientAjax=BSTMC", "txtCode=" & psCode, "txtPhase=01")
        ' The save sends only name and manager; the rest comes from the page returned above.
        LoginSite.PostBack("Project/ProjectEdit.aspx", lsPage, "lnkSave", pcSession, "txtName=Bst " & psCode, "txtMangr=SUPERVISOR")
        Return psCode & ":01"
    End Function

    ' The billing schedule opened from a project: an amount of 0 is refused, two rows are saved,
    ' the second updated, the first deleted and the rest numbered again from 1.
    <Fact>
    Public Sub BillingScheduleRowsAreSavedUpdatedAndDeleted()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' A Fixed Fee project with a contract amount of 1000, so each schedule row's percent is
        ' its amount divided by 1000.
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus) VALUES ('BST-P2', 'Bst Fixed', 'BST-C1', 'Fixed Fee', 1000, 'Active')")
        LoginSite.Execute("DELETE FROM BillingScheduleDetail WHERE ProjectID = 'BST-P2'")
        Dim lsUrl As String = "Billing/BillingSchedule.aspx?FromProjects=true&ProjectID=BST-P2"
        ' The page after the lnkNew click, which opens an empty row, is kept and reused for both
        ' the refused save and the first real save.
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, lcSession), "lnkNew", lcSession)
        Assert.Contains("Please enter amount first", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession, "txtAmtEdtble=0"))
        ' chkExp=on is stored as -1 in BSDInclExp; the second row is saved without it and so
        ' stores 0.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession, "txtAmtEdtble=250", "txtRemainderDate=6/1/2026", "txtBSNotesEdtble=Bst first", "chkExp=on")
        lsPage = LoginSite.PostBack(lsUrl, LoginSite.PostBack(lsUrl, lsPage, "lnkNew", lcSession), "lnkSave", lcSession, "txtAmtEdtble=400", "txtRemainderDate=7/1/2026")
        ' Bill numbers 1 and 2, with 250 / 1000 = 25.0 percent and 400 / 1000 = 40.0 percent.
        Assert.Equal("1|250.0|25.0|-1;2|400.0|40.0|0", LoginSite.Scalar("SELECT group_concat(BSDBillNum || '|' || BSDAmount || '|' || BSDPercent || '|' || BSDInclExp, ';') FROM (SELECT * FROM BillingScheduleDetail WHERE ProjectID = 'BST-P2' ORDER BY BSDBillNum)"))
        ' The summary adds the rows: 250 + 400 = 650.
        Assert.Contains("value=""650"" name=""txtSumryBillAmount""", lsPage)
        ' The pattern takes the edit button of the grid row whose cells read BST-P2 and then bill
        ' number 2, and keeps the row prefix.
        Dim lsSecond As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridBS\$ctl\d+)\$imgEdit&#39;[^<]*</a></td><td>BST-P2</td><td>2<").Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsSecond & "$imgEdit", lcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkUpdate", lcSession, "txtAmtEdtble=500", "txtBSNotesEdtble=Bst second")
        ' The amount's header sorts (ascending, then descending).
        For i As Integer = 1 To 2
            ' The Amount header link is found again on each returned page because its name comes
            ' from the page. Clicking it twice sorts ascending and then descending.
            lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(gridBS\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Amount<").Groups(1).Value, lcSession)
        Next
        ' After the descending sort the updated bill 2 at 500 comes before bill 1 at 250.
        Assert.Matches("(?s)<td>BST-P2</td><td>2</td><td>500</td>.*<td>BST-P2</td><td>1</td><td>250</td>", lsPage)
        Dim lsFirst As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridBS\$ctl\d+)\$imgEdit&#39;[^<]*</a></td><td>BST-P2</td><td>1<").Groups(1).Value
        ' The row prefix is looked up again on the sorted page because the rows have moved.
        LoginSite.PostBack(lsUrl, lsPage, lsFirst & "$imgDeleteButton", lcSession)
        ' After bill 1 is deleted, the remaining row is numbered 1 and keeps its 500, its 50.0
        ' percent (500 / 1000) and its notes.
        Assert.Equal("1|500.0|50.0|Bst second", LoginSite.Scalar("SELECT group_concat(BSDBillNum || '|' || BSDAmount || '|' || BSDPercent || '|' || BSDNotes, ';') FROM BillingScheduleDetail WHERE ProjectID = 'BST-P2'"))
    End Sub

    ' A project's opening balance (the project history's link) is stored as a BBF invoice with its
    ' service and expense lines and its payment; a second one, without payment, is then edited.
    <Fact>
    Public Sub AnOpeningBalanceIsStoredAndEdited()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Making the project through the pages puts its ID in the session; the opening-balance
        ' form below is opened without naming a project.
        Dim lsProject As String = NewProjectThroughThePages("BSTM1", lcSession)
        Dim lsPage As String = LoginSite.GetPage("Billing/CreateManualInvoice.aspx?fBBFInvNum=", lcSession)
        ' With only a date and no amounts, the form refuses to process.
        Assert.Contains("requires a non zero Service or Expense amount", LoginSite.PostBack("Billing/CreateManualInvoice.aspx?fBBFInvNum=", lsPage, "lnkProcess", lcSession, "txtDateAsof=3/31/2026"))
        LoginSite.PostBack("Billing/CreateManualInvoice.aspx?fBBFInvNum=", lsPage, "lnkProcess", lcSession, "txtDateAsof=3/31/2026", "txtservicebilled=1200", "txtexpensebilled=300", "txtpaid=500")
        ' Service 1200 plus expense 300 gives 1500.0. The payment also has a row in
        ' TransactionTable that carries a PayID, so PayID IS NULL picks the invoice row.
        Assert.Equal("1500.0|1200.0|300.0|-1", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || ServiceAmt || '|' || ExpAmt || '|' || IsBBF FROM TransactionTable WHERE ProjectID = @p0 AND PayID IS NULL", lsProject))
        ' The payment of 500.0 is reached through the PayID its transaction row points to, and it
        ' is marked as BBF too.
        Assert.Equal("500.0|-1", LoginSite.Scalar("SELECT PayAmt || '|' || Payment.IsBBF FROM Payment JOIN TransactionTable t ON t.PayID = Payment.PayID WHERE t.ProjectID = @p0", lsProject))
        ' One detail line for service and one for expense.
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM ManInvDetail m JOIN TransactionTable t ON m.TransactionID = t.TransactionID WHERE t.ProjectID = @p0", lsProject))
        ' Creating a second project moves the session on to that project, so the next form stores
        ' against it.
        lsProject = NewProjectThroughThePages("BSTM2", lcSession)
        LoginSite.PostBack("Billing/CreateManualInvoice.aspx?fBBFInvNum=", LoginSite.GetPage("Billing/CreateManualInvoice.aspx?fBBFInvNum=", lcSession), "lnkProcess", lcSession, "txtDateAsof=3/31/2026", "txtservicebilled=800")
        ' The invoice's own number in fBBFInvNum opens the stored opening balance for editing.
        Dim lsUrl As String = "Billing/CreateManualInvoice.aspx?fBBFInvNum=" & LoginSite.Scalar("SELECT TransactionInvNum FROM TransactionTable WHERE ProjectID = @p0", lsProject)
        Dim lsEdit As String = LoginSite.GetPage(lsUrl, lcSession)
        Assert.Contains("value=""$800.00"" name=""txtservicebilled""", lsEdit)
        ' Service 900 and expense 50 give a total of 950.
        LoginSite.PostBack(lsUrl, lsEdit, "lnkProcess", lcSession, "txtservicebilled=900", "txtexpensebilled=50")
        Assert.Equal("950.0|900.0|50.0", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || ServiceAmt || '|' || ExpAmt FROM TransactionTable WHERE ProjectID = @p0", lsProject))
        ' The expense line added by the edit belongs to the stored invoice.
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM ManInvDetail m JOIN TransactionTable t ON m.TransactionID = t.TransactionID WHERE t.ProjectID = @p0", lsProject))
    End Sub

    ' Opened with a number (the retainer's "0") for a project that has no opening balance yet, the
    ' form still stores the invoice.
    <Fact>
    Public Sub AnOpeningBalanceOpenedWithANumberIsStoredForAProjectWithoutOne()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProject As String = NewProjectThroughThePages("BSTM4", lcSession)
        ' The number 0 in the query string names no stored opening balance, and processing must
        ' still create one for the session's project.
        Const Url As String = "Billing/CreateManualInvoice.aspx?fBBFInvNum=0"
        LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "lnkProcess", lcSession, "txtDateAsof=3/31/2026", "txtservicebilled=700")
        ' CAST to INTEGER compares 700 without depending on how the stored number is printed.
        Assert.Equal("700", LoginSite.Scalar("SELECT CAST(TransactionInvBillAmt AS INTEGER) FROM TransactionTable WHERE ProjectID = @p0 AND PayID IS NULL", lsProject))
        LoginSite.Execute("DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0)", lsProject)
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", lsProject)
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
    End Sub

    ' A budget picked on the manual invoice gives each activity its own tax: one without rates
    ' after a taxed one has none. The budget, whose status is empty, is no estimate.
    <Fact>
    Public Sub AManualInvoiceFromABudgetTaxesEachActivityByItsOwnRates()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProject As String = NewProjectThroughThePages("BSTM5", lcSession)
        LoginSite.Execute("DELETE FROM BudgetActivity WHERE BudgetID = 'BST-B1'")
        LoginSite.Execute("INSERT OR REPLACE INTO Budget (BudgetID, BudgetGroupDesc, IsEstimate) VALUES ('BST-B1', 'Bst budget', 0)")
        ' The taxed activity has rates 5 and 7. The untaxed one below leaves all three rate
        ' columns out, so they stay unset.
        LoginSite.Execute("INSERT INTO BudgetActivity (BAID, BudgetID, BADescription, BAHours, BARate, BATax1_Rate, BATax2_Rate, BATax3_Rate) VALUES (@p0, 'BST-B1', 'Bst taxed', 2, 100, 5, 7, 0)", "{" & Guid.NewGuid().ToString().ToUpper() & "}")
        LoginSite.Execute("INSERT INTO BudgetActivity (BAID, BudgetID, BADescription, BAHours, BARate) VALUES (@p0, 'BST-B1', 'Bst untaxed', 1, 50)", "{" & Guid.NewGuid().ToString().ToUpper() & "}")
        Dim lsPage As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        ' Only the ddEstimate select element is searched, so BST-B1 appearing elsewhere on the
        ' page does not matter; IsEstimate 0 keeps it out of this list.
        Assert.DoesNotContain(">BST-B1<", Regex.Match(lsPage, "(?s)<select name=""ddEstimate"".*?</select>").Value)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "ddBudget", lcSession, "ddBudget=BST-B1")
        ' The budget's activities fill the grid, and the second one, the untaxed activity, is in
        ' row ctl03.
        Assert.Contains("value=""Bst untaxed"" name=""grdManualInv$ctl03$txtNewDescription""", lsPage)
        ' Its tax percent must be 0 and not the rates of the taxed row above it.
        Assert.Contains("value=""0"" name=""grdManualInv$ctl03$txtNewTaxPerc""", lsPage)
        LoginSite.Execute("DELETE FROM BudgetActivity WHERE BudgetID = 'BST-B1'")
        LoginSite.Execute("DELETE FROM Budget WHERE BudgetID = 'BST-B1'")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
    End Sub

    ' A manual invoice with a service line and an expense line is processed and stored.
    <Fact>
    Public Sub AManualInvoiceIsProcessedWithItsLines()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProject As String = NewProjectThroughThePages("BSTM3", lcSession)
        Dim lsPage As String = LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession)
        ' Processing before a project is picked is refused with the page's message.
        Assert.Contains("and other details before Processing", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession))
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        ' The service line is 4 units at 100 = 400. The expense line is 60, marked by
        ' chkNewIsExpense.
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkAddItem", lcSession,
            "grdManualInv$ctl02$txtNewDescription=Bst design", "grdManualInv$ctl02$txtNewUnits=4", "grdManualInv$ctl02$txtNewRate=100", "grdManualInv$ctl02$txtNewAmount=400",
            "grdManualInv$ctl03$txtNewDescription=Bst travel", "grdManualInv$ctl03$txtNewAmount=60", "grdManualInv$ctl03$chkNewIsExpense=on")
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession, "txtDateFrom=4/1/2026", "txtDateTo=4/30/2026")
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "!btnNo", lcSession)
        ' 400 + 60 = 460, split into service and expense, with TransactionManInv -1 marking a
        ' manual invoice.
        Assert.Equal("460.0|400.0|60.0|-1", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || ServiceAmt || '|' || ExpAmt || '|' || TransactionManInv FROM TransactionTable WHERE ProjectID = @p0", lsProject))
        ' Ordering by ManInvItemType DESC lists the service line (type 1) before the expense line
        ' (type 0).
        Assert.Equal("Bst design|1|400.0;Bst travel|0|60.0", LoginSite.Scalar("SELECT group_concat(ManInvDetailDesc || '|' || ManInvItemType || '|' || ManInvDetailAmt, ';') FROM (SELECT m.* FROM ManInvDetail m JOIN TransactionTable t ON m.TransactionID = t.TransactionID WHERE t.ProjectID = @p0 ORDER BY ManInvItemType DESC)", lsProject))
        ' Picked from the invoice list, the invoice comes back with its lines.
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        ' The invoice list's option values are the TransactionID without braces and in lower case,
        ' so the stored ID is changed to that form.
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "ddInvNum", lcSession, "ddInvNum=" & LoginSite.Scalar("SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0", lsProject).Trim("{"c, "}"c).ToLower())
        Assert.Contains("value=""Bst travel"" name=""grdManualInv$ctl03$txtNewDescription""", lsPage)
        Assert.Contains("value=""$460.00"" name=""lblBalDue""", lsPage)
    End Sub

    ' A manual invoice whose date box holds no date is refused with a message (it was stored with
    ' the least date, or the page failed); with the date put right it is processed with that date.
    <Fact>
    Public Sub AManualInvoiceWithoutADateIsNotProcessed()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' The same code as the budget test; NewProjectThroughThePages deletes that project's
        ' invoices and the project first, so this test starts from a new one.
        Dim lsProject As String = NewProjectThroughThePages("BSTM5", lcSession)
        Dim lsPage As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkAddItem", lcSession, "grdManualInv$ctl02$txtNewDescription=Bst survey", "grdManualInv$ctl02$txtNewAmount=400")
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession, "txtDateFrom=4/1/2026", "txtDateTo=4/30/2026")
        ' The invoice date 4/31/2026 is not a date, so answering the confirmation is refused with
        ' a message.
        Assert.Contains("Please enter a valid Invoice date.", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "!btnNo", lcSession, "txtInvDate=4/31/2026"))
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM TransactionTable WHERE ProjectID = @p0", lsProject))
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "!btnNo", lcSession, "txtInvDate=4/30/2026")
        ' The total of 400.0 and the invoice date typed at the confirmation, compared on its first
        ' 10 characters.
        Assert.Equal("400.0|2026-04-30", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || substr(InvoiceDate, 1, 10) FROM TransactionTable WHERE ProjectID = @p0", lsProject))
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
    End Sub

    ' A stored manual invoice picked again from the invoice list shows the retainage it was stored
    ' with: its own retainage is not counted a second time against the project's max (it showed
    ' $400.00). A line added to it without units or class is taken without an error alert.
    <Fact>
    Public Sub AReopenedManualInvoiceKeepsItsRetainage()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsProject As String = NewProjectThroughThePages("BSTM6", lcSession)
        ' A retainage of 10 percent, up to 1000 per project.
        LoginSite.Execute("UPDATE Project SET RetainagePercent = 10, MaxRetainageAmt = 1000 WHERE ProjectID = @p0", lsProject)
        Dim lsPage As String = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkAddItem", lcSession, "grdManualInv$ctl02$txtNewDescription=Bst frame", "grdManualInv$ctl02$txtNewAmount=6000")
        ' 10 percent of 6000 is 600, which is under the 1000 maximum, so 600 is stored as
        ' retainage.
        LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkProcess", lcSession, "txtDateFrom=4/1/2026", "txtDateTo=4/30/2026"), "!btnNo", lcSession)
        Assert.Equal("600", LoginSite.Scalar("SELECT CAST(RetainageAmount AS INTEGER) FROM TransactionTable WHERE ProjectID = @p0", lsProject))
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession), "txtProjectID", lcSession, "txtProjectID=" & lsProject)
        ' Reopening the invoice from the list. The retainage of its own stored row must not count
        ' against the 1000 maximum a second time.
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "ddInvNum", lcSession, "ddInvNum=" & LoginSite.Scalar("SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0", lsProject).Trim("{"c, "}"c).ToLower())
        Assert.Contains("value=""$600.00"" name=""txtRetainage""", lsPage)
        ' The balance due is 6000 − 600 = 5,400.
        Assert.Contains("value=""$5,400.00"" name=""lblBalDue""", lsPage)
        ' The added line has only a description and an amount, without units or class.
        Assert.DoesNotContain("Expected type is", LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkAddItem", lcSession, "grdManualInv$ctl03$txtNewDescription=Bst trim", "grdManualInv$ctl03$txtNewAmount=1000"))
        LoginSite.Execute("DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = @p0)", lsProject)
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = @p0", lsProject)
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = @p0", lsProject)
    End Sub

    ' Retainer invoices of a project, opened from the retainer history: an amount of 0 and a used
    ' number are refused, one is saved, edited from its row and deleted.
    <Fact>
    Public Sub RetainerInvoicesAreSavedEditedAndDeleted()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Retainer rows numbered BSTR are cleared so BSTR1 is free at the start.
        LoginSite.Execute("DELETE FROM RetainerHistory WHERE TransactionInvNum LIKE 'BSTR%'")
        Dim lsUrl As String = "Billing/RetainerInvoice.aspx?pClientID=BST-C1&pProjectID=BST-P1"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
        Assert.Contains("Retainer amount can not be less or equal to zero.", LoginSite.PostBack(lsUrl, lsPage, "lnkProcess", lcSession, "txtRetainerAmount=0"))
        ' HiddenFieldClientID is set as the page's own script would set it. The page that comes
        ' back is reused for the later checks.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkProcess", lcSession, "txtRetainerAmount=300", "txtDescription=Bst retainer", "txtInvoiceNo=BSTR1", "HiddenFieldClientID=BST-C1")
        ' A second retainer with the same number BSTR1 is refused, and the stored row keeps its
        ' values.
        Assert.Contains("This Retainer Invoice No. has been already used.", LoginSite.PostBack(lsUrl, lsPage, "lnkProcess", lcSession, "txtRetainerAmount=200", "txtInvoiceNo=BSTR1"))
        Assert.Equal("BST-P1|BST-C1|300.0|Bst retainer", LoginSite.Scalar("SELECT ProjectID || '|' || ClientID || '|' || TransactionInvBillAmt || '|' || TransactionMemo FROM RetainerHistory WHERE TransactionInvNum = 'BSTR1'"))
        ' The row's edit control is an image input; its name gives the row prefix.
        Dim lsRow As String = Regex.Match(lsPage, "<td>BSTR1</td><td><input type=""image"" name=""(gridRI\$ctl\d+)\$imgEdit""").Groups(1).Value
        ' An image input posts its name with .x and .y click coordinates. The "-" event target is
        ' passed so the row's button, not a __doPostBack target, carries the click.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "-", lcSession, lsRow & "$imgEdit.x=1", lsRow & "$imgEdit.y=1")
        ' With the row in edit mode, Process updates the same retainer to 350.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkProcess", lcSession, "txtRetainerAmount=350", "txtDescription=Bst changed")
        Assert.Equal("350.0|Bst changed", LoginSite.Scalar("SELECT TransactionInvBillAmt || '|' || TransactionMemo FROM RetainerHistory WHERE TransactionInvNum = 'BSTR1'"))
        ' The delete is sent the same way as the edit, through the image input's coordinates.
        LoginSite.PostBack(lsUrl, lsPage, "-", lcSession, lsRow & "$imgDeleteButton.x=1", lsRow & "$imgDeleteButton.y=1")
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM RetainerHistory WHERE TransactionInvNum = 'BSTR1'"))
    End Sub

    ' A memorized manual invoice lists its due dates in date order with its invoice, project and
    ' client; processing a later date after skipping one asks first, then makes the invoice.
    <Fact>
    Public Sub AMemorizedInvoiceIsListedAndProcessed()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsID As String = NewInvoice("BST-904", "275")
        ' Every schedule of SUPERVISOR is deleted so that only the one inserted below is listed
        ' and processed.
        LoginSite.Execute("DELETE FROM RecurringSchedules WHERE EmployeeID = 'SUPERVISOR'")
        ' A monthly schedule starting 2026-01-01 for the invoice made just above, with
        ' ProcessCounter 0.
        LoginSite.Execute("INSERT INTO RecurringSchedules (RecurringID, RecurringName, TransactionID, EmployeeID, Frequency, StartDate, ProcessCounter, RecurOption, RecurValue, isInActive, AlertType, BQTableID, TransactionOption, ProcessAsDraft, UseMemoOnInvoice) " &
                          "VALUES ('{B5700000-0000-0000-0000-0000000000A1}', 'Bst monthly', @p0, 'SUPERVISOR', 'Monthly', '2026-01-01 00:00:00', 0, 1, 0, 0, 1, 0, '1', 0, 0)", lsID)
        Dim lsMain As String = LoginSite.GetPage("Billing/MemorizedInvoicesMain.aspx", lcSession)
        Assert.Contains("<td>BST-904</td><td>BST-P1</td><td>BST-C1</td><td>Bst monthly</td>", lsMain)
        Dim lsPage As String = LoginSite.GetPage("Billing/MemorizedInvoicesList.aspx", lcSession)
        ' Each due date is the cell after a Monthly cell. The first three, 1/1/2026, 2/1/2026 and
        ' 3/1/2026, are one month apart from the start date.
        Dim lmDates As MatchCollection = Regex.Matches(lsPage, "Monthly</td><td>([^<]*)</td>")
        Assert.Equal("1/1/2026|2/1/2026|3/1/2026", String.Join("|", lmDates.Cast(Of Match)().Take(3).Select(Function(m) m.Groups(1).Value)))
        ' Only the row named ctl02 is checked. The invoice made next is dated 2026-02-01, and an
        ' earlier date is left unprocessed, so the page asks first.
        lsPage = LoginSite.PostBack("Billing/MemorizedInvoicesList.aspx", lsPage, "lnkProcess", lcSession, "gridMI$ctl02$chkB=on")
        Assert.Contains("You have skipped one or more invoices", lsPage)
        ' Confirming the warning makes the invoice from the memorized one.
        LoginSite.PostBack("Billing/MemorizedInvoicesList.aspx", lsPage, "!btnYesConfirm", lcSession)
        ' The new invoice copies the memorized invoice's project and its amount of 275.
        Assert.Equal("BST-P1|275.0", LoginSite.Scalar("SELECT ProjectID || '|' || TransactionInvBillAmt FROM TransactionTable WHERE InvoiceDate = '2026-02-01 00:00:00' AND ProjectID = 'BST-P1'"))
        Assert.Equal("59", LoginSite.Scalar("SELECT ProcessCounter FROM RecurringSchedules WHERE RecurringName = 'Bst monthly'"))
    End Sub

    ' The chart of accounts lists the account types; an account and its sub-account are saved, the
    ' sub-account updated, the parent's delete refused while it has one, the sub-account deleted.
    <Fact>
    Public Sub AccountsAreSavedUpdatedAndDeleted()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Both BST accounts and any deposit into the bank account are removed so that the lookups
        ' below find only this run's rows.
        LoginSite.Execute("DELETE FROM AccountList WHERE AccountID LIKE 'BST%'")
        LoginSite.Execute("DELETE FROM Deposit WHERE DepositToAccountID = 'BSTB100'")
        Const lsUrl As String = "ChartofAccounts/ChartofAccounts.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
        Assert.Contains("<option value=""6"">Expense</option>", lsPage)
        ' Choosing the account type is itself a postback, and the save is posted on the page it
        ' returns.
        lsPage = LoginSite.PostBack(lsUrl, LoginSite.PostBack(lsUrl, lsPage, "DDAcctype", lcSession, "DDAcctype=6"), "lnkSave", lcSession, "txtaccno=BST6000", "txtaccname=Bst Travel", "txtaccDescrpsn=Bst trips")
        lsPage = LoginSite.PostBack(lsUrl, LoginSite.PostBack(lsUrl, lsPage, "DDAcctype", lcSession, "DDAcctype=6"), "lnkSave", lcSession, "txtaccno=BST6010", "txtaccname=Bst Meals", "DDSubAcctOf=BST6000")
        ' Both accounts have type 6 and display order 600. IFNULL turns a missing description or
        ' parent into an empty field, so the sub-account reads 6||600|BST6000.
        Assert.Equal("6|Bst trips|600|;6||600|BST6000", LoginSite.Scalar("SELECT group_concat(AccountTypeID || '|' || IFNULL(AccountDesc, '') || '|' || DisplayOrder || '|' || IFNULL(ParentAccountID, ''), ';') FROM (SELECT * FROM AccountList WHERE AccountID LIKE 'BST%' ORDER BY AccountID)"))
        ' The tree's nodes post "sel|" plus a node path as their argument. The path is read from
        ' the link whose text starts with the account number.
        Dim lsParent As String = Regex.Match(lsPage, "&#39;TreeView1&#39;,&#39;(sel\|[\d_]+)&#39;\)"">BST6000 ").Groups(1).Value
        Dim lsChild As String = Regex.Match(lsPage, "&#39;TreeView1&#39;,&#39;(sel\|[\d_]+)&#39;\)"">BST6010 ").Groups(1).Value
        ' A tree click is a postback with TreeView1 as the target and the node's argument in
        ' __EVENTARGUMENT.
        Dim lsSelected As String = LoginSite.PostBack(lsUrl, lsPage, "TreeView1", lcSession, "__EVENTARGUMENT=" & lsChild)
        LoginSite.PostBack(lsUrl, lsSelected, "lnkUpdate", lcSession, "txtaccname=Bst Meals Out")
        Assert.Equal("Bst Meals Out", LoginSite.Scalar("SELECT AccountName FROM AccountList WHERE AccountID = 'BST6010'"))
        ' The parent is selected from the older page lsPage and then deleted; the delete is
        ' refused because the parent still has a sub-account.
        Assert.Contains("Cannot delete account because of assocaited sub-accounts.", LoginSite.PostBack(lsUrl, LoginSite.PostBack(lsUrl, lsPage, "TreeView1", lcSession, "__EVENTARGUMENT=" & lsParent), "lnkDelete", lcSession))
        LoginSite.PostBack(lsUrl, lsSelected, "lnkDelete", lcSession)
        Assert.Equal("BST6000", LoginSite.Scalar("SELECT group_concat(AccountID) FROM AccountList WHERE AccountID LIKE 'BST%'"))
        ' A bank account's opening balance is deposited from Opening Balance Equity.
        LoginSite.PostBack(lsUrl, LoginSite.PostBack(lsUrl, lsPage, "DDAcctype", lcSession, "DDAcctype=2"), "lnkSave", lcSession, "txtaccno=BSTB100", "txtaccname=Bst Bank", "txtaccBlnc=1000", "txtBalanceDate=1/1/2026")
        ' The deposit into BSTB100 totals 1000.0, and its detail line comes from the Opening
        ' Balance Equity account.
        Assert.Equal("1000.0|Opening Balance Equity", LoginSite.Scalar("SELECT d.DepositTotal || '|' || a.AccountName FROM Deposit d JOIN DepositDetails dd ON dd.DepositTransactionID = d.DepositTransactionID JOIN AccountList a ON a.AccountID = dd.DepositFromAccountID WHERE d.DepositToAccountID = 'BSTB100'"))
    End Sub

    ' The template window, opened from the invoice review's row with its folder and file, lists the
    ' folder's templates with the file chosen, and Ok hands "Folder\File" (or the one picked in the
    ' tree) to the opener's box.
    <Fact>
    Public Sub TheTemplateWindowListsAFoldersTemplatesAndHandsOneBack()
        ' The template folder is made inside the running site's own folder, under Invoices, so the
        ' window can list it.
        Dim lsFolder As String = System.IO.Path.Combine(LoginSite.Site, "Invoices", "BstStandard")
        System.IO.Directory.CreateDirectory(lsFolder)
        Try
            ' The template files are written empty; the window lists them by name.
            System.IO.File.WriteAllText(System.IO.Path.Combine(lsFolder, "BstA.rpc"), "")
            System.IO.File.WriteAllText(System.IO.Path.Combine(lsFolder, "BstB.rpc"), "")
            Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
            Const lsUrl As String = "Billing/InvoiceTemplate.aspx?pInvoiceFolder=BstStandard&pInvoiceFile=BstB.rpc&pTextBox=txtT1&pHdn_ChkTemplateCahnge=hdnT1"
            Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
            Assert.Contains(">BstA.rpc</a>", lsPage)
            ' The chosen BstB.rpc is shown with the .jpg of the same name in the same folder.
            Assert.Contains("value=""../Invoices/BstStandard/BstB.jpg""", lsPage)
            ' Ok answers with a script that writes Folder\File into the opener's box. The
            ' backslash is doubled inside the script's quoted string.
            Assert.Contains("callingObject.value = 'BstStandard\\BstB.rpc'", LoginSite.PostBack(lsUrl, lsPage, "lnkOk", lcSession))
            ' Another template picked in the tree is the one handed back.
            Dim lsOther As String = Regex.Match(lsPage, "&#39;tv&#39;,&#39;(sel\|[\d_]+)&#39;\)"">BstA.rpc<").Groups(1).Value
            ' Picking BstA.rpc in the tree is a postback with tv as the target and the node's
            ' argument in __EVENTARGUMENT.
            lsPage = LoginSite.PostBack(lsUrl, lsPage, "tv", lcSession, "__EVENTARGUMENT=" & lsOther)
            Assert.Contains("callingObject.value = 'BstStandard\\BstA.rpc'", LoginSite.PostBack(lsUrl, lsPage, "lnkOk", lcSession))
        Finally
            ' The folder and its files are deleted in Finally so the site's Invoices folder is
            ' left as it was, even after a failure.
            System.IO.Directory.Delete(lsFolder, True)
        End Try
    End Sub

    ' Opened after the invoice review (whose rights it reads), the change window offers its boxes
    ' and Ok closes it for the review to apply the changes.
    <Fact>
    Public Sub TheInvoiceChangeWindowOffersItsBoxesAfterTheReview()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' The review is opened first in the same session so the change window can read the rights
        ' it sets.
        LoginSite.GetPage("Billing/InvReview.aspx", lcSession)
        Dim lsPage As String = LoginSite.GetPage("Billing/InvoiceChange.aspx", lcSession)
        ' With the supervisor's rights, no box on the page is disabled.
        Assert.DoesNotContain("disabled", lsPage)
        ' Ok answers with the script that closes the window and asks the opener to refresh itself.
        Assert.Contains("window.close(); try{window.opener.RefreshOpener()}", LoginSite.PostBack("Billing/InvoiceChange.aspx", lsPage, "lnkOk", lcSession, "chkChangMemo=on", "txtChangeMemoTo=Bst memo"))
    End Sub

End Class
