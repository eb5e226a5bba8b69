Imports System.Text.RegularExpressions
Imports Xunit

' Through the running site, behind the login: vendor bills and the login's
' password check. The rows this file makes have IDs that start with M58B; they are removed after
' each test (the lists' first page holds 30).
<Collection("Site")>
Public Class VendorBillsAndLoginSiteTests
    Implements IDisposable

    Private Const Url As String = "VendorBills/frmVendorBills.aspx"
    Private Const OfBills As String = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber LIKE 'M58B%')"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('M58BV', 'Bea', 'Vendor', -1, 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('M58BC', 'Bea Alder', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus, NoTax) VALUES ('M58BP', 'Bea Build', 'M58BC', 'Hourly', 0, 'Active', 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Expense (ExpID, ExpDescription) VALUES ('M58BE', 'Bea lumber')")
    End Sub

    ''' <summary>Deleting the one line shown on the last page of a bill's lines deletes that line:
    ''' the bill and its lines on the first page stay, and the grid shows them.</summary>
    <Fact>
    Public Sub ALineAloneOnTheLastPageIsDeletedWithoutTheBill()
        Dim lsPage As String = LoginSite.GetPage(Url, mcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, "txtVendorID", mcSession, "txtVendorID=M58BV")
        lsPage = LoginSite.PostBack(Url, lsPage, "lnkSave", mcSession, "txtBillNo=M58B-1")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtProj", mcSession, "txtProj=M58BP")
        lsPage = LoginSite.PostBack(Url, lsPage, "txtActivity", mcSession, "txtActivity=M58BE")
        LoginSite.PostBack(Url, lsPage, "lnkSave", mcSession, "txtUnits=2", "txtrate=30", "TxtDescription=M58B nails")
        Dim lsBill As String = LoginSite.Scalar("SELECT '' || VendorBillID FROM VendorBill WHERE BillNumber = 'M58B-1'")
        ' Ten more lines, so that the eleventh stands alone on the second page of ten.
        Dim lsCopies As String = "CREATE TEMP TABLE M58BLine AS SELECT * FROM ExpenseLog WHERE VendorBillID = @p0;"
        For i As Integer = 10 To 19
            lsCopies &= " UPDATE M58BLine SET ELID = '{0A58B000-0000-4000-8000-0000000000" & i & "}'; INSERT INTO ExpenseLog SELECT * FROM M58BLine;"
        Next
        LoginSite.Execute(lsCopies, lsBill)
        lsPage = LoginSite.GetPage(Url & "?VendorBillIDFrmOtherScreen=" & lsBill.Trim("{"c, "}"c), mcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(gridVendorBillsItems\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">&gt;<").Groups(1).Value, mcSession)
        lsPage = LoginSite.PostBack(Url, lsPage, Regex.Match(lsPage, "__doPostBack\(&#39;(gridVendorBillsItems\$ctl\d+\$btnDel2)").Groups(1).Value, mcSession)
        Assert.Contains("Are you sure you want to delete the existing Vendor Bill Line Item?", lsPage)
        ' The grid then shows the first page's lines, the only page left.
        Assert.Contains("M58B nails", LoginSite.PostBack(Url, lsPage, "!cmdAlertOk", mcSession))
        Assert.Equal("1|10", LoginSite.Scalar("SELECT (SELECT COUNT(*) FROM VendorBill WHERE VendorBillID = @p0) || '|' || (SELECT COUNT(*) FROM ExpenseLog WHERE VendorBillID = @p0)", lsBill))
    End Sub

    ''' <summary>A user whose stored settings hold no separator is refused when he types his
    ''' login name as the password.</summary>
    <Fact>
    Public Sub ALoginNameIsNoPasswordWhenTheSettingsLackASeparator()
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, IsSub, Status) VALUES ('M58BU', 'M58BU', 'Una', 'User', 0, 'Active')")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'M58BU'")
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'M58BU', @p0)", WebSuite.mdlEncryption.DoEncrypt("m58bpw"))
        Assert.Throws(Of InvalidOperationException)(Function() LoginSite.LoggedIn("M58BU", "m58bu"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM APTransactionTable WHERE APTransactionID IN (SELECT APTransactionID FROM APTransactionDetails WHERE VendorBillID IN " & OfBills & ")")
        LoginSite.Execute("DELETE FROM APTransactionDetails WHERE VendorBillID IN " & OfBills)
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE VendorBillID IN " & OfBills)
        LoginSite.Execute("DELETE FROM VendorBill WHERE BillNumber LIKE 'M58B%'")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'M58BU'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID IN ('M58BU', 'M58BV')")
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID = 'M58BP'")
        LoginSite.Execute("DELETE FROM Client WHERE ClientID = 'M58BC'")
        LoginSite.Execute("DELETE FROM Expense WHERE ExpID = 'M58BE'")
    End Sub

End Class
