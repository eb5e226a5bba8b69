' Rows that the pages make and read back from the company file (issue 29): vendor bills with and
' without a purchase order. Test rows carry IDs that start with CF.
<Collection("Site")>
Public Class CompanyFileSiteTests

    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ' Vendor Bills lists a bill received from a purchase order, listed first, beside a bill of no
    ' order: the list's POID column reads the first bill's GUID, and the other's '' as Null.
    <Fact>
    Public Sub VendorBillsOpenWithABillOfAnOrderAndOneOfNone()
        LoginSite.Execute("INSERT OR REPLACE INTO PurchaseOrder (POID, PONumber, PODate, VendorID) VALUES ('{0CF00000-0000-0000-0000-000000000001}', 'CF-PO1', '2026-01-02 00:00:00', 'CFV1')")
        LoginSite.Execute("INSERT OR REPLACE INTO PurchaseOrderDetail (PODetailID, POID, Units, Rate) VALUES ('{0CF00000-0000-0000-0000-000000000002}', '{0CF00000-0000-0000-0000-000000000001}', 2, 50)")
        LoginSite.Execute("INSERT OR REPLACE INTO PurchaseOrderReceived (POReceiveID, PODetailID, UnitsReceived, VendorBillID) VALUES ('{0CF00000-0000-0000-0000-000000000003}', '{0CF00000-0000-0000-0000-000000000002}', 2, '{00000000-0000-0000-0000-0000000000C1}')")
        LoginSite.Execute("INSERT OR REPLACE INTO VendorBill (VendorBillID, BillNumber, BillDate, VendorID, IsSystem) VALUES ('{00000000-0000-0000-0000-0000000000C1}', 'CF-B1', '2026-01-03 00:00:00', 'CFV1', 0), ('{00000000-0000-0000-0000-0000000000C2}', 'CF-B2', '2026-01-04 00:00:00', 'CFV1', 0)")
        Dim lsPage As String = LoginSite.GetPage("VendorBills/frmVendorBills.aspx", LoginSite.LoggedIn("supervisor", "supervisor"))
        Assert.DoesNotContain("Unrecognized Guid format", lsPage)
        Assert.Contains("gridPreviousVBs", lsPage)
    End Sub

End Class
