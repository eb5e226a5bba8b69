Imports System.Text.RegularExpressions
Imports Xunit

' Purchase orders, receiving, vendor bills, payments, disbursements and credit memos,
' through the running site behind the login (LoginSite). The rows these tests put into the site's
' company database carry IDs that start with PST.
<Collection("Site")>
Public Class PurchasingSiteTests

    ''' <summary>
    ''' The site fixture that xUnit hands in for the Site collection; every test drives pages and
    ''' runs SQL against the company database through it, each with its own cookie session.
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite

    ''' <summary>
    ''' xUnit builds a new instance for each test, so these rows are written again before every
    ''' test; INSERT OR REPLACE overwrites a row whose key is already there instead of failing on
    ''' the duplicate, so the setup can run any number of times.
    ''' </summary>
    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        ' The session returned here is not kept; each test logs in again and keeps its own cookie
        ' container.
        LoginSite.LoggedIn("supervisor", "supervisor")
        ' The vendor that the order and bill pages are given is stored as an Employee row with
        ' IsSub set to -1.
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('PST-V1', 'Pst', 'Vendor', -1, 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('PST-C1', 'Pst Alder', 'Active')")
        ' The project belongs to PST-C1, the client used as ship-to and as the payer in the
        ' payment and credit memo tests.
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('PST-P1', 'Pst Build', 'PST-C1', 'Hourly', 0, 'Active', 0)")
        ' PST-E1 is used for every expense line, entered without the service checkbox.
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription) VALUES ('PST-E1', 'Pst lumber')")
        ' PST-A1 is used for every service line, entered with chkdServiceOrExp on, which the
        ' asserts show stored as ItemType 1.
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription) VALUES ('PST-A1', 'Pst design')")
    End Sub

    ' A new purchase order as the user enters it: vendor and ship-to (each posts back), a line's
    ' project and item (posts back for the rate), then Save; Add Line Item and Save add a second.
    Private Function NewOrder(ByVal psPONumber As String, ByVal pcSession As System.Net.CookieContainer) As String
        Const Url As String = "PurchaseOrder/PurchaseOrder.aspx"
        ' The lines go first: they are found through the order's POID, so once the order row is
        ' gone this subquery would find nothing and the lines of an earlier run would stay behind.
        LoginSite.Execute("DELETE FROM PurchaseOrderDetail WHERE POID IN (SELECT POID FROM PurchaseOrder WHERE PONumber = @p0)", psPONumber)
        LoginSite.Execute("DELETE FROM PurchaseOrder WHERE PONumber = @p0", psPONumber)
        ' Each PostBack takes the HTML of the page before it, so the posts must run in this order;
        ' every step builds on the form state the previous response carries.
        Dim lsPage As String = LoginSite.GetPage(Url, pcSession)
        ' The third argument names the control the post stands for, and each later string is a
        ' field=value pair to send with the form.
        lsPage = LoginSite.PostBack(Url, lsPage, "TxtAjxVendor", pcSession, "TxtAjxVendor=PST-V1")
        ' cmbShipTo=0 picks the first ship-to option, and the client ID then fills the ship-to
        ' address.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtShipToAjx", pcSession, "cmbShipTo=0", "txtShipToAjx=PST-C1")
        ' The order number goes in with the first line's project and item, and the item's post
        ' back gives the line its rate.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtItemIDajxForPoDet", pcSession, "TxtPONOAjx=" & psPONumber, "txtProjectIDajxForPoDet=PST-P1", "txtItemIDajxForPoDet=PST-E1")
        ' The first line is 3 units at 12.5, 37.50.
        lsPage = LoginSite.PostBack(Url, lsPage, "LnkSave", pcSession, "txtUnits=3", "txtrate=12.5", "TxtDescription=Pst boards")
        ' Add Line Item opens an empty second line in the form.
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkAddLineItem", pcSession)
        ' chkdServiceOrExp=on makes PST-A1 a service line.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtItemIDajxForPoDet", pcSession, "txtProjectIDajxForPoDet=PST-P1", "txtItemIDajxForPoDet=PST-A1", "chkdServiceOrExp=on")
        ' The second line is 2 units at 40, 80.00, so the page returned after this Save shows the
        ' order total of 37.50 + 80 = 117.50 in its grid.
        Return LoginSite.PostBack(Url, lsPage, "LnkSave", pcSession, "txtUnits=2", "txtrate=40", "TxtDescription=Pst drafting")
    End Function

    ' The name of the detail grid's button (imgEditButton, imgDeleteButton) on the line of psItemID.
    Private Shared Function LineButton(ByVal psPage As String, ByVal psItemID As String, ByVal psButton As String) As String
        ' The pattern finds the item's cell text, >PST-A1<, then lazily the first
        ' GridPODetail$ctlNN$button name after it, so it returns the button of that same row, for
        ' example GridPODetail$ctl03$imgEditButton. Singleline lets .*? cross line breaks between
        ' cells. psButton goes into the pattern as it stands. With no match, Groups(1).Value is an
        ' empty string.
        Return Regex.Match(psPage, ">" & Regex.Escape(psItemID) & "<.*?name=""(GridPODetail\$ctl\d+\$" & psButton & ")""", RegexOptions.Singleline).Groups(1).Value
    End Function

    ' A new order is saved with its two lines and shown in the grid; a line is edited and updated,
    ' and a line is deleted after the confirmation.
    <Fact>
    Public Sub APurchaseOrderIsSavedWithItsLinesUpdatedAndALineDeleted()
        Const Url As String = "PurchaseOrder/PurchaseOrder.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = NewOrder("PST-100", lcSession)
        ' 3 × 12.5 + 2 × 40 = 37.50 + 80.00 = 117.50, the total the grid shows after the second
        ' Save.
        Assert.Contains("$117.50", lsPage)
        ' Vendor and ship-to client are joined with | so that one scalar checks both.
        Assert.Equal("PST-V1|PST-C1", LoginSite.Scalar("SELECT VendorID || '|' || ClientID FROM PurchaseOrder WHERE PONumber = 'PST-100'"))
        ' This subquery text is spliced into the queries below, so each of them reads only the
        ' lines of PST-100.
        Const OfOrder As String = "(SELECT POID FROM PurchaseOrder WHERE PONumber = 'PST-100')"
        ' Sorting by ItemID puts PST-A1 before PST-E1. PST-A1 is a service line (ItemType 1, 2
        ' units at 40) and PST-E1 an expense line (ItemType 0, 3 units at 12.5). Units and rates
        ' come back from the database with one decimal.
        Assert.Equal("PST-A1|1|2.0|40.0;PST-E1|0|3.0|12.5", LoginSite.Scalar("SELECT group_concat(ItemID || '|' || ItemType || '|' || Units || '|' || Rate, ';') FROM (SELECT * FROM PurchaseOrderDetail WHERE POID = " & OfOrder & " ORDER BY ItemID)"))
        Dim lsEdit As String = LineButton(lsPage, "PST-A1", "imgEditButton")
        ' An image button sends its click as name.x and name.y coordinate fields, so the edit
        ' button's name is posted with both.
        lsPage = LoginSite.PostBack(Url, lsPage, "-", lcSession, lsEdit & ".x=1", lsEdit & ".y=1")
        ' After the edit button loads the line into the form, Update saves the changed units and
        ' description to that same line.
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkUpdate", lcSession, "txtUnits=5", "TxtDescription=Pst drafting 2")
        Assert.Equal("5.0|Pst drafting 2", LoginSite.Scalar("SELECT Units || '|' || Description FROM PurchaseOrderDetail WHERE POID = " & OfOrder & " AND ItemID = 'PST-A1'"))
        Dim lsDelete As String = LineButton(lsPage, "PST-E1", "imgDeleteButton")
        ' The delete button does not delete at once; its response carries the confirmation
        ' question.
        lsPage = LoginSite.PostBack(Url, lsPage, "-", lcSession, lsDelete & ".x=1", lsDelete & ".y=1")
        Assert.Contains("Are you sure you want to delete this Item?", lsPage)
        ' Only the OK on the confirmation panel deletes the line; its response is not needed
        ' because the database is checked next.
        LoginSite.PostBack(Url, lsPage, "!cmdPnlAlertOk", lcSession)
        ' group_concat over the remaining lines gives just PST-A1 once PST-E1 is gone.
        Assert.Equal("PST-A1", LoginSite.Scalar("SELECT group_concat(ItemID) FROM PurchaseOrderDetail WHERE POID = " & OfOrder))
    End Sub

    ' Saving with an empty line item ends in the page's own message, and nothing is saved.
    <Fact>
    Public Sub APurchaseOrderWithoutAnItemIsRefused()
        Const Url As String = "PurchaseOrder/PurchaseOrder.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Only the order row is cleared, since a refused save should leave no lines either.
        LoginSite.Execute("DELETE FROM PurchaseOrder WHERE PONumber = 'PST-101'")
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "TxtAjxVendor", lcSession, "TxtAjxVendor=PST-V1")
        ' Save goes with a vendor and number but no line item at all.
        lsPage = LoginSite.PostBack(Url, lsPage, "LnkSave", lcSession, "TxtPONOAjx=PST-101")
        Assert.Contains("are required fields and cannot be left blank.", lsPage)
        ' A count of 0 shows that the refused save wrote no order row.
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM PurchaseOrder WHERE PONumber = 'PST-101'"))
    End Sub

    ' A vendor bill as the user enters it: vendor, Save (the bill), then each line's project and
    ' item (each posts back) and Save; Add Line Item opens the second line.
    Private Function NewBill(ByVal psBillNo As String, ByVal pcSession As System.Net.CookieContainer) As String
        Const Url As String = "VendorBills/frmVendorBills.aspx"
        Dim lsPage As String = LoginSite.GetPage(Url, pcSession)
        ' The vendor is chosen first, and its post back fills in the vendor's details.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtVendorID", pcSession, "txtVendorID=PST-V1")
        ' The first Save stores the bill header under its number before any line exists.
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkSave", pcSession, "txtBillNo=" & psBillNo)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtProj", pcSession, "txtProj=PST-P1")
        ' The activity field takes the expense ID here; without the service checkbox the line is
        ' an expense.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtActivity", pcSession, "txtActivity=PST-E1")
        ' The expense line is 2 units at 30, 60.00.
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkSave", pcSession, "txtUnits=2", "txtrate=30", "TxtDescription=Pst nails")
        ' btnAdd opens the next line in the form.
        lsPage = LoginSite.PostBack(Url, lsPage, "btnAdd", pcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtProj", pcSession, "txtProj=PST-P1")
        ' With chkdServiceOrExp on, PST-A1 becomes a service line.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtActivity", pcSession, "txtActivity=PST-A1", "chkdServiceOrExp=on")
        ' The service line is 3 at 50, 150.00, so the bill totals 60 + 150 = 210.00.
        Return LoginSite.PostBack(Url, lsPage, "lnkSave", pcSession, "txtUnits=3", "txtrate=50", "TxtDescription=Pst labor")
    End Function

    ' A bill with an expense and a service line is saved, shown with its total (no EvaluateException
    ' after the payables rows), and its payables rows are written; its memo and reference are
    ' updated; deleting a line after the confirmation takes it from the bill and from the payables.
    <Fact>
    Public Sub AVendorBillIsSavedWithItsPayablesAndALineDeleted()
        Const Url As String = "VendorBills/frmVendorBills.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Bills are never cleared by these tests, so each run uses a fresh number taken from the
        ' digits of the tick count after its tenth; the lookups by number and vendor then find
        ' this run's bill only.
        Dim lsBillNo As String = "PST-" & DateTime.Now.Ticks.ToString().Substring(10)
        Dim lsPage As String = NewBill(lsBillNo, lcSession)
        ' The total is 2 × 30 + 3 × 50 = 60 + 150.
        Assert.Contains("Total Amount: $210.00", lsPage)
        ' The bill is found by its number together with its vendor.
        Dim lsOfBill As String = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber = '" & lsBillNo & "' AND VendorID = 'PST-V1')"
        ' Update changes the header's memo and reference; the line checks below show that the
        ' lines are kept.
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkUpdateVB", lcSession, "txtMemo=Pst memo", "txtReference=PST-REF")
        Assert.Equal("Pst memo|PST-REF", LoginSite.Scalar("SELECT BillMemo || '|' || BillRef FROM VendorBill WHERE VendorBillID = " & lsOfBill))
        ' The expense line is written to ExpenseLog as units and cost.
        Assert.Equal("PST-E1|2|30.0", LoginSite.Scalar("SELECT ExpID || '|' || ELUnits || '|' || ELCost FROM ExpenseLog WHERE VendorBillID = " & lsOfBill))
        ' The service line is written to TimeEntry as hours and cost rate.
        Assert.Equal("PST-A1|3|50.0", LoginSite.Scalar("SELECT ActivityID || '|' || aHours || '|' || TECostRate FROM TimeEntry WHERE VendorBillID = " & lsOfBill))
        ' The payables are balanced: debits and credits each sum to the bill total, 210.
        Assert.Equal("210.0|210.0", LoginSite.Scalar("SELECT SUM(DebitAmount) || '|' || SUM(CreditAmount) FROM APTransactionDetails WHERE VendorBillID = " & lsOfBill))
        ' The delete link is a __doPostBack call, with HTML-encoded quotes, on a btnDel2 control.
        ' The tempered group (?:(?!btnDel2).)*? stops the match from running past another btnDel2,
        ' so the match that reaches "PST-E1 |. Expense" starts at the delete button of that same
        ' row and not at an earlier row's.
        Dim lsDelete As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridVendorBillsItems\$ctl\d+\$btnDel2)(?:(?!btnDel2).)*?PST-E1 \|\. Expense", RegexOptions.Singleline).Groups(1).Value
        ' The matched control name is posted as the event target, just as the link's script would
        ' post it.
        lsPage = LoginSite.PostBack(Url, lsPage, lsDelete, lcSession)
        Assert.Contains("Are you sure you want to delete the existing Vendor Bill Line Item?", lsPage)
        ' The OK on the alert does the delete that the question asked about.
        LoginSite.PostBack(Url, lsPage, "!cmdAlertOk", lcSession)
        ' With the expense line deleted, the bill has no ExpenseLog row left.
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM ExpenseLog WHERE VendorBillID = " & lsOfBill))
        ' Only the service line stays in the payables: 210 − 60 = 150 on each side.
        Assert.Equal("150.0|150.0", LoginSite.Scalar("SELECT SUM(DebitAmount) || '|' || SUM(CreditAmount) FROM APTransactionDetails WHERE VendorBillID = " & lsOfBill))
    End Sub

    ' A bill saved without its number ends in the page's own message, and no bill is stored.
    <Fact>
    Public Sub AVendorBillWithoutANumberIsRefused()
        Const Url As String = "VendorBills/frmVendorBills.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Bills of PST-V1 from other runs remain, so the check compares with the count before the
        ' save and not with zero.
        Dim lsBefore As String = LoginSite.Scalar("SELECT COUNT(*) FROM VendorBill WHERE VendorID = 'PST-V1'")
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtVendorID", lcSession, "txtVendorID=PST-V1")
        ' The bill number is posted empty on purpose.
        Assert.Contains("Please Enter Vendor Id and Bill No", LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "txtBillNo="))
        ' An unchanged count shows that no bill was stored.
        Assert.Equal(lsBefore, LoginSite.Scalar("SELECT COUNT(*) FROM VendorBill WHERE VendorID = 'PST-V1'"))
    End Sub

    ' A client's open invoices are listed when the client is chosen; a check paying one whole and
    ' the other in part is saved, and a payment row is written for each checked invoice.
    <Fact>
    Public Sub APaymentIsSavedAndAppliedToTheCheckedInvoices()
        Const Url As String = "Payments/Payment.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Earlier invoices and payments of PST-C1 are removed so that the asserts below see only
        ' this test's rows.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ClientID = 'PST-C1'")
        LoginSite.Execute("DELETE FROM Payment WHERE ClientID = 'PST-C1'")
        ' The page opens on the client the user last paid for; the view starts empty here.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PAYMENT_DISPLAYSETTINGS'")
        ' Each entry is "number|amount"; Split gives the invoice number and an amount used both as
        ' the billed amount and as ServiceAmt (@p2 appears twice).
        For Each lsInvoice In {"PST-INV1|300", "PST-INV2|200"}
            ' Each invoice gets a new upper-case GUID in braces as its TransactionID.
            LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                              "VALUES (@p0, @p1, 'PST-P1', 'PST-C1', '2026-05-04 00:00:00', '2026-05-04 00:00:00', @p2, @p2, 0, 0, 0, 0, 0, 0, 1, '$|,|.')", "{" & Guid.NewGuid().ToString().ToUpper() & "}", lsInvoice.Split("|"c)(0), lsInvoice.Split("|"c)(1))
        Next
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        ' Viewing by client and choosing PST-C1 lists that client's open invoices in the apply
        ' grid.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtInv_ClientID", lcSession, "ddViewBy=Client", "txtInv_ClientID=PST-C1")
        ' [^>]* keeps the match inside one tag, so the checkbox found is the one whose tag also
        ' carries PST-INV1. The group gives the row prefix, such as grdApplyPayments$ctl02, which
        ' the field names below are built on.
        Dim lsRow1 As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*PST-INV1").Groups(1).Value
        Dim lsRow2 As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*PST-INV2").Groups(1).Value
        ' An empty prefix would mean the invoice was not listed, and the field names below would
        ' be wrong.
        Assert.NotEqual("", lsRow1)
        ' The check of 350 is applied as 300 to PST-INV1, paying it in full, and 50 to PST-INV2,
        ' 50 of its 200; 300 + 50 matches the amount.
        LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "txtAmount=350", "ddPayMethod=Check", "txtReference=PST-CHK",
                           lsRow1 & "$chkSelInv=on", lsRow1 & "$txtAmntApp=300", lsRow2 & "$chkSelInv=on", lsRow2 & "$txtAmntApp=50")
        ' A single Payment row for the client holds the whole check.
        Assert.Equal("350.0|PST-CHK", LoginSite.Scalar("SELECT PayAmt || '|' || PayRef FROM Payment WHERE ClientID = 'PST-C1'"))
        ' PayID is set only on the invoices that were paid from, and the amounts applied are 300
        ' and 50.
        Assert.Equal("PST-INV1|300.0;PST-INV2|50.0", LoginSite.Scalar("SELECT group_concat(TransactionInvNum || '|' || TransactionPayAmtApplied, ';') FROM (SELECT * FROM TransactionTable WHERE ClientID = 'PST-C1' AND PayID IS NOT NULL ORDER BY TransactionInvNum)"))
        ' The page reopens on that client; an invoice checked there and a switch to another client
        ' lists the other client's invoices.
        lsPage = LoginSite.GetPage(Url, lcSession)
        ' The assert relies on the rendered input writing its value attribute before its name.
        Assert.Contains("value=""PST-C1"" name=""txtInv_ClientID""", lsPage)
        ' The row prefix is read again from the reopened page, because the grid is built anew on
        ' each load.
        lsRow1 = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*PST-INV1").Groups(1).Value
        ' The client switch is posted while an invoice of the old client is still checked.
        lsPage = LoginSite.PostBack(Url, lsPage, "txtInv_ClientID", lcSession, "txtInv_ClientID=PST-C2", lsRow1 & "$chkSelInv=on")
        Assert.Contains("value=""PST-C2"" name=""txtInv_ClientID""", lsPage)
        ' No invoice of the old client is left in the grid after the switch.
        Assert.DoesNotContain("PST-INV1", lsPage)
    End Sub

    ' The details button of a checked invoice opens the disbursement window (a cross-page post) on
    ' the invoice's billed time and expense entries with the amount applied spread over them; its
    ' Save keeps the spread and the payment's Save stores it for each entry.
    <Fact>
    Public Sub APaymentIsSpreadOverTheInvoicesTimeAndExpenseEntries()
        Const Url As String = "Payments/Payment.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Disbursement rows from earlier runs for the two entries are removed so that the final
        ' query reads only this payment's spread.
        LoginSite.Execute("DELETE FROM PaymentDisbursement WHERE TEELID IN ('{00000000-0000-0000-0000-0000000000D1}', '{00000000-0000-0000-0000-0000000000D2}')")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ClientID = 'PST-C1'")
        LoginSite.Execute("DELETE FROM Payment WHERE ClientID = 'PST-C1'")
        ' Without the saved display settings, the page does not open on a client paid for earlier.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PAYMENT_DISPLAYSETTINGS'")
        ' The invoice bills 150, made of 100 in services and 50 in expenses, and nothing has been
        ' applied to it yet.
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{00000000-0000-0000-0000-0000000000D0}', 'PST-INV3', 'PST-P1', 'PST-C1', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 150, 100, 50, 0, 0, 0, 0, 0, 1, '$|,|.')")
        ' The time entry is 2 hours at 50, 100, marked billed and tied to the invoice through its
        ' TransactionID.
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TransactionID) " &
                          "VALUES ('{00000000-0000-0000-0000-0000000000D1}', '2026-05-01 00:00:00', 'PST-V1', 'PST-P1', 'PST-A1', 'Pst drafting', 2, 50, 1, 0, 0, 0, -1, '{00000000-0000-0000-0000-0000000000D0}')")
        ' The expense entry is 50, billable, and tied to the same invoice.
        LoginSite.Execute("INSERT OR REPLACE INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELDescription, ELChgAmt, ELBillable, TransactionID) " &
                          "VALUES ('{00000000-0000-0000-0000-0000000000D2}', '2026-05-01 00:00:00', 'PST-V1', 'PST-P1', 'PST-E1', 'Pst boards', 50, -1, '{00000000-0000-0000-0000-0000000000D0}')")
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtInv_ClientID", lcSession, "ddViewBy=Client", "txtInv_ClientID=PST-C1")
        Dim lsRow As String = Regex.Match(lsPage, "name=""(grdApplyPayments\$ctl\d+)\$chkSelInv""[^>]*PST-INV3").Groups(1).Value
        Assert.NotEqual("", lsRow)
        ' The same fields go both to the details window and to the payment's final Save, so the
        ' two posts carry the same payment.
        Dim lsFields As String() = {"txtAmount=90", "ddPayMethod=Check", "txtReference=PST-CHK3", lsRow & "$chkSelInv=on", lsRow & "$txtAmntApp=90"}
        ' The query string names the invoice and the project whose entries the window lists.
        Const Disbursement As String = "Payments/PaymentDisbursement.aspx?pInvNum=PST-INV3&pProjectId=PST-P1"
        ' PostBackTo posts the payment form to the disbursement page, as a cross-page post does.
        ' The image button's coordinates are added to the fields through LINQ Concat and ToArray.
        Dim lsDetails As String = LoginSite.PostBackTo(Disbursement, Url, lsPage, "!" & lsRow & "$imgDetails.x", lcSession,
                                                       lsFields.Concat({lsRow & "$imgDetails.x=3", lsRow & "$imgDetails.y=3"}).ToArray())
        ' Runs of whitespace are collapsed first, so the pattern can find the time entry's
        ' description before the expense's across the markup.
        Assert.Matches("Pst drafting.*Pst boards", Regex.Replace(lsDetails, "\s+", " "))
        ' The amount is split by the unpaid services (100) and expenses (50); the user applies the
        ' split to the entries (as the page's apply buttons do in the browser) and saves.
        Assert.Contains("value=""$60.00"" name=""txtApplyToServices""", lsDetails)
        ' 90 is split in the ratio 100 : 50, so 90 × 100 / 150 = 60 goes to services and 90 × 50 /
        ' 150 = 30 to expenses.
        Assert.Contains("value=""$30.00"" name=""txtApplyToExpenses""", lsDetails)
        ' ctl02 and ctl03 are the grid's first two data rows, the time entry and then the expense,
        ' and they get 60 and 30.
        Dim lsSaved As String = LoginSite.PostBack(Disbursement, lsDetails, "lnkSave", lcSession, "gridDetails$ctl02$chkApply=on", "gridDetails$ctl02$AmountApplied=60",
                                                   "gridDetails$ctl03$chkApply=on", "gridDetails$ctl03$AmountApplied=30")
        ' The window's Save answers with a script that closes the window.
        Assert.Contains("window.close()", lsSaved)
        ' The payment page as it was before the details window, lsPage, is saved with the same
        ' fields.
        LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, lsFields)
        ' Sorting by EntryType gives the expense entry (0) with 30 and then the time entry (1)
        ' with 60.
        Assert.Equal("0|30.0;1|60.0", LoginSite.Scalar("SELECT group_concat(EntryType || '|' || Amount, ';') FROM (SELECT * FROM PaymentDisbursement WHERE PayID = (SELECT PayID FROM Payment WHERE PayRef = 'PST-CHK3') ORDER BY EntryType)"))
    End Sub

    ' Receive Items opens on the order its link names (as the order page's Receive Items link writes
    ' it); receiving both lines with Create Vendor Bill stores the received units, a bill of the
    ' vendor with an expense line and a time entry, and their payables.
    <Fact>
    Public Sub ReceivingItemsCreatesTheVendorBill()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' The order holds PST-E1 at 3 × 12.5 and PST-A1 at 2 × 40.
        NewOrder("PST-300", lcSession)
        ' Concatenating with '' makes the scalar return POID as text for the URLs.
        Dim lsPOID As String = LoginSite.Scalar("SELECT POID || '' FROM PurchaseOrder WHERE PONumber = 'PST-300'")
        ' The URL is written the way the order page's link writes it, with %20 after the order
        ' number and an empty TermID.
        Dim lsUrl As String = "PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=PST-300%20&ParamchkShowAll=True&TermID=&POID=" & lsPOID
        Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
        ' The received-units box of each item's row is found after the item's cell text, and its
        ' row prefix is kept.
        Dim lsRowE As String = Regex.Match(lsPage, ">PST-E1<.*?name=""(GridPODetail\$ctl\d+)\$TxtBxunitsRcvd""", RegexOptions.Singleline).Groups(1).Value
        Dim lsRowA As String = Regex.Match(lsPage, ">PST-A1<.*?name=""(GridPODetail\$ctl\d+)\$TxtBxunitsRcvd""", RegexOptions.Singleline).Groups(1).Value
        Assert.NotEqual("", lsRowE)
        ' 2 of the 3 expense units and 1 of the 2 service units are received, and a vendor bill is
        ' created from them.
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession, "ChkBxCreateVndrBill=on", lsRowE & "$ChckApply=on", lsRowE & "$TxtBxunitsRcvd=2", lsRowA & "$ChckApply=on", lsRowA & "$TxtBxunitsRcvd=1")
        Const OfLines As String = "(SELECT PODetailID FROM PurchaseOrderDetail WHERE POID = (SELECT POID FROM PurchaseOrder WHERE PONumber = 'PST-300'))"
        ' 2 + 1 = 3 units received over the order's lines.
        Assert.Equal("3", LoginSite.Scalar("SELECT SUM(UnitsReceived) FROM PurchaseOrderReceived WHERE PODetailID IN " & OfLines))
        ' The receipt rows of the order's lines name the bill; MAX picks a single VendorBillID
        ' among them.
        Dim lsOfBill As String = "(SELECT MAX(VendorBillID) FROM PurchaseOrderReceived WHERE PODetailID IN " & OfLines & ")"
        Assert.Equal("PST-V1", LoginSite.Scalar("SELECT VendorID FROM VendorBill WHERE VendorBillID = " & lsOfBill))
        ' The expense line is billed for the received 2 units at the order rate, 12.5.
        Assert.Equal("PST-E1|2|12.5", LoginSite.Scalar("SELECT ExpID || '|' || ELUnits || '|' || ELCost FROM ExpenseLog WHERE VendorBillID = " & lsOfBill))
        ' The service line is billed for the received 1 hour at the order rate, 40.
        Assert.Equal("PST-A1|1|40.0", LoginSite.Scalar("SELECT ActivityID || '|' || aHours || '|' || TECostRate FROM TimeEntry WHERE VendorBillID = " & lsOfBill))
        ' 2 × 12.5 + 1 × 40 = 25 + 40 = 65, balanced in the payables.
        Assert.Equal("65.0|65.0", LoginSite.Scalar("SELECT SUM(DebitAmount) || '|' || SUM(CreditAmount) FROM APTransactionDetails WHERE VendorBillID = " & lsOfBill))
        ' The order's history (its link from the order page) lists the lines ordered and received.
        Dim lsHistory As String = LoginSite.GetPage("PurchaseOrder/POTransHistory.aspx?ParamPOID=" & lsPOID & "&TermID=%20&ParamchkShowAll=True", lcSession)
        ' One Item Received row for each of the two lines.
        Assert.Equal(2, Regex.Matches(lsHistory, "Item Received</td>").Count)
        ' One Item Ordered row for each of the two lines.
        Assert.Equal(2, Regex.Matches(lsHistory, "Item Ordered</td>").Count)
    End Sub

    ' Clone, opened as the order page's Clone link opens it, saves a copy of the order with its
    ' lines under the next number.
    <Fact>
    Public Sub AnOrderIsCloned()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        NewOrder("PST-400", lcSession)
        Dim lsPOID As String = LoginSite.Scalar("SELECT POID || '' FROM PurchaseOrder WHERE PONumber = 'PST-400'")
        ' EscapeDataString percent-encodes the POID for use in the query string.
        Dim lsUrl As String = "PurchaseOrder/POClone.aspx?PONumberToBeCloned=PST-400&POID=" & Uri.EscapeDataString(lsPOID)
        Dim lsPage As String = LoginSite.GetPage(lsUrl, lcSession)
        ' The clone page proposes the new order's number in TxtPONO, and that number is read back
        ' here for the lookups below.
        Dim lsNumber As String = Regex.Match(lsPage, "value=""([^""]*)"" name=""TxtPONO""").Groups(1).Value
        Assert.NotEqual("", lsNumber)
        ' Save goes with the page's own fields unchanged.
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", lcSession)
        Assert.Equal("PST-V1|PST-C1", LoginSite.Scalar("SELECT VendorID || '|' || ClientID FROM PurchaseOrder WHERE PONumber = @p0", lsNumber))
        ' The copy has the same two items, sorted so that the join is predictable.
        Assert.Equal("PST-A1,PST-E1", LoginSite.Scalar("SELECT group_concat(ItemID) FROM (SELECT ItemID FROM PurchaseOrderDetail WHERE POID = (SELECT POID FROM PurchaseOrder WHERE PONumber = @p0) ORDER BY ItemID)", lsNumber))
    End Sub

    ' A credit memo for the client's project is applied to its two open invoices; saving one
    ' without a client, or before the amount is applied, ends in the page's own message.
    <Fact>
    Public Sub ACreditMemoIsAppliedToInvoices()
        Const Url As String = "Payments/CreditMemo.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Only this test's PST-CM invoices on the project are cleared; LIKE matches the prefix.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'PST-P1' AND TransactionInvNum LIKE 'PST-CM%'")
        For Each lsInvoice In {"PST-CM1|300", "PST-CM2|200"}
            LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                              "VALUES (@p0, @p1, 'PST-P1', 'PST-C1', '2026-05-04 00:00:00', '2026-05-04 00:00:00', @p2, @p2, 0, 0, 0, 0, 0, 0, 1, '$|,|.')", "{" & Guid.NewGuid().ToString().ToUpper() & "}", lsInvoice.Split("|"c)(0), lsInvoice.Split("|"c)(1))
        Next
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        ' The blank-field check is made on a fresh page, before any client or project has been
        ' chosen.
        Assert.Contains("Cannot Save! Either ClientID or ProjectID left blank.", LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "txtClientID=", "txtProjectID=", "txtAmount=10"))
        lsPage = LoginSite.PostBack(Url, lsPage, "txtClientID", lcSession, "txtClientID=PST-C1")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtProjectID", lcSession, "txtProjectID=PST-P1")
        ' The amount-applied box after each invoice's cell gives the grid row prefix.
        Dim lsRow1 As String = Regex.Match(lsPage, ">PST-CM1<.*?name=""(gridP\$ctl\d+)\$txtAmntApp""", RegexOptions.Singleline).Groups(1).Value
        Dim lsRow2 As String = Regex.Match(lsPage, ">PST-CM2<.*?name=""(gridP\$ctl\d+)\$txtAmntApp""", RegexOptions.Singleline).Groups(1).Value
        Assert.NotEqual("", lsRow1)
        ' This post checks one invoice with 100 of the 150 and leaves out hdnSave=True, and its
        ' response holds the page's message.
        Assert.Contains("Please apply payment amount to invoices.", LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "txtAmount=150", lsRow1 & "$chkSel=on", lsRow1 & "$txtAmntApp=100"))
        ' The accepted save sends hdnSave=True and applies 100 + 50, which makes up the amount of
        ' 150.
        LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "hdnSave=True", "txtAmount=150", lsRow1 & "$chkSel=on", lsRow1 & "$txtAmntApp=100", lsRow2 & "$chkSel=on", lsRow2 & "$txtAmntApp=50")
        ' Only the paid invoices have a PayID; they show the amounts that were applied.
        Assert.Equal("PST-CM1|100.0;PST-CM2|50.0", LoginSite.Scalar("SELECT group_concat(TransactionInvNum || '|' || TransactionPayAmtApplied, ';') FROM (SELECT * FROM TransactionTable WHERE ProjectID = 'PST-P1' AND TransactionInvNum LIKE 'PST-CM%' AND PayID IS NOT NULL ORDER BY TransactionInvNum)"))
    End Sub

    ' The amount disbursed to a time entry in the credit memo's details window is saved with the memo
    ' though another user cancels a credit memo meanwhile (the details table was one for all users).
    <Fact>
    Public Sub ACreditMemoSavesItsDetailsWhileAnotherUserCancels()
        Const Url As String = "Payments/CreditMemo.aspx"
        Const Details As String = "Payments/PaymentDisbursement.aspx?pInvNum=PST-CM3&pProjectId=PST-P1"
        ' The same ID is the time entry's key and the TEELID of its disbursement row, and it is
        ' used to clean up and to check.
        Const Entry As String = "{00000000-0000-4000-8000-0000000035D1}"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' A second login of the same user gives a separate session to stand for the other user.
        Dim lcOther As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'PST-P1' AND TransactionInvNum LIKE 'PST-CM%'")
        LoginSite.Execute("DELETE FROM PaymentDisbursement WHERE TEELID = @p0", Entry)
        ' The invoice is 100, all of it services.
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                          "VALUES ('{00000000-0000-4000-8000-000000003501}', 'PST-CM3', 'PST-P1', 'PST-C1', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 100, 100, 0, 0, 0, 0, 0, 0, 1, '$|,|.')")
        ' The time entry is 2 × 50 = 100 and is tied to the invoice.
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, TEDate, EmployeeID, ProjectID, ActivityID, TEDescription, TEHours, TEBillRate, WUD, TETax1, TETax2, TETax3, TEBill, TransactionID) " &
                          "VALUES (@p0, '2026-05-01 00:00:00', 'SUPERVISOR', 'PST-P1', 'PST-A1', 'Pst survey', 2, 50, 1, 0, 0, 0, -1, '{00000000-0000-4000-8000-000000003501}')", Entry)
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "txtClientID", lcSession, "txtClientID=PST-C1")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtProjectID", lcSession, "txtProjectID=PST-P1")
        Dim lsRow As String = Regex.Match(lsPage, ">PST-CM3<.*?name=""(gridP\$ctl\d+)\$txtAmntApp""", RegexOptions.Singleline).Groups(1).Value
        ' 40 of the memo is applied to the one invoice, and these fields are reused for the final
        ' save.
        Dim lsFields As String() = {"txtAmount=40", lsRow & "$chkSel=on", lsRow & "$txtAmntApp=40"}
        Dim lsDetails As String = LoginSite.PostBackTo(Details, Url, lsPage, "!" & lsRow & "$imgDetails.x", lcSession, lsFields.Concat({lsRow & "$imgDetails.x=3", lsRow & "$imgDetails.y=3"}).ToArray())
        ' The first AmountApplied field of the details grid gives the line's row prefix.
        Dim lsLine As String = Regex.Match(lsDetails, "name=""(gridDetails\$ctl\d+)\$AmountApplied""").Groups(1).Value
        Assert.NotEqual("", lsLine)
        ' The details window saves 40 on the time entry before the memo itself is saved.
        LoginSite.PostBack(Details, lsDetails, "lnkSave", lcSession, lsLine & "$AmountApplied=40", lsLine & "$chkApply=on")
        ' The other session cancels a credit memo between the details save and the memo save,
        ' which is the order of steps under test.
        LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcOther), "lnkCancel", lcOther)
        ' hdnSave=True is put in front of the same fields, and the save goes on the page as it was
        ' before the details window.
        LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, {"hdnSave=True"}.Concat(lsFields).ToArray())
        ' The 40 disbursed to the time entry is stored even though the other session cancelled in
        ' between.
        Assert.Equal("40.0", LoginSite.Scalar("SELECT group_concat(Amount) FROM PaymentDisbursement WHERE TEELID = @p0", Entry))
    End Sub

    ' The manual invoice's payment detail window, opened as its Paid Today link opens it, offers the
    ' references of earlier payments and closes itself on Save.
    <Fact>
    Public Sub PaymentDetailOffersEarlierReferencesAndSaves()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' An earlier payment with a reference that the window should offer in its list.
        LoginSite.Execute("INSERT OR REPLACE INTO Payment (PayID, ClientID, PayAmt, PayRef) VALUES ('{B5A00000-0000-0000-0000-000000000001}', 'PST-C1', 10, 'PST-REF9')")
        ' The paid-today and total amounts go in the query string, as the link passes them.
        Const Url As String = "Billing/frmPaymentDetail.aspx?pPaidToday=120&pTotal=440"
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        Assert.Contains(">PST-REF9</option>", lsPage)
        ' Save answers with the script that closes the window.
        Assert.Contains("<script language=Javascript>window.close();</script>", LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "txtRef=PST-R1"))
    End Sub

    ' A credit memo of client PST-C52 applied to two invoices, each transaction with an AR detail row
    ' as the accounting writes it; the page is left with the memo selected in its list (Cancel shows it).
    Private Function SelectedMemoOnTwoInvoices(ByVal pcSession As System.Net.CookieContainer) As String
        Const Url As String = "Payments/CreditMemo.aspx"
        ' A client and project of their own keep these memo tests apart from the PST-P1 invoices
        ' of the other credit memo tests.
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('PST-C52', 'Pst Birch', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('PST-P52', 'Pst Shed', 'PST-C52', 'Hourly', 0, 'Active', 0)")
        ' AR detail rows are marked with the account PST-52, so they can be cleared and counted
        ' apart from any others.
        LoginSite.Execute("DELETE FROM ARTransactionDetails WHERE CreditAccountID = 'PST-52'")
        ' Both the live and the archive table are cleared, since voiding moves transactions into
        ' the archive.
        For Each lsTable In {"TransactionTable", "TransactionArchive"}
            LoginSite.Execute("DELETE FROM " & lsTable & " WHERE ProjectID = 'PST-P52'")
        Next
        LoginSite.Execute("DELETE FROM Payment WHERE ClientID = 'PST-C52'")
        LoginSite.Execute("DELETE FROM PaymentArchive WHERE ClientID = 'PST-C52'")
        ' Two invoices of 300 and 200.
        For Each lsInvoice In {"PST-D1|300", "PST-D2|200"}
            LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, CurrentMultiplier, CurrencyDataFormat) " &
                              "VALUES (@p0, @p1, 'PST-P52', 'PST-C52', '2026-05-04 00:00:00', '2026-05-04 00:00:00', @p2, @p2, 0, 0, 0, 0, 0, 0, 1, '$|,|.')", "{" & Guid.NewGuid().ToString().ToUpper() & "}", lsInvoice.Split("|"c)(0), lsInvoice.Split("|"c)(1))
        Next
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, pcSession), "txtClientID", pcSession, "txtClientID=PST-C52")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtProjectID", pcSession, "txtProjectID=PST-P52")
        Dim lsRow1 As String = Regex.Match(lsPage, ">PST-D1<.*?name=""(gridP\$ctl\d+)\$txtAmntApp""", RegexOptions.Singleline).Groups(1).Value
        Dim lsRow2 As String = Regex.Match(lsPage, ">PST-D2<.*?name=""(gridP\$ctl\d+)\$txtAmntApp""", RegexOptions.Singleline).Groups(1).Value
        ' The memo of 150 pays 100 of PST-D1 and 50 of PST-D2.
        LoginSite.PostBack(Url, lsPage, "lnkSave", pcSession, "hdnSave=True", "txtAmount=150", lsRow1 & "$chkSel=on", lsRow1 & "$txtAmntApp=100", lsRow2 & "$chkSel=on", lsRow2 & "$txtAmntApp=50")
        ' The IDs of the paid transactions come back comma-joined and are split, and each gets one
        ' AR detail row linked through LinkedRecordID.
        For Each lsTransaction In LoginSite.Scalar("SELECT group_concat(TransactionID) FROM TransactionTable WHERE ProjectID = 'PST-P52' AND PayID IS NOT NULL").Split(","c)
            LoginSite.Execute("INSERT INTO ARTransactionDetails (TransactionDetailID, LinkedRecordID, CreditAccountID) VALUES (@p0, @p1, 'PST-52')", "{" & Guid.NewGuid().ToString().ToUpper() & "}", lsTransaction)
        Next
        ' One AR row for each of the two paid transactions.
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM ARTransactionDetails WHERE CreditAccountID = 'PST-52'"))
        ' The page is loaded fresh with the client chosen.
        lsPage = LoginSite.PostBack(Url, LoginSite.GetPage(Url, pcSession), "txtClientID", pcSession, "txtClientID=PST-C52")
        ' Cancel shows the memo list in the gridCmbCreditMemo grid.
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkCancel", pcSession)
        ' The first select link in the memo grid is posted as the event target, and the page that
        ' comes back has that memo selected.
        Return LoginSite.PostBack(Url, lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(gridCmbCreditMemo\$ctl\d+\$ctl00)&#39;").Groups(1).Value, pcSession)
    End Function

    ' Deleting a credit memo applied to two invoices removes the AR details of both transactions.
    <Fact>
    Public Sub DeletingACreditMemoRemovesTheArDetailsOfEachInvoice()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Delete is posted on the page with the memo selected.
        LoginSite.PostBack("Payments/CreditMemo.aspx", SelectedMemoOnTwoInvoices(lcSession), "lnkDelete", lcSession)
        ' The inner count is of payments and the outer of AR rows; "0|0" means the memo and both
        ' transactions' AR details are gone.
        Assert.Equal("0|0", LoginSite.Scalar("SELECT (SELECT COUNT(*) FROM Payment WHERE ClientID = 'PST-C52') || '|' || COUNT(*) FROM ARTransactionDetails WHERE CreditAccountID = 'PST-52'"))
        ' The project is removed here because the class has no cleanup of its own.
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'PST-P52'")
    End Sub

    ' Voiding a credit memo moves it and its transactions to the archive and removes their AR details.
    <Fact>
    Public Sub VoidingACreditMemoArchivesItAndRemovesItsArDetails()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Void is posted on the page with the memo selected.
        LoginSite.PostBack("Payments/CreditMemo.aspx", SelectedMemoOnTwoInvoices(lcSession), "lnkVoid", lcSession)
        ' Both invoices are now found in the archive, sorted by number.
        Assert.Equal("PST-D1,PST-D2", LoginSite.Scalar("SELECT group_concat(TransactionInvNum) FROM (SELECT TransactionInvNum FROM TransactionArchive WHERE ProjectID = 'PST-P52' ORDER BY TransactionInvNum)"))
        ' The memo's payment row and both AR details are gone after the void.
        Assert.Equal("0|0", LoginSite.Scalar("SELECT (SELECT COUNT(*) FROM Payment WHERE ClientID = 'PST-C52') || '|' || COUNT(*) FROM ARTransactionDetails WHERE CreditAccountID = 'PST-52'"))
        ' The project is removed at the end, as in the delete test.
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'PST-P52'")
    End Sub

End Class
