' Rows that the pages make and read back from the company file: vendor bills with and
' without a purchase order, and a budget's activity line. Test rows carry IDs that start with CF.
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

    ' An activity line of an employee without rates, its cost rate's box left empty, is stored with
    ' the hours and rate typed and a cost rate of 0.
    <Fact>
    Public Sub ABudgetActivityLineOfAnEmployeeWithoutRatesIsStored()
        Const Url As String = "Budget/Budget.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('CFE1', 'Cf', 'Norates', 0, 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription) VALUES ('CFA1', 'Cf design')")
        LoginSite.Execute("INSERT OR REPLACE INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('CFB1', 'Cf budget', 'Active', 0)")
        LoginSite.Execute("DELETE FROM BudgetActivity WHERE BudgetID = 'CFB1'")
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "ddBudgetId", lcSession, "ddBudgetId=CFB1")
        lsPage = LoginSite.PostBack(Url, lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$lnkAddNewAct").Value, lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtEmp", lcSession, "txtEmp=CFE1")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtact", lcSession, "txtact=CFA1")
        LoginSite.PostBack(Url, lsPage, "lnkSave", lcSession, "txtHrs=10", "txtRate=50")
        Assert.Equal("CFE1|CFA1|10.0|50.0|0.0", LoginSite.Scalar("SELECT EmployeeID || '|' || ActivityID || '|' || BAHours || '|' || BARate || '|' || BACostRate FROM BudgetActivity WHERE BudgetID = 'CFB1'"))
    End Sub

    ' An expense line with no markup stored (2 units at 50) counts in the budget's expense total.
    <Fact>
    Public Sub ABudgetExpenseLineWithNoMarkupCountsInTheTotal()
        Const Url As String = "Budget/Budget.aspx"
        LoginSite.Execute("INSERT OR REPLACE INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('CFB2', 'Cf expenses', 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO BudgetExpense (BEID, BudgetID, EmployeeID, ExpID, BEUnits, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate) VALUES ('{0CF00000-0000-0000-0000-0000000000E1}', 'CFB2', 'CFE1', 'CFX1', 2, 50, 0, 0, 0)")
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, lcSession), "ddBudgetId", lcSession, "ddBudgetId=CFB2")
        Assert.Matches("value=""\$100\.00""[^>]*id=""txtExpTotal""", lsPage)
    End Sub

End Class
