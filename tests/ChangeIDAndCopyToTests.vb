' Jobs of WebSuite's Change ID and Copy To pages, run in process on a company database made from the
' schema that ships with WebSuite: the page's controls stand as they would after a postback, and its
' own save handler runs against the session's connection.
Public Class ChangeIDAndCopyToTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>ChangeID: with the client option chosen (or the option at piOption), Save renames the client
    ''' everywhere its ID stands; with pbMerge, Merge is ticked and newID typed as the ID merged into.</summary>
    Private Function ChangeClientID(ByVal oldID As String, ByVal newID As String, Optional ByVal piOption As Integer = 0, Optional ByVal pbMerge As Boolean = False) As WebSuite.ChangeID
        ' The page reads the web configuration when it is made; outside a request it reads the
        ' host's, so it is made before the request context is put back.
        Dim page As WebSuite.ChangeID = NewPage(Of WebSuite.ChangeID)()
        Dim options As New Web.UI.WebControls.RadioButtonList
        For Each item In {"Client", "Activity", "Employee", "SFS", "Budget", "Project", "Expense", "Vendor", "EFS", "Estimate", "COA"}
            options.Items.Add(item)
        Next
        options.SelectedIndex = piOption
        SetControl(page, "SelectIDtoChange", options)
        SetControl(page, "txtOldID", New Web.UI.WebControls.TextBox With {.Text = oldID})
        SetControl(page, "txtNewID", New Web.UI.WebControls.TextBox With {.Text = newID})
        SetControl(page, "CmbMergeID", New Web.UI.WebControls.TextBox With {.Text = If(pbMerge, newID, "")})
        SetControl(page, "chkMerge", New Web.UI.WebControls.CheckBox With {.Checked = pbMerge})
        page.GetType().GetMethod("lnkSave_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(page, {Nothing, EventArgs.Empty})
        Return page
    End Function

    <Fact>
    Public Sub ChangeIDRenamesAClientInItsProjectsAndContacts()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Client (ClientID, Status) VALUES ('OLDCO', 'Active')")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Project (ProjectID, ClientID) VALUES ('P1', 'OLDCO')")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO ClientContact (CliConID, ClientID) VALUES ('C1', 'OLDCO')")
        ChangeClientID("OLDCO", "NEWCO")
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM Client WHERE ClientID = 'OLDCO'"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Client WHERE ClientID = 'NEWCO'"))
        Assert.Equal("NEWCO", Scalar("SELECT ClientID FROM Project WHERE ProjectID = 'P1'"))
        Assert.Equal("NEWCO", Scalar("SELECT ClientID FROM ClientContact WHERE CliConID = 'C1'"))
    End Sub

    ''' <summary>ChangeID: a renamed client's to-do items (entry type 2, clients) follow it; an activity's
    ''' to-do item (entry type 4) with the same ID stays.</summary>
    <Fact>
    Public Sub ChangeIDMovesTheClientsToDoItems()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Client (ClientID, Status) VALUES ('OLDCO', 'Active')")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO ToDoTable (ToDoID, LinkedRecordID, EntryType) VALUES ('T2', 'OLDCO', 2), ('T4', 'OLDCO', 4)")
        ChangeClientID("OLDCO", "NEWCO")
        Assert.Equal("NEWCO|OLDCO", Scalar("SELECT group_concat(LinkedRecordID, '|') FROM (SELECT LinkedRecordID FROM ToDoTable ORDER BY ToDoID)"))
    End Sub

    <Fact>
    Public Sub ChangeIDWithoutANewIDChangesNothing()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Client (ClientID, Status) VALUES ('OLDCO', 'Active')")
        ChangeClientID("OLDCO", " ")
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Client WHERE ClientID = 'OLDCO'"))
    End Sub

    ''' <summary>ChangeID: a project merged into another is deleted, and its sub-project gets the other
    ''' as its parent.</summary>
    <Fact>
    Public Sub ChangeIDMergesAProjectsSubProjectsIntoTheOther()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO Project (ProjectID, ParentProjectID) VALUES ('P1', NULL), ('P1:A', 'P1'), ('P2', NULL)")
        ChangeClientID("P1", "P2", 5, True)
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM Project WHERE ProjectID = 'P1'"))
        Assert.Equal("P2", Scalar("SELECT ParentProjectID FROM Project WHERE ProjectID = 'P1:A'"))
    End Sub

    ''' <summary>ChangeID: a client, activity or employee renamed onto an ID that another one holds
    ''' changes nothing: its project, code, time entry and budget keep the old ID.</summary>
    <Fact>
    Public Sub ChangeIDOntoAnIDInUseChangesNothing()
        Run("INSERT INTO Client (ClientID, Status) VALUES ('C1', 'Active'), ('C2', 'Active')", "INSERT INTO Project (ProjectID, ClientID) VALUES ('P1', 'C1')",
            "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub) VALUES ('A:1', 'A', '1'), ('B:1', 'B', '1')", "INSERT INTO TimeEntry (TEID, ActivityID) VALUES ('{00000000-0000-0000-0000-000000000001}', 'A:1')",
            "INSERT INTO Employee (EmployeeID, Status) VALUES ('E1', 'Active'), ('E2', 'Active')", "INSERT INTO Budget (BudgetID, EmployeeID) VALUES ('BU1', 'E1')")
        ChangeClientID("C1", "C2")
        ChangeClientID("A:1", "B:1", 1)
        ChangeClientID("E1", "E2", 2)
        Assert.Equal("C1|A|A:1|E1", Scalar("SELECT (SELECT ClientID FROM Project) || '|' || (SELECT ActivityCode FROM Activity WHERE ActivityID = 'A:1') || '|' || (SELECT ActivityID FROM TimeEntry) || '|' || (SELECT EmployeeID FROM Budget)"))
    End Sub

    <Fact>
    Public Sub CopyToGivesTheTargetTheSourcesModuleAndReportRights()
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('FROMEMP', 6, '|1|0|1|0|'), ('TOEMP', 6, '|1|1|1|1|')")
        WebSuite.mdlGDataAccess.gf_ExecuteQuery(_cn, "INSERT INTO ReportControl (EmployeeID, ReportID) VALUES ('FROMEMP', 'R1'), ('FROMEMP', 'R2'), ('TOEMP', 'R9')")
        Dim page As WebSuite.CopyTo = NewPage(Of WebSuite.CopyTo)()
        SetControl(page, "txtCopyFrom", New Web.UI.WebControls.TextBox With {.Text = "FROMEMP"})
        SetControl(page, "txtCopyTo", New Web.UI.WebControls.TextBox With {.Text = "TOEMP"})
        page.GetType().GetMethod("lnkSave_Click1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(page, {Nothing, EventArgs.Empty})
        Assert.Equal("|1|0|1|0|", Scalar("SELECT Settings FROM SecurityTable WHERE EmployeeID = 'TOEMP' AND ModuleID = 6"))
        Assert.Equal("R1,R2", Scalar("SELECT group_concat(ReportID) FROM (SELECT ReportID FROM ReportControl WHERE EmployeeID = 'TOEMP' ORDER BY ReportID)"))
    End Sub

End Class
