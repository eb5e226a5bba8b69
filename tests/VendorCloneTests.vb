' Jobs of WebSuite's vendor clone page, run in process on a company database made from the schema
' that ships with WebSuite: the page's controls stand as they would after a postback, and its own
' save handler runs against the session's connection.
Public Class VendorCloneTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
        Session("VNDRCustonLabel") = "Vendor"
    End Sub

    ''' <summary>VendorClone: Save copies the vendor under the new ID through its own handler.</summary>
    Private Sub CloneVendor(ByVal fromID As String, ByVal toID As String)
        Dim page As WebSuite.VendorClone = NewPage(Of WebSuite.VendorClone)()
        SetControl(page, "txtEmpClone", New Web.UI.WebControls.TextBox With {.Text = fromID})
        SetControl(page, "txtCloneID", New Web.UI.WebControls.TextBox With {.Text = toID})
        page.GetType().GetMethod("lnkSave_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(page, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub VendorCloneCopiesTheVendorUnderTheNewID()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Employee (EmployeeID, LoginID, IsSub, EmpLName, EmpCity) VALUES ('ACME', 'ACME', -1, 'Acme Supply', 'Springfield')")
        CloneVendor("ACME", "ACME2")
        Assert.Equal("Acme Supply", Scalar("SELECT EmpLName FROM Employee WHERE EmployeeID = 'ACME2'"))
        Assert.Equal("Springfield", Scalar("SELECT EmpCity FROM Employee WHERE EmployeeID = 'ACME2'"))
        Assert.True(CBool(Scalar("SELECT IsSub FROM Employee WHERE EmployeeID = 'ACME2'")))
    End Sub

    <Fact>
    Public Sub VendorCloneNeedsANewID()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Employee (EmployeeID, LoginID, IsSub, EmpCity) VALUES ('ACME', 'ACME', -1, 'Springfield')")
        CloneVendor("ACME", "  ")
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Employee WHERE EmpCity = 'Springfield'"))
    End Sub

End Class
