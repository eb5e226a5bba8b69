' The server sides of the type-ahead boxes' jobs (the lists that the boxes read, the
' vendor full list, a purchase order number typed on Receive Items), through the running site
' behind the login. Test rows use IDs that start with A29.
<Collection("Site")>
Public Class TypeAheadSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, EmpCompany, IsSub, Status, EmpManager) VALUES " &
                          "('A29E1', 'Ada', 'Typed', NULL, 0, 'Active', NULL), ('A29V1', 'Val', 'Other', 'Others Co', -1, 'Active', NULL), ('A29V2', 'Vic', 'Mine', 'Mine Co', -1, 'Active', 'SUPERVISOR')")
    End Sub

    ''' <summary>Security in the employee view keeps the employees for its box's type-ahead, and the
    ''' engine that the type-ahead asks answers the typed start from them.</summary>
    <Fact>
    Public Sub TheSecurityEmployeeBoxListsTheEmployees()
        Const Url As String = "Security/FrmSecurity.aspx"
        LoginSite.PostBack(Url, LoginSite.GetPage(Url, mcSession), "ddShowList", mcSession, "ddShowList=Employee")
        Assert.Equal("[{""ID"":""A29E1""}]", LoginSite.GetPage("TimeExpense/Script/Proj_Engine.aspx?ids=A29E&SnName=SecManagerData", mcSession))
    End Sub

    ''' <summary>The purchase order's vendor list (EmpMNGR=True) lists the vendors that others manage
    ''' too; only for a user who may not read all employees' data, the ones he manages.</summary>
    <Fact>
    Public Sub TheVendorListKeepsOnlyTheManagedOnesWithoutTheRightToAll()
        Const List As String = "ListHandler.ashx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false"
        Dim lsAll As String = LoginSite.GetPage(List, mcSession)
        Assert.Contains("""ID"":""A29V1""", lsAll)
        Assert.Contains("""ID"":""A29V2""", lsAll)
        Dim lsManaged As String = LoginSite.GetPage(List & "&TERUDNUrTEs=False", mcSession)
        Assert.DoesNotContain("""ID"":""A29V1""", lsManaged)
        Assert.Contains("""ID"":""A29V2""", lsManaged)
    End Sub

    ''' <summary>Receive Items with a purchase order's number typed (not picked from a list) shows
    ''' the order: its vendor and its line.</summary>
    <Fact>
    Public Sub ReceiveItemsShowsTheOrderOfATypedNumber()
        Const Url As String = "PurchaseOrder/RecieveItemsCreateVendorBill.aspx"
        LoginSite.Execute("DELETE FROM PurchaseOrderDetail WHERE POID = '{A2900000-0000-0000-0000-000000000001}'")
        LoginSite.Execute("INSERT OR REPLACE INTO PurchaseOrder (POID, PONumber, PODate, VendorID, ShipToType, ShipToAddress, ClientID, IsInActive, ApprovalStatus) VALUES " &
                          "('{A2900000-0000-0000-0000-000000000001}', 'A29-PO1', '2026-01-05 00:00:00', 'A29V1', 0, '', '', 0, 0)")
        LoginSite.Execute("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ItemID, Units, Rate) VALUES ('{A2900000-0000-0000-0000-0000000000D1}', '{A2900000-0000-0000-0000-000000000001}', 'A29-ITEM', 4, 25)")
        Dim lsPage As String = LoginSite.PostBack(Url, LoginSite.GetPage(Url, mcSession), "TxtBxAjxListPON", mcSession, "TxtBxAjxListPON=A29-PO1")
        Assert.Matches("value=""A29V1""[^>]*name=""TxtAjxVendor""", lsPage)
        Assert.Contains("A29-ITEM", lsPage)
    End Sub

End Class
