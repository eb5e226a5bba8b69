' Billing, retainers, memorized invoices, time and expense details, purchase orders and the
' other pages of issue 16, through the running site behind the login (LoginSite). The rows these
' tests put into the site's company database carry IDs that start with BST.
<Collection("Site")>
Public Class BillingSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        ' The site starts at the first request; its company database is there from then on.
        LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionInvNum LIKE 'BST-%'")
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
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewInvoice("BST-901", "275")
        Dim lsPage As String = LoginSite.GetPage("Billing/InvReview.aspx", lcSession)
        Dim lsRow As String = ReviewRow(lsPage, "BST-901")
        Assert.NotEqual("", lsRow)
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, lsRow & "$chkSelected", lcSession, lsRow & "$chkSelected=on")
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "LinkInvoiceDetails", lcSession)
        Assert.Contains("InvoiceDetails.aspx?InvoiceNo=BST-901", lsPage)
        Dim lsDetails As String = LoginSite.GetPage("Billing/InvoiceDetails.aspx?InvoiceNo=BST-901", lcSession)
        Assert.Contains("value=""BST-P1""", lsDetails)
        Assert.Contains("value=""Bst Build""", lsDetails)
        Dim lsMemo As String = LoginSite.GetPage("Billing/IRMemo.aspx", lcSession)
        LoginSite.PostBack("Billing/IRMemo.aspx", lsMemo, "lnkSave", lcSession, "txtMemo=Bst net 30", "txtMemo2=Bst second")
        Assert.Equal("Bst net 30|Bst second", LoginSite.Scalar("SELECT TransactionMemo || '|' || TransactionMemo2 FROM TransactionTable WHERE TransactionInvNum = 'BST-901'"))
    End Sub

    ' Opened bare, as nothing but the review links it, Invoice Details is an empty form.
    <Fact>
    Public Sub InvoiceDetailsWithoutAnInvoiceIsAnEmptyForm()
        Dim lsPage As String = LoginSite.GetPage("Billing/InvoiceDetails.aspx", LoginSite.LoggedIn("supervisor", "supervisor"))
        Assert.Contains("lblInvNum", lsPage)
        Assert.DoesNotContain("Exception", lsPage)
    End Sub

    ' The review's Memorize link opens the schedule form; an empty name is refused with the page's
    ' message, a named schedule is saved for the invoice, then renamed from the schedule list.
    <Fact>
    Public Sub AnInvoiceIsMemorizedAndItsScheduleUpdated()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsID As String = NewInvoice("BST-902", "300").Trim("{"c, "}"c)
        LoginSite.Execute("DELETE FROM RecurringSchedules WHERE RecurringName LIKE 'Bst%'")
        Dim lsUrl As String = "Billing/MemorizedInvoicesMain.aspx?TransactionID=" & lsID & "&TransactionInvNum=BST-902&TransactionInvBillAmt=300&CalledFrom=IR"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
        Assert.Contains("Please enter memorized record name.", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession))
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession, "txtName=Bst monthly", "txtProcessedByEmp=SUPERVISOR", "txtStartDate=5/1/2026", "ddFrequency=Monthly")
        Assert.Equal("Monthly|1|SUPERVISOR|0", LoginSite.Scalar("SELECT Frequency || '|' || AlertType || '|' || EmployeeID || '|' || BQTableID FROM RecurringSchedules WHERE RecurringName = 'Bst monthly' AND TransactionID = @p0", "{" & lsID & "}"))
        lsPage = LoginSite.GetPage("Billing/MemorizedInvoicesMain.aspx", lcSession)
        Dim lsEdit As String = Regex.Match(lsPage, ">Bst monthly<.*?__doPostBack\(&#39;(gridMI\$ctl\d+\$imgEdit)", RegexOptions.Singleline).Groups(1).Value
        lsPage = LoginSite.PostBack("Billing/MemorizedInvoicesMain.aspx", lsPage, lsEdit, lcSession)
        LoginSite.PostBack("Billing/MemorizedInvoicesMain.aspx", lsPage, "lnkUpdate", lcSession, "txtName=Bst quarterly", "ddFrequency=Quarterly")
        Assert.Equal("Quarterly", LoginSite.Scalar("SELECT Frequency FROM RecurringSchedules WHERE RecurringName = 'Bst quarterly'"))
    End Sub

    ' Retainer History lists the clients; a client's row shows the invoices that used its retainer.
    <Fact>
    Public Sub RetainerHistoryShowsAClientsInvoices()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewInvoice("BST-903", "410")
        Dim lsPage As String = LoginSite.GetPage("Billing/RetainerHistory.aspx", lcSession)
        Dim lsSelect As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridClientRH\$ctl\d+\$ctl00)&#39;[^>]*>Select</a></td><td>BST-C1<").Groups(1).Value
        Assert.NotEqual("", lsSelect)
        lsPage = LoginSite.PostBack("Billing/RetainerHistory.aspx", lsPage, lsSelect, lcSession)
        Assert.Contains("( BST-C1 )", lsPage)
        Assert.Matches("BST-903</td><td>[^<]*</td><td>\s*<span[^>]*>[^<]*410", lsPage)
    End Sub

    ' The manual invoice's Time and Expense details save the hours, exclusions, units and the
    ' mark-billed choice typed into their grids.
    <Fact>
    Public Sub TimeAndExpenseDetailsSaveTheirRows()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID = 'BST-P1'")
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE ProjectID = 'BST-P1'")
        For Each lsTE In {"1|2026-04-02|6", "2|2026-04-03|1.5"}
            Dim la() As String = lsTE.Split("|"c)
            LoginSite.Execute("INSERT INTO TimeEntry (TEID, ProjectID, EmployeeID, ActivityID, TEDate, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TEPosted, TEBillStatus, CreatedOn) " &
                              "VALUES (@p0, 'BST-P1', 'SUPERVISOR', 'A1', @p1, @p2, 100, 1, 0, 0, 0, -1, -1, 'N', @p1)", "{B5700000-0000-0000-0000-00000000000" & la(0) & "}", la(1) & " 00:00:00", la(2))
            LoginSite.Execute("INSERT INTO ExpenseLog (ELID, ProjectID, EmployeeID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, ELTax1, ELTax2, ELTax3, ELBillable, ELBilled, ELPosted, CurrencyMultiplier, CreatedOn) " &
                              "VALUES (@p0, 'BST-P1', 'SUPERVISOR', 'X1', @p1, 2, 50, 10, 110, 0, 0, 0, -1, 'N', -1, 1, @p1)", "{B5E00000-0000-0000-0000-00000000000" & la(0) & "}", la(1) & " 00:00:00")
        Next
        Dim lsPage As String = LoginSite.GetPage("Billing/ManualInvoice.aspx", lcSession)
        lsPage = LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "txtProjectID", lcSession, "txtProjectID=BST-P1")
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkTD", lcSession, "txtBuildDateFrom=4/1/2026", "txtBuildDateTo=4/30/2026")
        Dim lsDetails As String = LoginSite.GetPage("Billing/TEDetails.aspx", lcSession)
        LoginSite.PostBack("Billing/TEDetails.aspx", lsDetails, "lnkSave", lcSession, "gridTD$ctl02$txtBHrs=5", "gridTD$ctl03$chkExclude=on")
        Assert.Equal("5.0|L", LoginSite.Scalar("SELECT TEHours || '|' || TEBillStatus FROM TimeEntry WHERE TEID = '{B5700000-0000-0000-0000-000000000001}'"))
        Assert.Equal("N|1", LoginSite.Scalar("SELECT TEBillStatus || '|' || (BRID IS NULL) FROM TimeEntry WHERE TEID = '{B5700000-0000-0000-0000-000000000002}'"))
        LoginSite.PostBack("Billing/ManualInvoice.aspx", lsPage, "lnkExpDetails", lcSession, "txtBuildDateFrom=4/1/2026", "txtBuildDateTo=4/30/2026")
        lsDetails = LoginSite.GetPage("Billing/ExpDetails.aspx", lcSession)
        LoginSite.PostBack("Billing/ExpDetails.aspx", lsDetails, "lnkSave", lcSession, "gridED$ctl02$txtUnits=3", "gridED$ctl03$chkMarkBilled=on")
        Assert.Equal("3|165.0|L", LoginSite.Scalar("SELECT ELUnits || '|' || ELChgAmt || '|' || ELBilled FROM ExpenseLog WHERE ELID = '{B5E00000-0000-0000-0000-000000000001}'"))
        Assert.Equal("P", LoginSite.Scalar("SELECT ELBilled FROM ExpenseLog WHERE ELID = '{B5E00000-0000-0000-0000-000000000002}'"))
    End Sub

    ' The pages opened from the menu and from their links open without an error page, and the ones
    ' with a harmless mistake to check answer with their own message.
    <Fact>
    Public Sub ThePagesOpenWhereTheyAreLinkedAndCheckTheirInput()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        For Each lsUrl In {"PurchaseOrder/PurchaseOrder.aspx", "PurchaseOrder/POClone.aspx?PONumberToBeCloned=BST1&POID=" & Guid.Empty.ToString(),
                           "PurchaseOrder/POTransHistory.aspx?ParamPOID=" & Guid.Empty.ToString() & "&TermID=&ParamchkShowAll=True",
                           "Billing/MemorizedInvoicesList.aspx", "Billing/InvoiceChange.aspx", "Billing/CreateManualInvoice.aspx?fBBFInvNum=BST1",
                           "Payments/CreditMemo.aspx"}
            Dim lsOpened As String = LoginSite.GetPage(lsUrl, lcSession)
            Assert.DoesNotContain("Exception", lsOpened)
            Assert.Contains("__VIEWSTATE", lsOpened)
        Next
        Assert.Contains("Paid amount must be less than invoice amount", LoginSite.GetPage("Billing/frmPaymentDetail.aspx?pPaidToday=500&pTotal=440", lcSession))
        Dim lsPage As String = LoginSite.GetPage("ChartOfAccounts/ChartOfAccounts.aspx", lcSession)
        Assert.Contains("Account Type, Account Number and Account Name are required fields.", LoginSite.PostBack("ChartOfAccounts/ChartOfAccounts.aspx", lsPage, "lnkSave", lcSession, "txtaccno=BST1"))
    End Sub

End Class
