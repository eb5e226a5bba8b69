Imports Xunit

' Through the running site, behind the login: the purchase order page. The rows
' this file makes have IDs that start with M56C; its project is removed after the test (the
' project lists' first page holds 30).
<Collection("Site")>
Public Class PurchaseOrderDeleteSiteTests
    Implements IDisposable

    Private Const Url As String = "PurchaseOrder/PurchaseOrder.aspx"
    Private ReadOnly LoginSite As LoginSite

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('M56C-V1', 'Mc', 'Vendor', -1, 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M56C-C1', 'Mc Alder', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('M56C-P1', 'Mc Build', 'M56C-C1', 'Hourly', 0, 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription) VALUES ('M56C-E1', 'Mc lumber')")
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription) VALUES ('M56C-A1', 'Mc design')")
    End Sub

    ''' <summary>An order of two lines is updated after the user keeps it active (the page's question
    ''' answered No leaves HiddenInActivePO at 2), and its memo is saved; deleting the whole order
    ''' after the confirmation removes both its lines with it.</summary>
    <Fact>
    Public Sub AnOrderKeptActiveIsUpdatedAndDeletedWithItsLines()
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("DELETE FROM PurchaseOrderDetail WHERE POID IN (SELECT POID FROM PurchaseOrder WHERE PONumber = 'M56C-100')")
        LoginSite.Execute("DELETE FROM PurchaseOrder WHERE PONumber = 'M56C-100'")
        Dim lsPage As String = LoginSite.GetPage(Url, lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "TxtAjxVendor", lcSession, "TxtAjxVendor=M56C-V1")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtShipToAjx", lcSession, "cmbShipTo=0", "txtShipToAjx=M56C-C1")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtItemIDajxForPoDet", lcSession, "TxtPONOAjx=M56C-100", "txtProjectIDajxForPoDet=M56C-P1", "txtItemIDajxForPoDet=M56C-E1")
        lsPage = LoginSite.PostBack(Url, lsPage, "LnkSave", lcSession, "txtUnits=3", "txtrate=12.5", "TxtDescription=Mc boards")
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkAddLineItem", lcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtItemIDajxForPoDet", lcSession, "txtProjectIDajxForPoDet=M56C-P1", "txtItemIDajxForPoDet=M56C-A1", "chkdServiceOrExp=on")
        lsPage = LoginSite.PostBack(Url, lsPage, "LnkSave", lcSession, "txtUnits=2", "txtrate=40", "TxtDescription=Mc drafting")
        Dim lsPOID As String = LoginSite.Scalar("SELECT POID || '' FROM PurchaseOrder WHERE PONumber = 'M56C-100'")
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM PurchaseOrderDetail WHERE POID = @p0", lsPOID))
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkUpdate", lcSession, "TxtMemmo=Mc memo", "HiddenInActivePO=2")
        Assert.Equal("Mc memo", LoginSite.Scalar("SELECT POMemo FROM PurchaseOrder WHERE POID = @p0", lsPOID))
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkDelete", lcSession)
        LoginSite.PostBack(Url, lsPage, "!cmdPnlAlertOk", lcSession)
        Assert.Equal("0|0", LoginSite.Scalar("SELECT (SELECT COUNT(*) FROM PurchaseOrder WHERE POID = @p0) || '|' || (SELECT COUNT(*) FROM PurchaseOrderDetail WHERE POID = @p0)", lsPOID))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M56C-P1'")
    End Sub

End Class
