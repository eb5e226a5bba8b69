' Projects, budgets, estimates and fee schedules (issue 14) through the running site: each page is
' opened where the program links to it, behind the login, and its jobs are posted back as a browser
' does. The rows this file makes have IDs that start with PST.
<Collection("Site")>
Public Class ProjectsSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        For Each lsTable As String In {"Project:ProjectID", "Client:ClientID", "FeeSchedule:FSID", "FeeScheduleDetail:FSID", "FeeScheduleExp:FSExpID",
                                       "FeeScheduleDetailExp:FSExpID", "Budget:BudgetID", "BudgetActivity:BudgetID", "TimeEntry:ProjectID",
                                       "TransactionTable:ProjectID", "Activity:ActivityID", "Expense:ExpID", "ProjectJournaltype:Description"}
            LoginSite.Execute("DELETE FROM " & lsTable.Split(":"c)(0) & " WHERE " & lsTable.Split(":"c)(1) & " LIKE 'PST%'")
        Next
        ' The client comes from the project screen's New Client window.
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectAddNewClient.aspx", mcSession)
        LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsPage, "lnkOk", mcSession, "txtCliID=PSTC1", "txtCliCom=PST Works")
        LoginSite.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('PSTDES', 'Design', -1, 0)")
        LoginSite.Execute("INSERT INTO Expense (ExpID, ExpDescription, IsInActive, Reimbursable) VALUES ('PSTMIL', 'Mileage', 0, 0)")
    End Sub

    ' A project made through the project screen (New): code and phase give its ID.
    Private Function NewProject(ByVal psCode As String, ByVal psName As String, ParamArray psMore As String()) As String
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectEdit.aspx", mcSession)
        ' Picking the client posts back and gives the project the client's manager (none here).
        lsPage = LoginSite.PostBack("Project/ProjectEdit.aspx", lsPage, "txtClientAjax", mcSession, "txtClientAjax=PSTC1", "txtCode=" & psCode, "txtPhase=01")
        Return LoginSite.PostBack("Project/ProjectEdit.aspx", lsPage, "lnkSave", mcSession,
            {"txtName=" & psName, "txtMangr=SUPERVISOR"}.Concat(psMore).ToArray())
    End Function

    Private Function Row(ByVal psSQL As String, ParamArray psValues As String()) As String
        Return LoginSite.Scalar(psSQL, psValues)
    End Function

    <Fact>
    Public Sub NewProjectsAreSavedAndTheirRowsOpenAndUpdate()
        NewProject("PST1", "First")
        NewProject("PST2", "Second", "cmbContractType=Fixed", "txtContractAmt=1500")
        Assert.Equal("First|PSTC1|SUPERVISOR|Active|Hourly|0", Row("SELECT ProjectName||'|'||ClientID||'|'||EmployeeID||'|'||ProjectStatus||'|'||ProjectConType||'|'||ProjectIsPhase FROM Project WHERE ProjectID='PST1:01'"))
        Assert.Equal("1500.0", Row("SELECT ''||ProjectConAmt FROM Project WHERE ProjectID='PST2:01'"))
        ' The list's row opens the project (ProjectEdit.aspx ended in a NullReferenceException).
        Dim lsUrl As String = "Project/ProjectEdit.aspx?RowIndexForSelection=1&ProjectID=PST1%3a01&CurrentPageNo=0&pRowindex=0&ProjectLevel=1"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Contains("value=""First""", lsPage)
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtName=First renamed", "txtCity=Boston")
        Assert.Equal("First renamed|Boston", Row("SELECT ProjectName||'|'||ProjectCity FROM Project WHERE ProjectID='PST1:01'"))
    End Sub

    <Fact>
    Public Sub AProjectWithoutAManagerOrWithAnIDInUseIsRefused()
        Assert.Contains("The following fields are required", NewProject("PST3", "No manager", "txtMangr="))
        NewProject("PST3", "Third")
        Assert.Contains("You have entered a duplicate", NewProject("PST3", "Again"))
        Assert.Contains("contract amount greater than zero", NewProject("PST4", "Fixed", "cmbContractType=Fixed", "txtContractAmt=0"))
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ProjectID LIKE 'PST3%' OR ProjectID LIKE 'PST4%'"))
    End Sub

    <Fact>
    Public Sub TheListFindsSortsAndDeletesProjects()
        NewProject("PST5", "Alpha job")
        NewProject("PST6", "Beta job")
        Dim lsPage As String = LoginSite.GetPage("Project/Project.aspx", mcSession)
        Assert.Contains(">PST5:01<", lsPage)
        Dim lsFound As String = LoginSite.PostBack("Project/Project.aspx", lsPage, "!cmdFind", mcSession, "txtFind=Beta job", "cmdFind.x=1", "cmdFind.y=1")
        Assert.Contains(">PST6:01<", lsFound)
        Assert.DoesNotContain(">PST5:01<", lsFound)
        ' Sorting by name (its header) twice puts the names in descending order.
        lsPage = LoginSite.PostBack("Project/Project.aspx", lsPage, "gridProject$ctl01$ctl01", mcSession)
        lsPage = LoginSite.PostBack("Project/Project.aspx", lsPage, "gridProject$ctl01$ctl01", mcSession)
        Assert.True(lsPage.IndexOf(">Beta job<") < lsPage.IndexOf(">Alpha job<"))
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PROJ_GRID_SORTFLD'")
        LoginSite.Execute("INSERT INTO TimeEntry (TEID, ProjectID, EmployeeID, TEHours) VALUES ('{00000000-0000-0000-0000-0000000014F1}', 'PST5:01', 'SUPERVISOR', 2)")
        Assert.Equal("0", DeleteFromList("PST6:01"))
        Dim lsRefused As String = DeleteFromList("PST5:01", True)
        Assert.Contains("Cannot Delete", lsRefused)
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ProjectID='PST5:01'"))
    End Sub

    ' Finds the project on the list and posts its row's delete link; returns the count left, or the page.
    Private Function DeleteFromList(ByVal psProjectID As String, Optional ByVal pbPage As Boolean = False) As String
        Dim lsPage As String = LoginSite.GetPage("Project/Project.aspx", mcSession)
        lsPage = LoginSite.PostBack("Project/Project.aspx", lsPage, "!cmdFind", mcSession, "txtFind=" & psProjectID, "cmdFind.x=1", "cmdFind.y=1")
        Dim lmRow As Match = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>" & Regex.Escape(psProjectID) & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline)
        Dim lsTarget As String = Regex.Match(lmRow.Value, "gridProject\$ctl\d+\$imgDeleteButton").Value
        Dim lsAfter As String = LoginSite.PostBack("Project/Project.aspx", lsPage, lsTarget, mcSession)
        Return If(pbPage, lsAfter, Row("SELECT COUNT(*) FROM Project WHERE ProjectID=@p0", psProjectID))
    End Function

    <Fact>
    Public Sub PhasesAreCreatedAndTheListExpandsThem()
        NewProject("PST7", "Phased")
        LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=PST7%3a01&ProjectLevel=1", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Project/frmProjectPhase.aspx", mcSession)
        ' A phase of a project that is not itself a phase shows the project's code; the new ID is "PST7:A".
        Assert.Contains("value=""PST7""", lsPage)
        Assert.Contains("Data Saved Sucessfully", LoginSite.PostBack("Project/frmProjectPhase.aspx", lsPage, "lnkSave", mcSession, "txtProjPhase=A", "txtContractAmt=500"))
        Assert.Contains("already in use", LoginSite.PostBack("Project/frmProjectPhase.aspx", lsPage, "lnkSave", mcSession, "txtProjPhase=A"))
        Assert.Contains("cannot be blank", LoginSite.PostBack("Project/frmProjectPhase.aspx", lsPage, "lnkSave", mcSession, "txtProjPhase="))
        Assert.Equal("PST7:A|-1|500.0", Row("SELECT ProjectID||'|'||ProjectIsPhase||'|'||ProjectConAmt FROM Project WHERE ParentProjectID='PST7:01'"))
        ' The list shows the latest projects first (no sort chosen), phases under their project.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PROJ_GRID_SORTFLD'")
        Dim lsList As String = LoginSite.GetPage("Project/Project.aspx", mcSession)
        Assert.DoesNotContain(">PST7:A<", lsList)
        ' The first postback after a save refreshes the list (NewPCloneID).
        lsList = LoginSite.PostBack("Project/Project.aspx", lsList, "-", mcSession)
        Dim lsRow As String = Regex.Match(lsList, "<tr[^>]*>(?:(?!</tr>).)*>PST7:01<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Dim lsImage As String = Regex.Match(lsRow, "gridProject\$ctl\d+\$ImageP").Value
        Assert.Contains(">PST7:A<", LoginSite.PostBack("Project/Project.aspx", lsList, "!" & lsImage, mcSession, lsImage & ".x=1", lsImage & ".y=1"))
    End Sub

    <Fact>
    Public Sub AProjectIsClonedWithItsPhases()
        NewProject("PST8", "To clone")
        LoginSite.Execute("INSERT INTO Project (ProjectID, ProjectName, ParentProjectID, ProjectIsPhase, ClientID, EmployeeID, ProjectStatus, ProjectPhase) VALUES ('PST8:B', 'Phase B', 'PST8:01', -1, 'PSTC1', 'SUPERVISOR', 'Active', 'B')")
        LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=PST8%3a01&ProjectLevel=1", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectClone.aspx", mcSession)
        LoginSite.PostBack("Project/ProjectClone.aspx", lsPage, "lnkSave", mcSession, "txtCloneCode=PST9", "txtClonePhase=01", "txtCloneDescrpt=Cloned")
        Assert.Equal("Cloned|PSTC1", Row("SELECT ProjectName||'|'||ClientID FROM Project WHERE ProjectID='PST9:01'"))
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ParentProjectID='PST9:01' AND ProjectIsPhase=-1"))
        Assert.Contains("Project code cannot be left blank", LoginSite.PostBack("Project/ProjectClone.aspx", lsPage, "lnkSave", mcSession, "txtCloneCode="))
    End Sub

    <Fact>
    Public Sub TheHistoryTotalsTheProjectsInvoices()
        NewProject("PSTH", "With invoices")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, InvoiceDate, TransactionInvNum, TransactionInvBillAmt, InvRetainerAmtApplied) VALUES " &
                          "('{00000000-0000-0000-0000-000000001401}', 'PSTH:01', 'PSTC1', '2026-01-05', 'PST1001', 250.5, 0), ('{00000000-0000-0000-0000-000000001402}', 'PSTH:01', 'PSTC1', '2026-02-05', 'PST1002', 100, 0)")
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectHistory.aspx?ProjectHistoryID=PSTH%3a01&ProjectName=With%20invoices", mcSession)
        Assert.Contains(">PST1001<", lsPage)
        Assert.Contains(">PST1002<", lsPage)
        Assert.Contains("Total: ", lsPage)
    End Sub

    <Fact>
    Public Sub TheBatchChangeSetsTheStatusOfTheChosenProjects()
        NewProject("PSTA", "Batch one")
        NewProject("PSTB", "Batch two")
        NewProject("PSTD", "Not chosen")
        LoginSite.GetPage("Project/Project.aspx", mcSession)
        Dim lsUrl As String = "Project/frmProjectChange.aspx?PIDs=" & Uri.EscapeDataString(ChrW(254) & "PSTA:01" & ChrW(254) & "PSTB:01")
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "chkProjStatus=on", "cmbProjStatus=Inactive", "chkMemo=on", "txtMemo=batch")
        Assert.Equal("Inactive|Inactive|Active", Row("SELECT group_concat(ProjectStatus, '|') FROM (SELECT ProjectStatus FROM Project WHERE ProjectID IN ('PSTA:01','PSTB:01','PSTD:01') ORDER BY ProjectID)"))
        Assert.Equal(" batch", Row("SELECT ProjectMemo FROM Project WHERE ProjectID='PSTA:01'"))
    End Sub

    <Fact>
    Public Sub TheProjectScreenAddsANewClient()
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectAddNewClient.aspx", mcSession)
        LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsPage, "lnkOk", mcSession, "txtCliID=PSTC2", "txtCliCom=Second Co", "txtMangr=SUPERVISOR")
        Assert.Equal("Second Co|SUPERVISOR|Active", Row("SELECT ClientCompany||'|'||EmployeeID||'|'||Status FROM Client WHERE ClientID='PSTC2'"))
        Assert.Contains("duplicate Client ID", LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsPage, "lnkOk", mcSession, "txtCliID=PSTC2"))
    End Sub

    <Fact>
    Public Sub ServiceFeeSchedulesAreMadeCopiedAndTheirRatesKept()
        Dim lsPage As String = LoginSite.GetPage("FeeSchedule/ServiceFeeSchedule.aspx", mcSession)
        lsPage = LoginSite.GetPage("FeeSchedule/AddNewSFS.aspx", mcSession)
        LoginSite.PostBack("FeeSchedule/AddNewSFS.aspx", lsPage, "lnkSave", mcSession, "txtSFSID=PSTFS1", "txtSFSDesc=Standard")
        Const lsUrl As String = "FeeSchedule/ServiceFeeSchedule.aspx?FSID=PSTFS1"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "SFSGrid\$ctl\d+\$lnkNew").Value, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "-", mcSession, "txtEmp=SUPERVISOR", "txtActivity=PSTDES")
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtNewBillRate=120", "txtNewCostRate=60.65")
        Assert.Equal("120.0|60.65", Row("SELECT FSBillRate||'|'||FSCostRate FROM FeeScheduleDetail WHERE FSID='PSTFS1'"))
        ' Selecting the row and changing its rate updates it.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "SFSGrid\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Select<)").Value, mcSession)
        LoginSite.PostBack(lsUrl, lsPage, "lnkUpdate", mcSession, "txtNewBillRate=130")
        Assert.Equal("130.0", Row("SELECT ''||FSBillRate FROM FeeScheduleDetail WHERE FSID='PSTFS1'"))
        lsPage = LoginSite.GetPage("FeeSchedule/AddNewSFS.aspx", mcSession)
        LoginSite.PostBack("FeeSchedule/AddNewSFS.aspx", lsPage, "lnkSave", mcSession, "txtSFSID=PSTFS2", "txtSFSDesc=Copy", "SFSBasedOn=on", "cboSchBasedOn=PSTFS1")
        Assert.Equal("130.0", Row("SELECT ''||FSBillRate FROM FeeScheduleDetail WHERE FSID='PSTFS2'"))
        Assert.Contains("duplicate SFS ID", LoginSite.PostBack("FeeSchedule/AddNewSFS.aspx", lsPage, "lnkSave", mcSession, "txtSFSID=PSTFS2"))
        ' The copy's row is deleted from its grid.
        lsPage = LoginSite.GetPage("FeeSchedule/ServiceFeeSchedule.aspx?FSID=PSTFS2", mcSession)
        LoginSite.PostBack("FeeSchedule/ServiceFeeSchedule.aspx?FSID=PSTFS2", lsPage, Regex.Match(lsPage, "SFSGrid\$ctl\d+\$imgDeleteButton").Value, mcSession)
        Assert.Equal("0", Row("SELECT COUNT(*) FROM FeeScheduleDetail WHERE FSID='PSTFS2'"))
    End Sub

    <Fact>
    Public Sub ExpenseFeeScheduleRowsAreAddedUpdatedAndDeleted()
        LoginSite.GetPage("FeeSchedule/ExpenseFeeSchedule.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("FeeSchedule/AddNewEFS.aspx", mcSession)
        LoginSite.PostBack("FeeSchedule/AddNewEFS.aspx", lsPage, "lnk_Nsave", mcSession, "txtNewScheduleID=PSTEFS1", "txtNewScheduleDesc=Travel")
        Const lsUrl As String = "FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID=PSTEFS1"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        For Each lsCost As String In {"0.65", "100"}
            lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$lnkNew").Value, mcSession)
            lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmp=SUPERVISOR", "txtExp=PSTMIL", "txtMarkup=10", "txtcost=" & lsCost, "txtTax1=0", "txtTax2=0", "txtTax3=0")
        Next
        Assert.Equal("0.65|0.715", Row("SELECT ExpCost||'|'||round(Amount, 4) FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS1' AND PriorityNumber=1"))
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$lnkSelect").Value, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkUpdate", mcSession, "txtMarkup=20")
        Assert.Equal("20.0", Row("SELECT ''||FSExpMarkup FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS1' AND PriorityNumber=1"))
        LoginSite.PostBack(lsUrl, lsPage, Regex.Matches(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$imgDeleteButton")(1).Value, mcSession)
        Assert.Equal("1", Row("SELECT COUNT(*) FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS1'"))
    End Sub

    <Fact>
    Public Sub AScheduleIsAssignedToTheTickedProjectsAndTakenFromTheUnticked()
        NewProject("PSTE", "Assign one")
        NewProject("PSTF", "Assign two")
        LoginSite.Execute("INSERT INTO FeeSchedule (FSID, FSName, Status) VALUES ('PSTFS9', 'Assigned', 'Active')")
        Const lsUrl As String = "Project/Assign.aspx?VWBY=SFS&SchdlID=PSTFS9"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "ddRows", mcSession, "ddRows=100")
        Dim lsFields As String() = {"PSTE:01", "PSTF:01"}.Select(Function(p) BoxOf(lsPage, p) & "=on").ToArray()
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSaveFS", mcSession, lsFields)
        Assert.Equal("PSTFS9|PSTFS9", Row("SELECT group_concat(FSID, '|') FROM (SELECT FSID FROM Project WHERE ProjectID IN ('PSTE:01','PSTF:01') ORDER BY ProjectID)"))
        ' The user unticks the first project's box.
        Dim lsBox As String = BoxOf(lsPage, "PSTE:01")
        lsPage = Regex.Replace(lsPage, "(name=""" & Regex.Escape(lsBox) & """[^>]*?) checked=""checked""", "$1")
        LoginSite.PostBack(lsUrl, lsPage, "lnkSaveFS", mcSession)
        Assert.Equal("|PSTFS9", Row("SELECT group_concat(IFNULL(FSID, ''), '|') FROM (SELECT FSID FROM Project WHERE ProjectID IN ('PSTE:01','PSTF:01') ORDER BY ProjectID)"))
    End Sub

    ' The name of the Assign box in the project's grid row.
    Private Shared Function BoxOf(ByVal psPage As String, ByVal psProjectID As String) As String
        Dim lsRow As String = Regex.Match(psPage, "<tr[^>]*>(?:(?!</tr>).)*>" & Regex.Escape(psProjectID) & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(lsRow, "gridAssignFS\$ctl\d+\$ChkAsn").Value
    End Function

    <Fact>
    Public Sub BudgetsAreMadeCopiedAndTheirLinesSavedUpdatedAndDeleted()
        LoginSite.GetPage("Budget/Budget.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Budget/NewBudget.aspx?CreatedBy=Budget", mcSession)
        LoginSite.PostBack("Budget/NewBudget.aspx?CreatedBy=Budget", lsPage, "lnkNewOk", mcSession, "txtNewID=PSTB1", "txtNewDesc=Phase one")
        lsPage = LoginSite.GetPage("Budget/Budget.aspx", mcSession)
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "ddBudgetId", mcSession, "ddBudgetId=PSTB1")
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$lnkAddNewAct").Value, mcSession)
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "-", mcSession, "txtEmp=SUPERVISOR", "txtact=PSTDES")
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "lnkSave", mcSession, "txtHrs=10", "txtRate=120", "TxtCostRate=60")
        Assert.Equal("SUPERVISOR|PSTDES|10.0|120.0", Row("SELECT EmployeeID||'|'||ActivityID||'|'||BAHours||'|'||BARate FROM BudgetActivity WHERE BudgetID='PSTB1'"))
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$imgEditSrvc").Value, mcSession)
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "lnkUpdate", mcSession, "txtHrs=12")
        Assert.Equal("12.0", Row("SELECT ''||BAHours FROM BudgetActivity WHERE BudgetID='PSTB1'"))
        ' A new budget based on this one copies its lines.
        lsPage = LoginSite.GetPage("Budget/NewBudget.aspx?CreatedBy=Budget", mcSession)
        LoginSite.PostBack("Budget/NewBudget.aspx?CreatedBy=Budget", lsPage, "lnkNewOk", mcSession, "txtNewID=PSTB2", "txtNewDesc=Copy", "chkBasedOn=on", "ddBudgetBased=PSTB1")
        Assert.Equal("12.0", Row("SELECT ''||BAHours FROM BudgetActivity WHERE BudgetID='PSTB2'"))
        Assert.Contains("duplicate", LoginSite.PostBack("Budget/NewBudget.aspx?CreatedBy=Budget", lsPage, "lnkNewOk", mcSession, "txtNewID=PSTB2"))
        ' The budget page then shows the new budget, whose line is deleted from its grid.
        lsPage = LoginSite.GetPage("Budget/Budget.aspx", mcSession)
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "-", mcSession)
        LoginSite.PostBack("Budget/Budget.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$imgDeleteButtonSrvc").Value, mcSession)
        Assert.Equal("0|1", Row("SELECT SUM(BudgetID='PSTB2')||'|'||SUM(BudgetID='PSTB1') FROM BudgetActivity WHERE BudgetID LIKE 'PSTB%'"))
    End Sub

    <Fact>
    Public Sub AnEstimateBecomesABudget()
        LoginSite.GetPage("Estimate/Estimate.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Estimate/NewEstimate.aspx?CreatedBy=Estimate", mcSession)
        LoginSite.PostBack("Estimate/NewEstimate.aspx?CreatedBy=Estimate", lsPage, "lnkNewOk", mcSession, "txtID=PSTE1", "txtDesc=Estimate one")
        Assert.Equal("-1", Row("SELECT ''||IsEstimate FROM Budget WHERE BudgetID='PSTE1'"))
        lsPage = LoginSite.GetPage("Estimate/Estimate.aspx", mcSession)
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "ddEstimateId", mcSession, "ddEstimateId=PSTE1")
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$lnkAddNewAct").Value, mcSession)
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "-", mcSession, "txtact=PSTDES")
        LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "lnkSave", mcSession, "txtHrs=20", "txtRate=100")
        Const lsUrl As String = "Estimate/ConvertEstimateToBudget.aspx?Estimateid=PSTE1"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Contains("Data saved successfully", LoginSite.PostBack(lsUrl, lsPage, "lnkNewOk", mcSession, "txtBudgetID=PSTB3", "txtBudgetDesc=From estimate"))
        Assert.Equal("0|20.0|ALL", Row("SELECT IsEstimate||'|'||BAHours||'|'||EGID FROM Budget INNER JOIN BudgetActivity ON Budget.BudgetID=BudgetActivity.BudgetID WHERE Budget.BudgetID='PSTB3'"))
        Assert.Contains("already exists", LoginSite.PostBack(lsUrl, lsPage, "lnkNewOk", mcSession, "txtBudgetID=PSTB3"))
    End Sub

    <Fact>
    Public Sub JournalCategoriesAreAddedRenamedAndDeleted()
        LoginSite.Execute("INSERT OR IGNORE INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType) VALUES ('{00000000-0000-0000-0000-0000000014A9}', 1, 'PST system type', 0, -1)")
        Const lsUrl As String = "Project/ProjectJournalCategory.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Dim lsFooter As String = Regex.Match(lsPage, "(gridJournalCategory\$ctl\d+\$)txtNewDescription").Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsFooter & "lnkInsert", mcSession, lsFooter & "txtNewDescription=PST site visit")
        Assert.Equal("1", Row("SELECT COUNT(*) FROM ProjectJournaltype WHERE Description='PST site visit'"))
        Dim lsRow As String = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>PST site visit<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Dim lsItem As String = Regex.Match(lsRow, "gridJournalCategory\$ctl\d+\$").Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsItem & "ctl00", mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsItem & "ctl00", mcSession, lsItem & "txtEditDescription=PST site meeting")
        Assert.Equal("1", Row("SELECT COUNT(*) FROM ProjectJournaltype WHERE Description='PST site meeting'"))
        lsRow = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>PST site meeting<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsRow, "gridJournalCategory\$ctl\d+\$imgDeleteButton").Value, mcSession)
        Assert.Equal("0", Row("SELECT COUNT(*) FROM ProjectJournaltype WHERE Description LIKE 'PST site%'"))
    End Sub

End Class
