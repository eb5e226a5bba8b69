' Issue 43 item 3 through the running site, behind the login: a new employee's state withholding.
' The rows this file makes have IDs that start with F8; they are removed after each test.
<Collection("Site")>
Public Class Faults8SiteTests
    Implements IDisposable

    Private Const EmployeeView As String = "Employee/EmployeeView.aspx"
    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ''' <summary>A new employee saved with a State W-2 ID and a State Withholding ID stores both.</summary>
    <Fact>
    Public Sub ANewEmployeeKeepsItsStateW2AndWithholdingIDs()
        LoginSite.PostBack(EmployeeView, LoginSite.GetPage(EmployeeView, mcSession), "lnkSave", mcSession,
                           "txtEmpID=F8EMP", "txtEmpFName=Fay", "txtEmpLName=Eighth", "txtEmpBR=100", "txtEmpCR=50",
                           "txtEmpStateW2=W2-F8", "txtStateWith=WH-F8")
        Assert.Equal("W2-F8|WH-F8", LoginSite.Scalar("SELECT EPStateW2ID || '|' || EPStatesWH FROM Employee WHERE EmployeeID = 'F8EMP'"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID LIKE 'F8%'")
        LoginSite.Execute("DELETE FROM Employee WHERE EmployeeID LIKE 'F8%'")
    End Sub

End Class
