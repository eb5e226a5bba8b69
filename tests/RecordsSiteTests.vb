Imports System.Text.RegularExpressions
Imports Xunit

' Records opened from their lists through the running site, behind the login. The rows
' this file makes have IDs that start with RST.
<Collection("Site")>
Public Class RecordsSiteTests

    ''' <summary>
    ''' The shared site fixture. Each test below logs in through it on its own, so no session or
    ''' cookie carries over between tests.
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ''' <summary>A vendor with received, unbilled items: the vendor bill's item level list shows
    ''' each receipt, and the ticked receipts with Ok (the confirm answered OK) go on a new bill as
    ''' an expense line and a time entry, with their payables, and the receipts are marked billed.</summary>
    <Fact>
    Public Sub TickedReceivedItemsGoOnTheBill()
        Const Url As String = "VendorBills/frmVendorBills.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Subquery for the detail lines of the test purchase order. It is used both to clear old
        ' receipts and to count the billed ones afterwards.
        Const OfOrder As String = "(SELECT PODetailID FROM PurchaseOrderDetail WHERE POID = '{0E570000-0000-0000-0000-000000000001}')"
        ' Rows from an earlier run are removed first. This leaves one bill for RST-V1, so the
        ' scalar subquery at the asserts matches one row and the counts see only this run.
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = 'RST-V1'")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'RST-V1'")
        LoginSite.Execute("DELETE FROM PurchaseOrderReceived WHERE PODetailID IN " & OfOrder)
        LoginSite.Execute("DELETE FROM VendorBill WHERE VendorID = 'RST-V1'")
        ' The vendor is an Employee row with IsSub = -1, since the page looks it up by EmployeeID.
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('RST-V1', 'Rst', 'Vendor', -1, 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('RST-C1', 'Rst Alder', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('RST-P1', 'Rst Build', 'RST-C1', 'Hourly', 0, 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription) VALUES ('RST-E1', 'Rst lumber')")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription) VALUES ('RST-A1', 'Rst design')")
        LoginSite.Execute("INSERT OR REPLACE INTO PurchaseOrder (POID, PONumber, VendorID, ClientID, PODate, DueDate, IsInActive) VALUES ('{0E570000-0000-0000-0000-000000000001}', 'RST-600', 'RST-V1', 'RST-C1', '2026-06-01 00:00:00', '2026-07-01 00:00:00', 0)")
        ' There are two order lines. The first has ItemType 0 for expense RST-E1 (4 units at
        ' 12.5), and the second has ItemType 1 for activity RST-A1 (2 units at 40).
        LoginSite.Execute("INSERT OR REPLACE INTO PurchaseOrderDetail (PODetailID, POID, ProjectID, ClientID, ItemID, ItemType, Description, Units, Rate) VALUES " &
                          "('{0E570000-0000-0000-0000-000000000002}', '{0E570000-0000-0000-0000-000000000001}', 'RST-P1', 'RST-C1', 'RST-E1', 0, 'Rst boards', 4, 12.5), " &
                          "('{0E570000-0000-0000-0000-000000000003}', '{0E570000-0000-0000-0000-000000000001}', 'RST-P1', 'RST-C1', 'RST-A1', 1, 'Rst drafting', 2, 40)")
        ' The receipts are partial for the boards (3 of 4) and full for the drafting (2 of 2). The
        ' bill must follow units received, not units ordered.
        LoginSite.Execute("INSERT INTO PurchaseOrderReceived (POReceiveID, PODetailID, UnitsReceived, DateReceived) VALUES " &
                          "('{0E570000-0000-0000-0000-000000000004}', '{0E570000-0000-0000-0000-000000000002}', 3, '2026-06-05 00:00:00'), " &
                          "('{0E570000-0000-0000-0000-000000000005}', '{0E570000-0000-0000-0000-000000000003}', 2, '2026-06-05 00:00:00')")

        ' Posting txtVendorID with the vendor's ID loads that vendor's unbilled receipts.
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "txtVendorID", lcSession, "txtVendorID=RST-V1")
        lsPage = LoginSite.PostBack(Url, lsPage, "!cmdPnlOk", lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "chkShowItemLevelDetails", lcSession, "chkShowItemLevelDetails=on")
        ' Every row checkbox in the receipt grid is collected and ticked as "name=on". There is
        ' one row per receipt, so two are expected.
        Dim lsRows As String() = Regex.Matches(lsPage, "name=""(gridPORecvItemDetails\$ctl\d+\$chkSel)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value & "=on").ToArray()
        Assert.Equal(2, lsRows.Length)
        ' HiddenFieldUnReceivedPOs=True is posted along with the ticked rows, standing for the
        ' confirm answered OK.
        LoginSite.PostBack(Url, lsPage, "lnkOk", lcSession, lsRows.Concat({"HiddenFieldUnReceivedPOs=True"}).ToArray())

        Dim lsOfBill As String = "(SELECT VendorBillID FROM VendorBill WHERE VendorID = 'RST-V1')"
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM PurchaseOrderReceived WHERE PODetailID IN " & OfOrder & " AND VendorBillID = " & lsOfBill))
        ' ELUnits is 3, the received units, at the order's rate of 12.5.
        Assert.Equal("RST-E1|3|12.5", LoginSite.Scalar("SELECT ExpID || '|' || ELUnits || '|' || ELCost FROM ExpenseLog WHERE VendorBillID = " & lsOfBill))
        Assert.Equal("RST-A1|2|40.0", LoginSite.Scalar("SELECT ActivityID || '|' || aHours || '|' || TECostRate FROM TimeEntry WHERE VendorBillID = " & lsOfBill))
        ' Debits and credits each total 117.5, which is 3 × 12.5 + 2 × 40. This shows each ticked
        ' receipt posted once, in balance.
        Assert.Equal("117.5|117.5", LoginSite.Scalar("SELECT SUM(DebitAmount) || '|' || SUM(CreditAmount) FROM APTransactionDetails WHERE VendorBillID = " & lsOfBill))
    End Sub

    ''' <summary>A bill picked in the previous bills list opens with its lines and its balance (the
    ''' balance reads the credits used against the bill).</summary>
    <Fact>
    Public Sub APreviousBillOpensWithItsLines()
        Const Url As String = "VendorBills/frmVendorBills.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('RST-V2', 'Rst', 'Stone', -1, 'Active')")
        ' The bill is inserted directly, with the reference the edit form must show.
        LoginSite.Execute("INSERT OR REPLACE INTO VendorBill (VendorBillID, BillNumber, VendorID, BillDate, BillDueDate, BillRef, IsSystem) VALUES ('{0E570000-0000-0000-0000-000000000011}', 'RST-B1', 'RST-V2', '2026-06-02 00:00:00', '2026-07-02 00:00:00', 'RST-REF', 0)")
        ' There is one expense line with units 4 at cost 20 and a charge of 80. The charge is what
        ' the opened bill lists as $80.00.
        LoginSite.Execute("INSERT OR REPLACE INTO ExpenseLog (ELID, ELDate, EmployeeID, ProjectID, ExpID, ELDescription, ELUnits, ELCost, ELChgAmt, VendorBillID) VALUES ('{0E570000-0000-0000-0000-000000000012}', '2026-06-02 00:00:00', 'RST-V2', 'RST-P1', 'RST-E1', 'Rst gravel', '4', 20, 80, '{0E570000-0000-0000-0000-000000000011}')")
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "lnkEPreviousBillsTab", lcSession)
        ' This finds the postback target of the list link whose text is RST-B1. If there is no
        ' match, the group is empty, which the next assert catches.
        Dim lsLink As String = Regex.Match(lsPage, "__doPostBack\(&#39;(gridPreviousVBs\$ctl\d+\$LnkBillNumber)&#39;,&#39;&#39;\)"">RST-B1<").Groups(1).Value
        Assert.NotEqual("", lsLink)
        lsPage = LoginSite.PostBack(Url, lsPage, lsLink, lcSession)
        ' Opening the bill reads the credits used against it. A failing query shows up in the page
        ' as a SQLite error instead of the lines.
        Assert.DoesNotContain("SQLite error", lsPage)
        Assert.Contains("value=""RST-REF"" name=""txtReference""", lsPage)
        Assert.Contains(">Rst gravel<", lsPage)
        Assert.Contains(">$80.00<", lsPage)
    End Sub

    ''' <summary>An account saved without an opening balance, picked in the tree and updated with
    ''' one, posts that balance once, as a save with the balance does.</summary>
    <Fact>
    Public Sub AnOpeningBalanceTypedOnUpdateIsPosted()
        Const Url As String = "ChartofAccounts/ChartofAccounts.aspx"
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM APTransactionDetails WHERE CreditAccountID = 'RST-OB1' OR DebitAccountID = 'RST-OB1'")
        LoginSite.Execute("DELETE FROM AccountList WHERE AccountID = 'RST-OB1'")
        ' The type is posted first so the form takes account type 11 before the save. The account
        ' is then saved with a 0 balance.
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "DDAcctype", lcSession, "DDAcctype=11")
        LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "DDAcctype=11", "txtaccno=RST-OB1", "txtaccname=Rst deposits", "txtaccBlnc=0")
        ' The account is updated twice with the same 500 balance. Only the first update may post
        ' it, so the name changes to make each update a real save.
        For Each lsName As String In {"Rst deposits", "Rst deposits again"}
            lsPage = LoginSite.GetPage(Url, lcSession)
            ' The tree node's value is read from the link whose text begins with the account
            ' number.
            Dim lsNode As String = Regex.Match(lsPage, "__doPostBack\(&#39;TreeView1&#39;,&#39;([^&]*)&#39;\)"">RST-OB1 ").Groups(1).Value
            lsPage = LoginSite.PostBack(Url, lsPage, "TreeView1", lcSession, "__EVENTARGUMENT=" & lsNode)
            LoginSite.PostBack(Url, lsPage, "lnkUpdate", lcSession, "txtaccname=" & lsName, "txtaccBlnc=500")
        Next
        ' The expected result is OpenBalance 500 with exactly one debit row of 500. A second
        ' posting would give a count of 2 and a sum of 1000.
        Assert.Equal("500.0|1|500.0", LoginSite.Scalar("SELECT (SELECT OpenBalance FROM AccountList WHERE AccountID = 'RST-OB1') || '|' || COUNT(*) || '|' || SUM(DebitAmount) FROM APTransactionDetails WHERE DebitAccountID = 'RST-OB1'"))
    End Sub

End Class
