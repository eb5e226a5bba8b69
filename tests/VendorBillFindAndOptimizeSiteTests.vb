' Faults seen in a browser (Find for a vendor bill, Global Settings' optimize links) through
' the running site, behind the login. The rows this file makes have IDs that start with F4.
<Collection("Site")>
Public Class VendorBillFindAndOptimizeSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ''' <summary>Find in the vendor bills by bill number lists the bill, its GUID ID linking to the
    ''' vendor bill page.</summary>
    <Fact>
    Public Sub FindListsAVendorBillWithItsLink()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM VendorBill WHERE VendorID = 'F4V1'")
        LoginSite.Execute("INSERT INTO VendorBill (VendorBillID, BillNumber, VendorID, BillDate) VALUES ('{F4000000-0000-0000-0000-0000000000B1}', 'F4-B1', 'F4V1', '2026-12-01 00:00:00')")
        Dim lsPage As String = LoginSite.PostBack("Wbfrm_Find.aspx", LoginSite.GetPage("Wbfrm_Find.aspx", lcSession), "lb_DataTables", lcSession, "lb_DataTables=Vendor Bill")
        Dim lsResult As String = LoginSite.PostBack("Wbfrm_Find.aspx", lsPage, "cmdSearch", lcSession, "ddl_values=BillNumber", "ckb_1=on", "txt_keyword1=F4-B1")
        Assert.Contains("1 record(s) found.", lsResult)
        Assert.Contains("VendorBillIDFrmOtherScreen=f4000000-0000-0000-0000-0000000000b1", lsResult)
    End Sub

    ''' <summary>Optimize Time Entry clears the time entries' links to a missing vendor bill or
    ''' invoice (Jet's UPDATE ... RIGHT JOIN); Optimize Other Tables sums each invoice's extra work
    ''' and the project's earlier invoices (Jet's DSum).</summary>
    <Fact>
    Public Sub OptimizeLinksClearMissingLinksAndSumTheInvoices()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'F4P:01'")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE ProjectID = 'F4P:01'")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, TransactionDate, ServiceAmt, ExpAmt) VALUES " &
            "('{F4000000-0000-0000-0000-0000000000A1}', 'F4-1', 'F4P:01', '2026-11-01 00:00:00', 400, 60), ('{F4000000-0000-0000-0000-0000000000A2}', 'F4-2', 'F4P:01', '2026-12-01 00:00:00', 250, 30)")
        LoginSite.Execute("INSERT INTO TimeEntry (TEID, ProjectID, EmployeeID, TEHours, TEBillRate, WUD, TEBill, TEXtraWork, TEBillStatus, TransactionID, VendorBillID) VALUES " &
            "('{F4000000-0000-0000-0000-0000000000E1}', 'F4P:01', 'SUPERVISOR', 3, 120, 1, -1, -1, 'P', '{F4000000-0000-0000-0000-0000000000A2}', NULL), " &
            "('{F4000000-0000-0000-0000-0000000000E2}', 'F4P:01', 'SUPERVISOR', 2, 100, 0.5, -1, -1, 'P', '{F4000000-0000-0000-0000-0000000000A2}', NULL), " &
            "('{F4000000-0000-0000-0000-0000000000E3}', 'F4P:01', 'SUPERVISOR', 1, 100, 1, -1, 0, 'P', '{F4000000-0000-0000-0000-0000000000AF}', '{F4000000-0000-0000-0000-0000000000BF}')")

        Dim lsPage As String = LoginSite.GetPage("ApplicationSettings/GlobalSettings.aspx", lcSession)
        Assert.Contains("Time Entry data was optimized successfully", LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", lsPage, "LnkOptimizeTimeEntryTable", lcSession))
        Assert.Equal("E1|{F4000000-0000-0000-0000-0000000000A2}|;E2|{F4000000-0000-0000-0000-0000000000A2}|;E3||", LoginSite.Scalar("SELECT group_concat(substr(TEID, 36, 2) || '|' || IFNULL(TransactionID, '') || '|' || IFNULL(VendorBillID, ''), ';') FROM (SELECT * FROM TimeEntry WHERE ProjectID = 'F4P:01' ORDER BY TEID)"))

        Assert.Contains("Optimization process was completed successfully", LoginSite.PostBack("ApplicationSettings/GlobalSettings.aspx", lsPage, "LnkOptimizeOtherTables", lcSession))
        Assert.Equal("F4-1|||;F4-2|460.0|400.0|60.0", LoginSite.Scalar("SELECT group_concat(TransactionInvNum || '|' || IFNULL(ExtraAmount, '') || '|' || IFNULL(calcServiceAmtBilledtoDate, '') || '|' || IFNULL(calcExpAmtBilledtoDate, ''), ';') FROM (SELECT * FROM TransactionTable WHERE ProjectID = 'F4P:01' ORDER BY TransactionInvNum)"))
    End Sub

End Class
