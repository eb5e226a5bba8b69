' The list tables that the time and expense pages keep in Session (AJAXEngine.GetDataTables), the
' expense entry (BQExpenseLog.ExpenseEntry), mdlGProc's linked-file count and ID check and
' mdlGDataAccess's delete, on a company database made from WebSuite's schema and opened through
' the settings file.
Public Class EnginesTests
    Inherits CompanySession

    Public Sub New()
        MyBase.New()
        Session("gs_UserID") = "ANN"
        WebSuite.mdlGProc.gs_DecimalPlacesForAmounts = 2
        Run("INSERT INTO Employee (EmployeeID, EmpLName, EmpFName, Status, IsSub, LoginID) VALUES ('ANN','Lee','Ann','Active',0,'ANN'), ('BOB','Roe','Bob','Active',0,'BOB'), ('OLD','Gone','Al','Inactive',0,'OLD'), ('VEN','Supply','Co','Active',-1,'VEN')",
            "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID, PreventTEEL) VALUES ('P1','Office','Active','ANN',0), ('P2','Old job','Inactive','ANN',0), ('P3','Bridge','Active','BOB',0)",
            "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('DES','Design',-1,0), ('ADM','Admin',0,0), ('OLD','Retired',-1,-1)",
            "INSERT INTO Expense (ExpID, ExpDescription, ExpBillable, ExpCost, ExpMarkup, Reimbursable, IsInActive, Exp_Memo) VALUES ('MIL','Mileage',-1,0.5,10,-1,0,'Trip')")
    End Sub

    Private Shared Function IDs(ByVal dt As DataTable) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))).ToArray()
    End Function

    Private Function NewLists() As WebSuite.AJAXEngine.GetDataTables
        Dim obj As New WebSuite.AJAXEngine.GetDataTables(_cn, WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        obj.CurrentUserLoggedIn = "ANN"
        obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        obj.MaximumRecords = 1000
        Return obj
    End Function

    ' The time card's project list holds the active projects; the check-box form (False) lists all.
    <Fact>
    Public Sub ProjectListKeepsTheActiveProjects()
        Dim obj = NewLists()
        Assert.Equal({"P1 |. Office", "P3 |. Bridge"}, IDs(obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)))
        Assert.Equal({"P1 |. Office", "P2 |. Old job", "P3 |. Bridge"}, IDs(obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, False, WebSuite.BQENUMS.BQWS_CallingPage.None, "", 999)))
    End Sub

    ' The engines split an activity on " |. " and read "NB" in the third field; employee control keeps the user's own.
    <Fact>
    Public Sub ActivityListMarksNonBillableAndFollowsEmployeeControl()
        Dim obj = NewLists()
        Assert.Equal({"ADM |. Admin |. NB", "DES |. Design |. B"}, IDs(obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)))
        Run("INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlID, ControlType) VALUES ('{11111111-1111-1111-1111-111111111111}','ANN','DES',2)")
        obj.SkipEmployeeControl = False
        Assert.Equal({"DES |. Design |. B"}, IDs(obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)))
    End Sub

    ' Without the right to others' entries the employee list is the user and, with the manager right, his staff.
    <Fact>
    Public Sub EmployeeListFollowsTheReadOthersRights()
        Run("UPDATE Employee SET EmpManager='ANN' WHERE EmployeeID='BOB'")
        Dim obj = NewLists()
        obj.GetAllEmployeeData = False
        Assert.Equal({"ANN |. Lee |. Ann"}, IDs(obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)))
        obj.EmployeeManagerSecurity = True
        Assert.Equal({"ANN |. Lee |. Ann |. EMP", "BOB |. Roe |. Bob |. EMP"}, IDs(obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)))
    End Sub

    ' The simple expense grid saves an entry, and the update and delete pages find it by ELID.
    <Fact>
    Public Sub ExpenseEntryIsSavedReadUpdatedAndDeleted()
        Dim el As New WebSuite.BQExpenseLog.ExpenseEntry(_cn, WebSuite.BQExpenseLog.DataBaseType.MSAccess)
        el.ExpenseTable = WebSuite.mdlGDataAccess.gf_GetDataTable(_cn, "Select * FROM Expense WHERE ExpID='MIL'", 0, 10, 10, False)
        el.EmployeeTable = WebSuite.mdlGDataAccess.gf_GetDataTable(_cn, "Select * FROM Employee WHERE EmployeeID='ANN'", 0, 10, 10, False)
        el.ProjectTable = WebSuite.mdlGDataAccess.gf_GetDataTable(_cn, "Select * FROM Project WHERE ProjectID='P1'", 0, 10, 10, False)
        el.Units = 100
        el.ELCost = 0.5
        el.ELDate = "#3/2/2026#"
        el.Description = "Site visit"
        Assert.True(el.InsertExpenseLog(""), el.ErrorMessage)
        Assert.Equal("Data saved successfully.", el.ReturnMessage)
        Assert.Equal(55.0, el.ELChargrAmt)

        Dim back As New WebSuite.BQExpenseLog.ExpenseEntry(_cn, WebSuite.BQExpenseLog.DataBaseType.MSAccess)
        back.ELID = el.InsertedGUIDArray
        Assert.True(back.GetExpenseEntryDetails(""))
        Assert.Equal({"ANN", "P1", "MIL", "Site visit", "Trip", "N"}, {back.EmployeeID, back.ProjectID, back.ExpenseID, back.Description, back.Memo, back.ELBilled})
        Assert.Equal(New Date(2026, 3, 2), CDate(back.ELDate))
        Assert.Equal(100.0, back.Units)

        back.ELPosted = True
        back.ApprovedBy = "ANN"
        Assert.True(back.UpdateExpenseEntry(), back.ErrorMessage)
        Assert.Equal("-1|ANN", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT ELPosted & '|' & ApprovedBy FROM ExpenseLog", _cn))

        back.DeleteExpenseEntry(el.ELID)
        Assert.Equal("0", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ExpenseLog", _cn))
    End Sub

    ' A project that forbids entries keeps the expense out.
    <Fact>
    Public Sub ExpenseEntryOnABlockedProjectIsRefused()
        Run("UPDATE Project SET PreventTEEL=-1 WHERE ProjectID='P1'")
        Dim el As New WebSuite.BQExpenseLog.ExpenseEntry(_cn, WebSuite.BQExpenseLog.DataBaseType.MSAccess)
        el.ProjectTable = WebSuite.mdlGDataAccess.gf_GetDataTable(_cn, "Select * FROM Project WHERE ProjectID='P1'", 0, 10, 10, False)
        el.ELDate = "#3/2/2026#"
        Assert.False(el.InsertExpenseLog(""))
        Assert.Equal("0", WebSuite.mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ExpenseLog", _cn))
    End Sub

    ' The attachment link's tooltip of an expense entry counts its linked files.
    <Fact>
    Public Sub LinkedFilesAreCountedForTheRecord()
        Dim id As String = Guid.NewGuid().ToString()
        Dim n As Integer = -1
        Assert.Equal("No file attached to this record.", WebSuite.mdlGProc.gf_GetLinkFilesCount(1, id, n))
        Assert.Equal(0, n)
        Run("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL) VALUES ({guid {" & Guid.NewGuid().ToString() & "}}, {guid {" & id & "}}, 1, 'a.pdf')")
        Assert.Equal("1 file(s) attached to this record.", WebSuite.mdlGProc.gf_GetLinkFilesCount(1, id, n))
        Assert.Equal(1, n)
    End Sub

    ' A login name taken by another employee gets a number; the employee's own does not count.
    <Fact>
    Public Sub LoginIDIsMadeUnique()
        Assert.Equal("BOB1", WebSuite.mdlGProc.gf_ValidateID("Employee", "LoginID", 50, "BOB", _cn, True, "ANN"))
        Assert.Equal("BOB", WebSuite.mdlGProc.gf_ValidateID("Employee", "LoginID", 50, "BOB", _cn, True, "BOB"))
        Assert.Equal("AN1", WebSuite.mdlGProc.gf_ValidateID("Employee", "LoginID", 3, "ANNE", _cn, False, ""))
    End Sub

    ' A delete that the database refuses (a constraint, here a trigger) is a failure (1), not done (0).
    <Fact>
    Public Sub ARefusedDeleteIsReportedAsFailed()
        Call New OleDbCommand("CREATE TRIGGER KeepAnn BEFORE DELETE ON Employee WHEN old.EmployeeID = 'ANN' BEGIN SELECT RAISE(ABORT, 'in use'); END", _cn).ExecuteNonQuery()
        Assert.Equal(1S, WebSuite.mdlGDataAccess.gf_DeleteRecord("ANN", "EmployeeID", "Employee", "JET", _cn))
        Assert.Equal(0S, WebSuite.mdlGDataAccess.gf_DeleteRecord("OLD", "EmployeeID", "Employee", "JET", _cn))
        Assert.Equal("ANN", Scalar("SELECT group_concat(EmployeeID) FROM Employee WHERE EmployeeID IN ('ANN', 'OLD')"))
    End Sub

End Class
