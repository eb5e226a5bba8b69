' Jobs of WebSuite's employee clone page, run in process on a company database made from the schema
' that ships with WebSuite: the page's controls stand as they would after a postback, and its own
' handler runs against the session's connection.
Public Class EmployeeCloneTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
    End Sub

    Private Shared Sub SetText(ByVal page As Object, ByVal name As String, ByVal text As String)
        SetControl(page, name, New Web.UI.WebControls.TextBox With {.Text = text})
    End Sub

    Private Shared Sub Click(ByVal page As Object, ByVal handler As String)
        page.GetType().GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(page, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>EmployeeClone: Save makes the new employee from the chosen one.</summary>
    Private Sub CloneEmployee(ByVal fromID As String, ByVal toID As String)
        Session("AllowAddNew_Emp") = True
        Dim page As WebSuite.EmployeeClone = NewPage(Of WebSuite.EmployeeClone)()
        SetText(page, "txtEmpClone", fromID)
        SetText(page, "txtCloneID", toID)
        Click(page, "lnkSave_Click1")
    End Sub

    <Fact>
    Public Sub EmployeeCloneCopiesTheEmployeeAndGivesTheCloneItsOwnCustomSecurityHeader()
        Run("INSERT INTO Employee (EmployeeID, LoginID, EmpLName, EmpNSS) VALUES ('E1', 'E1', 'Smith', 'Custom')",
            "INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('E1', 0, '" & WebSuite.DoEncrypt("E1") & "|1|0|1')")
        CloneEmployee("E1", "E2")
        Assert.Equal("Smith", Scalar("SELECT EmpLName FROM Employee WHERE EmployeeID = 'E2'"))
        Dim header As String = Scalar("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'E2' AND ModuleID = 0")
        Assert.Equal("E2", WebSuite.DoDecrypt(header.Substring(0, header.IndexOf("|"))))
        Assert.Equal("|1|0|1", header.Substring(header.IndexOf("|")))
    End Sub

    <Fact>
    Public Sub EmployeeCloneRefusesAnIDAlreadyInUse()
        Run("INSERT INTO Employee (EmployeeID, LoginID, EmpLName) VALUES ('E1', 'E1', 'Smith'), ('E2', 'E2', 'Jones')")
        CloneEmployee("E1", "E2")
        Assert.Equal("Jones", Scalar("SELECT EmpLName FROM Employee WHERE EmployeeID = 'E2'"))
    End Sub

End Class
