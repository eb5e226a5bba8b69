' Jobs of WebSuite's employee re-assign page, run in process on a company database made from the
' schema that ships with WebSuite: the page's controls stand as they would after a postback, and its
' own save handler runs against the session's connection.
Public Class ReAssignEmployeeTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
        Session("gs_Employee_CusLabels_0") = "Employee"
        Session("MaximumRecords") = 100
    End Sub

    ''' <summary>Re-Assign Employee: Save with From (cmbEmpToReassign) and To (cmbReassignWith) filled in.</summary>
    Private Sub Reassign(ByVal fromID As String, ByVal toID As String)
        Dim page As WebSuite.Project_Re_AssignEmployee = NewPage(Of WebSuite.Project_Re_AssignEmployee)()
        SetControl(page, "cmbEmpToReassign", New Web.UI.WebControls.TextBox With {.Text = fromID})
        SetControl(page, "cmbReassignWith", New Web.UI.WebControls.TextBox With {.Text = toID})
        SetControl(page, "lnkClose", New Web.UI.WebControls.LinkButton)
        page.GetType().GetMethod("lnkSave_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(page, {Nothing, EventArgs.Empty})
    End Sub

    Private Sub AddControls()
        Run("INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID) VALUES ('{11111111-1111-1111-1111-111111111111}', 'ANN', 1, 'P1')")
        Run("INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID) VALUES ('{22222222-2222-2222-2222-222222222222}', 'BOB', 1, 'P1')")
        Run("INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID) VALUES ('{33333333-3333-3333-3333-333333333333}', 'P2', 1, 'ANN')")
        Run("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, IsEmployeeGroup) VALUES ('{44444444-4444-4444-4444-444444444444}', 'ANN', 'P1', 0)")
        Run("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, IsEmployeeGroup) VALUES ('{55555555-5555-5555-5555-555555555555}', 'ANN', 'P1', -1)")
    End Sub

    <Fact>
    Public Sub ReAssignMovesAnEmployeesControlsAndAllocationsToAnother()
        AddControls()
        Reassign("ANN", "BOB")
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = 'ANN'"))
        ' BOB already held P1: the control ANN handed over is kept once.
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = 'BOB' AND ControlID = 'P1'"))
        Assert.Equal("BOB", Scalar("SELECT ControlID FROM ProjectControl WHERE ProjectID = 'P2'"))
        Assert.Equal("BOB", Scalar("SELECT EmployeeID FROM EmployeeProjectData WHERE IsEmployeeGroup = 0"))
        ' An employee group's allocation stays where it was.
        Assert.Equal("ANN", Scalar("SELECT EmployeeID FROM EmployeeProjectData WHERE IsEmployeeGroup <> 0"))
    End Sub

    <Fact>
    Public Sub ReAssignToTheSameEmployeeChangesNothing()
        AddControls()
        Reassign("ANN", "ANN")
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = 'ANN'"))
        Assert.Equal("ANN", Scalar("SELECT ControlID FROM ProjectControl WHERE ProjectID = 'P2'"))
    End Sub

End Class
