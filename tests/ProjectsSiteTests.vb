' Projects, budgets, estimates and fee schedules through the running site: each page is
' opened where the program links to it, behind the login, and its jobs are posted back as a browser
' does. The rows this file makes have IDs that start with PST.
<Collection("Site")>
Public Class ProjectsSiteTests

    ''' <summary>
    ''' The shared site fixture handed in by the "Site" collection; every page request and every
    ''' direct SQL statement in this class goes through it.
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite
    ''' <summary>
    ''' Cookie container holding the supervisor's login, made once per test and passed to each
    ''' GetPage and PostBack, so all the steps of one test run in the same signed-in session and see
    ''' whatever that session remembers between pages.
    ''' </summary>
    Private ReadOnly mcSession As System.Net.CookieContainer

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor logs in again and clears and
    ''' reseeds the PST rows before each test runs; the class has no Dispose, so the last test's
    ''' rows stay until the next constructor clears them.
    ''' </summary>
    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
        ' Each entry is "table:column"; the rows whose column starts with PST are deleted, so the
        ' plain INSERTs below and in the tests meet no leftover keys. BudgetExpense and
        ' ActivityGroupDetail are not in the list, which is why the budget-control test writes to
        ' them with INSERT OR REPLACE.
        For Each lsTable As String In {"Project:ProjectID", "Client:ClientID", "FeeSchedule:FSID", "FeeScheduleDetail:FSID", "FeeScheduleExp:FSExpID",
                                       "FeeScheduleDetailExp:FSExpID", "Budget:BudgetID", "BudgetActivity:BudgetID", "TimeEntry:ProjectID",
                                       "TransactionTable:ProjectID", "Activity:ActivityID", "Expense:ExpID", "ProjectJournaltype:Description",
                                       "Employee:EmployeeID", "ProjectControl:ProjectID", "EmployeeControl:EmployeeID", "EmployeeProjectData:ProjectID",
                                       "SecurityTable:EmployeeID", "ProjectGroupDetail:PGID", "ProjectGroup:PGID"}
            ' Split(":"c)(0) gives the table and (1) the key column. For example,
            ' "ProjectJournaltype:Description" removes the categories whose description starts
            ' with PST, and "Project:ProjectID" also catches the PSTO'Brien clone, since that ID
            ' begins with PST too.
            LoginSite.Execute("DELETE FROM " & lsTable.Split(":"c)(0) & " WHERE " & lsTable.Split(":"c)(1) & " LIKE 'PST%'")
        Next
        ' The client comes from the project screen's New Client window.
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectAddNewClient.aspx", mcSession)
        ' The client is saved by posting the New Client window rather than by SQL. NewProject
        ' later picks PSTC1 by that ID, so every project made here belongs to this client.
        LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsPage, "lnkOk", mcSession, "txtCliID=PSTC1", "txtCliCom=PST Works")
        ' One billable activity (-1) and one active expense, used as PSTDES and PSTMIL by the fee
        ' schedule, budget, estimate and control tests.
        LoginSite.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('PSTDES', 'Design', -1, 0)")
        LoginSite.Execute("INSERT INTO Expense (ExpID, ExpDescription, IsInActive, Reimbursable) VALUES ('PSTMIL', 'Mileage', 0, 0)")
        ' Two active employees; PSTE1 and PSTE2 fill the control, allocation, copy and reassign
        ' tests, and PSTE1 also stands as a budget's approver.
        LoginSite.Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpSalt) VALUES ('PSTE1', 'Ann', 'One', 'Active', 0, ''), ('PSTE2', 'Bob', 'Two', 'Active', 0, '')")
    End Sub

    ' A project made through the project screen (New): code and phase give its ID.
    Private Function NewProject(ByVal psCode As String, ByVal psName As String, ParamArray psMore As String()) As String
        ' Opening the edit page with no ProjectID gives an empty new-project form. The client
        ' postback then fills what depends on the client, and the save posts the name and manager.
        ' Since the phase is always 01, the ID comes out as code plus ":01", so "PST1" gives
        ' "PST1:01". The page returned after the save is what callers search for refusal messages.
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectEdit.aspx", mcSession)
        ' Picking the client posts back and gives the project the client's manager (none here).
        lsPage = LoginSite.PostBack("Project/ProjectEdit.aspx", lsPage, "txtClientAjax", mcSession, "txtClientAjax=PSTC1", "txtCode=" & psCode, "txtPhase=01")
        ' psMore is sent after the name and manager, so a caller can add contract fields or send
        ' its own txtMangr, as the refusal test does with an empty one.
        Return LoginSite.PostBack("Project/ProjectEdit.aspx", lsPage, "lnkSave", mcSession,
            {"txtName=" & psName, "txtMangr=SUPERVISOR"}.Concat(psMore).ToArray())
    End Function

    Private Function Row(ByVal psSQL As String, ParamArray psValues As String()) As String
        Return LoginSite.Scalar(psSQL, psValues)
    End Function

    ''' <summary>
    ''' Made with no contract fields, the project keeps the defaults checked below: Hourly, Active,
    ''' and ProjectIsPhase 0 because it is not a phase.
    ''' </summary>
    <Fact>
    Public Sub NewProjectsAreSavedAndTheirRowsOpenAndUpdate()
        NewProject("PST1", "First")
        NewProject("PST2", "Second", "cmbContractType=Fixed", "txtContractAmt=1500")
        Assert.Equal("First|PSTC1|SUPERVISOR|Active|Hourly|0", Row("SELECT ProjectName||'|'||ClientID||'|'||EmployeeID||'|'||ProjectStatus||'|'||ProjectConType||'|'||ProjectIsPhase FROM Project WHERE ProjectID='PST1:01'"))
        ' Concatenating with '' turns the number into text; SQLite writes a real 1500 as "1500.0",
        ' which is the string expected.
        Assert.Equal("1500.0", Row("SELECT ''||ProjectConAmt FROM Project WHERE ProjectID='PST2:01'"))
        ' The list's row opens the project (ProjectEdit.aspx ended in a NullReferenceException).
        Dim lsUrl As String = "Project/ProjectEdit.aspx?RowIndexForSelection=1&ProjectID=PST1%3a01&CurrentPageNo=0&pRowindex=0&ProjectLevel=1"
        ' The URL carries the list row's own parameters; %3a is the encoded colon of "PST1:01".
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Contains("value=""First""", lsPage)
        ' Only the changed fields are named; the other inputs come from the page just fetched, so
        ' the save must keep them and change only the name and city.
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtName=First renamed", "txtCity=Boston")
        Assert.Equal("First renamed|Boston", Row("SELECT ProjectName||'|'||ProjectCity FROM Project WHERE ProjectID='PST1:01'"))
    End Sub

    ' A new project's custom invoice number, left empty, starts from the company's last invoice
    ' number, the digits inside its braces (the save took the length from the closing brace's place,
    ' so "{1000}" gave "100").
    <Fact>
    Public Sub ACustomInvoiceNumberLeftEmptyTakesTheCompanysLastNumberWhole()
        ' The box is ticked and the number left empty, so the save has to fill InvNum itself.
        NewProject("PST11", "Own numbers", "chkCustInvoiceNo=on", "txtLastInvNo=")
        ' Takes the digits between the braces of the company's LastInvNum. For "{1000}", instr
        ' gives 1 for '{' and 6 for '}', so substr starts at 2 with length 6-1-1=4 and returns
        ' "1000".
        Dim lsLast As String = Row("SELECT substr(LastInvNum, instr(LastInvNum, '{') + 1, instr(LastInvNum, '}') - instr(LastInvNum, '{') - 1) FROM Miscellaneous")
        ' UseCustomInvNum is stored as -1 for the ticked box, and InvNum must equal the whole
        ' digit run worked out just above.
        Assert.Equal("-1|" & lsLast, Row("SELECT UseCustomInvNum||'|'||InvNum FROM Project WHERE ProjectID='PST11:01'"))
        ' Removes its own project at once; the constructor would also clear it before the next
        ' test.
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID='PST11:01'")
    End Sub

    ' The project's totals refreshed with the From date box cleared tell the error on the page (the
    ' date was read outside the totals' error handling, and the request ended in an error page).
    <Fact>
    Public Sub TheTotalsRefreshedWithoutAFromDateKeepThePage()
        NewProject("PST13", "Dates")
        Dim lsUrl As String = "Project/ProjectEdit.aspx?ProjectID=PST13%3a01&ProjectLevel=1"
        ' The refresh is posted with the From date emptied; the project's name still showing on
        ' the page proves the page came back rather than an error page.
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "lnkRefresh", mcSession, "txtFromDate=")
        Assert.Contains("value=""Dates""", lsPage)
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID='PST13:01'")
    End Sub

    <Fact>
    Public Sub AProjectWithoutAManagerOrWithAnIDInUseIsRefused()
        ' The four saves run in order. First, PST3 without a manager is refused. Then PST3 is
        ' saved. Next, a second PST3 is refused as a duplicate. Last, PST4, Fixed with a zero
        ' amount, is refused.
        Assert.Contains("The following fields are required", NewProject("PST3", "No manager", "txtMangr="))
        NewProject("PST3", "Third")
        Assert.Contains("You have entered a duplicate", NewProject("PST3", "Again"))
        Assert.Contains("contract amount greater than zero", NewProject("PST4", "Fixed", "cmbContractType=Fixed", "txtContractAmt=0"))
        ' Of all those attempts, only the second PST3 should exist, so the count of PST3 and PST4
        ' rows is 1.
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ProjectID LIKE 'PST3%' OR ProjectID LIKE 'PST4%'"))
    End Sub

    <Fact>
    Public Sub TheListFindsSortsAndDeletesProjects()
        NewProject("PST5", "Alpha job")
        NewProject("PST6", "Beta job")
        ' The list opens with the two new projects on its first page; this assumes the list's
        ' first page still reaches them.
        Dim lsPage As String = LoginSite.GetPage("Project/Project.aspx", mcSession)
        Assert.Contains(">PST5:01<", lsPage)
        ' Find is an image button: its click is posted with cmdFind.x and cmdFind.y as a browser
        ' sends them, and the leading "!" is the same form this file uses for every image-button
        ' click.
        Dim lsFound As String = LoginSite.PostBack("Project/Project.aspx", lsPage, "!cmdFind", mcSession, "txtFind=Beta job", "cmdFind.x=1", "cmdFind.y=1")
        Assert.Contains(">PST6:01<", lsFound)
        Assert.DoesNotContain(">PST5:01<", lsFound)
        ' Sorting by name (its header) twice puts the names in descending order.
        lsPage = LoginSite.PostBack("Project/Project.aspx", lsPage, "gridProject$ctl01$ctl01", mcSession)
        lsPage = LoginSite.PostBack("Project/Project.aspx", lsPage, "gridProject$ctl01$ctl01", mcSession)
        ' Each click on the name header posts back to the same sort control; after the second,
        ' Beta job must stand above Alpha job in the returned markup.
        Assert.True(lsPage.IndexOf(">Beta job<") < lsPage.IndexOf(">Alpha job<"))
        ' The list keeps the chosen sort per user in BQSTable; deleting that setting sends the
        ' other tests back to the list's default order.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PROJ_GRID_SORTFLD'")
        ' A time entry booked on PST5 gives it history, so its delete must be refused, while PST6,
        ' with none, is deleted.
        LoginSite.Execute("INSERT INTO TimeEntry (TEID, ProjectID, EmployeeID, TEHours) VALUES ('{00000000-0000-0000-0000-0000000014F1}', 'PST5:01', 'SUPERVISOR', 2)")
        Assert.Equal("0", DeleteFromList("PST6:01"))
        Dim lsRefused As String = DeleteFromList("PST5:01", True)
        Assert.Contains("Cannot Delete", lsRefused)
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ProjectID='PST5:01'"))
    End Sub

    ' Finds the project on the list and posts its row's delete link; returns the count left, or the page.
    Private Function DeleteFromList(ByVal psProjectID As String, Optional ByVal pbPage As Boolean = False) As String
        ' Searching first brings the wanted project onto the page, so its row and delete button
        ' can be found by ID.
        Dim lsPage As String = LoginSite.GetPage("Project/Project.aspx", mcSession)
        lsPage = LoginSite.PostBack("Project/Project.aspx", lsPage, "!cmdFind", mcSession, "txtFind=" & psProjectID, "cmdFind.x=1", "cmdFind.y=1")
        ' The pattern takes one <tr> whose cells hold exactly ">ID<". The (?:(?!</tr>).)* parts
        ' cannot cross a row's end, so the match stays inside that one row, and Singleline lets
        ' the dot cross line breaks inside it.
        Dim lmRow As Match = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>" & Regex.Escape(psProjectID) & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline)
        ' The delete image's control name inside that row, such as
        ' gridProject$ctl05$imgDeleteButton; posting it deletes that row's project.
        Dim lsTarget As String = Regex.Match(lmRow.Value, "gridProject\$ctl\d+\$imgDeleteButton").Value
        Dim lsAfter As String = LoginSite.PostBack("Project/Project.aspx", lsPage, lsTarget, mcSession)
        ' With pbPage the caller gets the page, to read a refusal; otherwise it gets the project's
        ' remaining row count, "0" after a delete that went through.
        Return If(pbPage, lsAfter, Row("SELECT COUNT(*) FROM Project WHERE ProjectID=@p0", psProjectID))
    End Function

    <Fact>
    Public Sub PhasesAreCreatedAndTheListExpandsThem()
        NewProject("PST7", "Phased")
        ' The project is opened first: the phase page is then fetched with no ID in its URL and
        ' still shows PST7, so it works from the project the session last opened.
        LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=PST7%3a01&ProjectLevel=1", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Project/frmProjectPhase.aspx", mcSession)
        ' A phase of a project that is not itself a phase shows the project's code; the new ID is "PST7:A".
        Assert.Contains("value=""PST7""", lsPage)
        ' The same form is posted three times. The first save creates phase A. The second, with A
        ' again, is refused as in use. The third, with an empty phase, is refused as blank.
        Assert.Contains("Data Saved Sucessfully", LoginSite.PostBack("Project/frmProjectPhase.aspx", lsPage, "lnkSave", mcSession, "txtProjPhase=A", "txtContractAmt=500"))
        Assert.Contains("already in use", LoginSite.PostBack("Project/frmProjectPhase.aspx", lsPage, "lnkSave", mcSession, "txtProjPhase=A"))
        Assert.Contains("cannot be blank", LoginSite.PostBack("Project/frmProjectPhase.aspx", lsPage, "lnkSave", mcSession, "txtProjPhase="))
        ' The one row under PST7:01 has the ID PST7:A, is flagged as a phase (-1) and has the
        ' contract amount 500.
        Assert.Equal("PST7:A|-1|500.0", Row("SELECT ProjectID||'|'||ProjectIsPhase||'|'||ProjectConAmt FROM Project WHERE ParentProjectID='PST7:01'"))
        ' The list shows the latest projects first (no sort chosen), phases under their project.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName = 'BQWS2015_SUPERVISOR_PROJ_GRID_SORTFLD'")
        Dim lsList As String = LoginSite.GetPage("Project/Project.aspx", mcSession)
        ' On the list's first load the phase is not shown; it appears only under its project once
        ' that row is expanded.
        Assert.DoesNotContain(">PST7:A<", lsList)
        ' The first postback after a save refreshes the list (NewPCloneID).
        lsList = LoginSite.PostBack("Project/Project.aspx", lsList, "-", mcSession)
        Dim lsRow As String = Regex.Match(lsList, "<tr[^>]*>(?:(?!</tr>).)*>PST7:01<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' The expand image of PST7:01's row, found inside that row only; clicking it, with the .x
        ' and .y coordinates, must show the phase PST7:A.
        Dim lsImage As String = Regex.Match(lsRow, "gridProject\$ctl\d+\$ImageP").Value
        Assert.Contains(">PST7:A<", LoginSite.PostBack("Project/Project.aspx", lsList, "!" & lsImage, mcSession, lsImage & ".x=1", lsImage & ".y=1"))
    End Sub

    <Fact>
    Public Sub AProjectIsClonedWithItsPhases()
        NewProject("PST8", "To clone")
        ' A phase is written straight into the table under PST8:01, so the clone has one phase to
        ' copy.
        LoginSite.Execute("INSERT INTO Project (ProjectID, ProjectName, ParentProjectID, ProjectIsPhase, ClientID, EmployeeID, ProjectStatus, ProjectPhase) VALUES ('PST8:B', 'Phase B', 'PST8:01', -1, 'PSTC1', 'SUPERVISOR', 'Active', 'B')")
        LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=PST8%3a01&ProjectLevel=1", mcSession)
        ' The clone window opens with no ID in its URL after the project screen opened PST8, and
        ' copies that project.
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectClone.aspx", mcSession)
        LoginSite.PostBack("Project/ProjectClone.aspx", lsPage, "lnkSave", mcSession, "txtCloneCode=PST9", "txtClonePhase=01", "txtCloneDescrpt=Cloned")
        ' The clone takes the new name from the description box but keeps the source's client.
        Assert.Equal("Cloned|PSTC1", Row("SELECT ProjectName||'|'||ClientID FROM Project WHERE ProjectID='PST9:01'"))
        ' Exactly one phase, flagged -1, must hang under the clone's main row, matching the single
        ' phase B of the source.
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ParentProjectID='PST9:01' AND ProjectIsPhase=-1"))
        ' The same clone form posted with an empty code must be refused, not saved.
        Assert.Contains("Project code cannot be left blank", LoginSite.PostBack("Project/ProjectClone.aspx", lsPage, "lnkSave", mcSession, "txtCloneCode="))
    End Sub

    ' A clone whose new code holds an apostrophe gets the source's phases too (the check for a
    ' free phase ID put the code unescaped into a filter, which threw and ended the clone).
    <Fact>
    Public Sub AProjectClonedToACodeWithAnApostropheGetsItsPhases()
        NewProject("PST12", "To clone")
        LoginSite.Execute("INSERT INTO Project (ProjectID, ProjectName, ParentProjectID, ProjectIsPhase, ClientID, EmployeeID, ProjectStatus, ProjectPhase) VALUES ('PST12:B', 'Phase B', 'PST12:01', -1, 'PSTC1', 'SUPERVISOR', 'Active', 'B')")
        LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=PST12%3a01&ProjectLevel=1", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectClone.aspx", mcSession)
        ' The code holds an apostrophe; in the checking SQL it is written doubled ('') as SQLite
        ' quotes need.
        LoginSite.PostBack("Project/ProjectClone.aspx", lsPage, "lnkSave", mcSession, "txtCloneCode=PSTO'Brien", "txtClonePhase=01")
        Assert.Equal("1", Row("SELECT COUNT(*) FROM Project WHERE ParentProjectID='PSTO''Brien:01' AND ProjectIsPhase=-1"))
        ' Both the source and the clone rows are removed here; the constructor's LIKE 'PST%' would
        ' also match PSTO'Brien.
        LoginSite.Execute("DELETE FROM Project WHERE ProjectID LIKE 'PST12%' OR ProjectID LIKE 'PSTO''Brien%'")
    End Sub

    <Fact>
    Public Sub TheHistoryTotalsTheProjectsInvoices()
        NewProject("PSTH", "With invoices")
        ' Two invoices on the project, of 250.5 and 100, dated in different months, so the history
        ' page must list both numbers and show a total line.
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
        ' The page takes the chosen project IDs in PIDs, each preceded by ChrW(254).
        ' Uri.EscapeDataString percent-encodes that character and the colons. PSTD is left out on
        ' purpose.
        Dim lsUrl As String = "Project/frmProjectChange.aspx?PIDs=" & Uri.EscapeDataString(ChrW(254) & "PSTA:01" & ChrW(254) & "PSTB:01")
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        ' Only the ticked items are changed: the status is set to Inactive and the memo gets
        ' "batch".
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "chkProjStatus=on", "cmbProjStatus=Inactive", "chkMemo=on", "txtMemo=batch")
        ' Ordered by ID as PSTA, PSTB, PSTD, so "Inactive|Inactive|Active" shows the two chosen
        ' projects changed and the third untouched.
        Assert.Equal("Inactive|Inactive|Active", Row("SELECT group_concat(ProjectStatus, '|') FROM (SELECT ProjectStatus FROM Project WHERE ProjectID IN ('PSTA:01','PSTB:01','PSTD:01') ORDER BY ProjectID)"))
        ' The expected memo starts with a space before "batch"; the comparison is exact, so that
        ' space is part of the rule tested.
        Assert.Equal(" batch", Row("SELECT ProjectMemo FROM Project WHERE ProjectID='PSTA:01'"))
    End Sub

    <Fact>
    Public Sub TheProjectScreenAddsANewClient()
        ' The New Client window is the same one the constructor uses; this time the manager is
        ' sent as well and then checked.
        Dim lsPage As String = LoginSite.GetPage("Project/ProjectAddNewClient.aspx", mcSession)
        LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsPage, "lnkOk", mcSession, "txtCliID=PSTC2", "txtCliCom=Second Co", "txtMangr=SUPERVISOR")
        Assert.Equal("Second Co|SUPERVISOR|Active", Row("SELECT ClientCompany||'|'||EmployeeID||'|'||Status FROM Client WHERE ClientID='PSTC2'"))
        ' The first page is posted again with the same ID, which must now be refused as a
        ' duplicate.
        Assert.Contains("duplicate Client ID", LoginSite.PostBack("Project/ProjectAddNewClient.aspx", lsPage, "lnkOk", mcSession, "txtCliID=PSTC2"))
    End Sub

    <Fact>
    Public Sub ServiceFeeSchedulesAreMadeCopiedAndTheirRatesKept()
        ' The schedule list is opened before its Add window, as the program's link leads there
        ' from it.
        Dim lsPage As String = LoginSite.GetPage("FeeSchedule/ServiceFeeSchedule.aspx", mcSession)
        lsPage = LoginSite.GetPage("FeeSchedule/AddNewSFS.aspx", mcSession)
        LoginSite.PostBack("FeeSchedule/AddNewSFS.aspx", lsPage, "lnkSave", mcSession, "txtSFSID=PSTFS1", "txtSFSDesc=Standard")
        Const lsUrl As String = "FeeSchedule/ServiceFeeSchedule.aspx?FSID=PSTFS1"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        ' The grid's New link is found by its generated name, since the ctl number depends on the
        ' grid's rows.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "SFSGrid\$ctl\d+\$lnkNew").Value, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "-", mcSession, "txtEmp=SUPERVISOR", "txtActivity=PSTDES")
        ' The new row is saved with its rates; 60.65 must come back exactly as "60.65", and 120 as
        ' the real "120.0".
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtNewBillRate=120", "txtNewCostRate=60.65")
        Assert.Equal("120.0|60.65", Row("SELECT FSBillRate||'|'||FSCostRate FROM FeeScheduleDetail WHERE FSID='PSTFS1'"))
        ' Selecting the row and changing its rate updates it.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "SFSGrid\$ctl\d+\$ctl00(?=&#39;,&#39;&#39;\)"">Select<)").Value, mcSession)
        LoginSite.PostBack(lsUrl, lsPage, "lnkUpdate", mcSession, "txtNewBillRate=130")
        Assert.Equal("130.0", Row("SELECT ''||FSBillRate FROM FeeScheduleDetail WHERE FSID='PSTFS1'"))
        lsPage = LoginSite.GetPage("FeeSchedule/AddNewSFS.aspx", mcSession)
        ' The new schedule is based on PSTFS1, so its line must carry PSTFS1's current rate of
        ' 130, not the first 120.
        LoginSite.PostBack("FeeSchedule/AddNewSFS.aspx", lsPage, "lnkSave", mcSession, "txtSFSID=PSTFS2", "txtSFSDesc=Copy", "SFSBasedOn=on", "cboSchBasedOn=PSTFS1")
        Assert.Equal("130.0", Row("SELECT ''||FSBillRate FROM FeeScheduleDetail WHERE FSID='PSTFS2'"))
        Assert.Contains("duplicate SFS ID", LoginSite.PostBack("FeeSchedule/AddNewSFS.aspx", lsPage, "lnkSave", mcSession, "txtSFSID=PSTFS2"))
        ' The copy's row is deleted from its grid.
        lsPage = LoginSite.GetPage("FeeSchedule/ServiceFeeSchedule.aspx?FSID=PSTFS2", mcSession)
        ' The only delete button on PSTFS2's page belongs to its one copied row; PSTFS1's row is
        ' on another page and stays.
        LoginSite.PostBack("FeeSchedule/ServiceFeeSchedule.aspx?FSID=PSTFS2", lsPage, Regex.Match(lsPage, "SFSGrid\$ctl\d+\$imgDeleteButton").Value, mcSession)
        Assert.Equal("0", Row("SELECT COUNT(*) FROM FeeScheduleDetail WHERE FSID='PSTFS2'"))
    End Sub

    <Fact>
    Public Sub ExpenseFeeScheduleRowsAreAddedUpdatedAndDeleted()
        ' The schedule list is opened before the Add window, as elsewhere in this file.
        LoginSite.GetPage("FeeSchedule/ExpenseFeeSchedule.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("FeeSchedule/AddNewEFS.aspx", mcSession)
        LoginSite.PostBack("FeeSchedule/AddNewEFS.aspx", lsPage, "lnk_Nsave", mcSession, "txtNewScheduleID=PSTEFS1", "txtNewScheduleDesc=Travel")
        Const lsUrl As String = "FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID=PSTEFS1"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        ' Two rows with the same employee and expense but different costs. Each pass clicks New on
        ' the latest page and then saves that page.
        For Each lsCost As String In {"0.65", "100"}
            lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$lnkNew").Value, mcSession)
            lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmp=SUPERVISOR", "txtExp=PSTMIL", "txtMarkup=10", "txtcost=" & lsCost, "txtTax1=0", "txtTax2=0", "txtTax3=0")
        Next
        ' With a 10 percent markup, a cost of 0.65 gives 0.65 × 1.10 = 0.715. Rounding to 4 places
        ' drops floating-point noise before the text comparison, and PriorityNumber 1 is the first
        ' row saved.
        Assert.Equal("0.65|0.715", Row("SELECT ExpCost||'|'||round(Amount, 4) FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS1' AND PriorityNumber=1"))
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$lnkSelect").Value, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkUpdate", mcSession, "txtMarkup=20")
        Assert.Equal("20.0", Row("SELECT ''||FSExpMarkup FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS1' AND PriorityNumber=1"))
        ' Matches(…)(1) is the second row's delete button, so one row of the two is left.
        LoginSite.PostBack(lsUrl, lsPage, Regex.Matches(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$imgDeleteButton")(1).Value, mcSession)
        Assert.Equal("1", Row("SELECT COUNT(*) FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS1'"))
    End Sub

    ' After two clicks on the Cost header the grid shows the dearest row first: Delete on that row
    ' removes it, not the row that was first before the sort.
    <Fact>
    Public Sub TheExpenseFeeScheduleRowDeletedAfterASortIsTheOneShown()
        ' This uses its own schedule, so the sort and delete here touch no other test's rows.
        LoginSite.GetPage("FeeSchedule/ExpenseFeeSchedule.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("FeeSchedule/AddNewEFS.aspx", mcSession)
        LoginSite.PostBack("FeeSchedule/AddNewEFS.aspx", lsPage, "lnk_Nsave", mcSession, "txtNewScheduleID=PSTEFS2", "txtNewScheduleDesc=Sorted")
        Const lsUrl As String = "FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID=PSTEFS2"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        ' Rows of 0.65 and 100, saved in that order, so before any sort the cheap row stands
        ' first.
        For Each lsCost As String In {"0.65", "100"}
            lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$lnkNew").Value, mcSession)
            lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmp=SUPERVISOR", "txtExp=PSTMIL", "txtMarkup=10", "txtcost=" & lsCost, "txtTax1=0", "txtTax2=0", "txtTax3=0")
        Next
        For liClick As Integer = 1 To 2
            ' Finds the postback name of the link whose text is "Cost". The first click sorts the
            ' costs ascending and the second descending, so 100 stands first.
            lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "(grdExpenseFeeSchedule\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Cost<").Groups(1).Value, mcSession)
        Next
        ' The first delete button on the sorted page is on the 100 row, so that row is the one
        ' that must go.
        LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsPage, "grdExpenseFeeSchedule\$ctl\d+\$imgDeleteButton").Value, mcSession)
        ' The sort the grid saved for the user is taken back for the other cases.
        LoginSite.Execute("DELETE FROM BQSTable WHERE ParamName LIKE '%GRIDSORTFIELD_EFS'")
        ' Only the 0.65 row is left, proving the delete followed the displayed order.
        Assert.Equal("0.65", Row("SELECT group_concat(ExpCost, '|') FROM FeeScheduleDetailExp WHERE FSExpID='PSTEFS2'"))
    End Sub

    <Fact>
    Public Sub AScheduleIsAssignedToTheTickedProjectsAndTakenFromTheUnticked()
        NewProject("PSTE", "Assign one")
        NewProject("PSTF", "Assign two")
        LoginSite.Execute("INSERT INTO FeeSchedule (FSID, FSName, Status) VALUES ('PSTFS9', 'Assigned', 'Active')")
        Const lsUrl As String = "Project/Assign.aspx?VWBY=SFS&SchdlID=PSTFS9"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        ' 100 rows per page keep both new projects on the one page, so both boxes can be found.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "ddRows", mcSession, "ddRows=100")
        ' Each project's box is found by its ID and posted as "on"; projects not named are posted
        ' unticked.
        Dim lsFields As String() = {"PSTE:01", "PSTF:01"}.Select(Function(p) BoxOf(lsPage, p) & "=on").ToArray()
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSaveFS", mcSession, lsFields)
        ' Both projects now carry PSTFS9, read in ID order.
        Assert.Equal("PSTFS9|PSTFS9", Row("SELECT group_concat(FSID, '|') FROM (SELECT FSID FROM Project WHERE ProjectID IN ('PSTE:01','PSTF:01') ORDER BY ProjectID)"))
        ' The user unticks the first project's box.
        Dim lsBox As String = BoxOf(lsPage, "PSTE:01")
        ' Removes the checked attribute from that one box in the page's HTML. The lazy [^>]*?
        ' stays inside the input tag, and $1 keeps the rest of the tag, as Untick does.
        lsPage = Regex.Replace(lsPage, "(name=""" & Regex.Escape(lsBox) & """[^>]*?) checked=""checked""", "$1")
        ' No fields are added, so the post carries PSTF's box still ticked and PSTE's unticked, as
        ' the page now shows them.
        LoginSite.PostBack(lsUrl, lsPage, "lnkSaveFS", mcSession)
        ' IFNULL turns PSTE's emptied FSID into '', giving "|PSTFS9": the schedule was taken from
        ' the unticked project only.
        Assert.Equal("|PSTFS9", Row("SELECT group_concat(IFNULL(FSID, ''), '|') FROM (SELECT FSID FROM Project WHERE ProjectID IN ('PSTE:01','PSTF:01') ORDER BY ProjectID)"))
    End Sub

    ' The name of the Assign box in the project's grid row.
    Private Shared Function BoxOf(ByVal psPage As String, ByVal psProjectID As String) As String
        ' Same row pattern as in DeleteFromList: the box is looked up inside the row showing the
        ' project, since the ctl numbers follow the grid order.
        Dim lsRow As String = Regex.Match(psPage, "<tr[^>]*>(?:(?!</tr>).)*>" & Regex.Escape(psProjectID) & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(lsRow, "gridAssignFS\$ctl\d+\$ChkAsn").Value
    End Function

    <Fact>
    Public Sub BudgetsAreMadeCopiedAndTheirLinesSavedUpdatedAndDeleted()
        LoginSite.GetPage("Budget/Budget.aspx", mcSession)
        ' CreatedBy=Budget opens the new-budget window as the budget page does; the budget page is
        ' fetched first for the same reason.
        Dim lsPage As String = LoginSite.GetPage("Budget/NewBudget.aspx?CreatedBy=Budget", mcSession)
        LoginSite.PostBack("Budget/NewBudget.aspx?CreatedBy=Budget", lsPage, "lnkNewOk", mcSession, "txtNewID=PSTB1", "txtNewDesc=Phase one")
        lsPage = LoginSite.GetPage("Budget/Budget.aspx", mcSession)
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "ddBudgetId", mcSession, "ddBudgetId=PSTB1")
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$lnkAddNewAct").Value, mcSession)
        ' A form post naming no control, carrying the employee and activity for the new line
        ' before its hours and rates are saved.
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "-", mcSession, "txtEmp=SUPERVISOR", "txtact=PSTDES")
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "lnkSave", mcSession, "txtHrs=10", "txtRate=120", "TxtCostRate=60")
        ' The saved line must hold the chosen employee and activity, with 10 hours at 120 as
        ' reals.
        Assert.Equal("SUPERVISOR|PSTDES|10.0|120.0", Row("SELECT EmployeeID||'|'||ActivityID||'|'||BAHours||'|'||BARate FROM BudgetActivity WHERE BudgetID='PSTB1'"))
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$imgEditSrvc").Value, mcSession)
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "lnkUpdate", mcSession, "txtHrs=12")
        Assert.Equal("12.0", Row("SELECT ''||BAHours FROM BudgetActivity WHERE BudgetID='PSTB1'"))
        ' A new budget based on this one copies its lines.
        lsPage = LoginSite.GetPage("Budget/NewBudget.aspx?CreatedBy=Budget", mcSession)
        ' Based on PSTB1, so the copy's line must show PSTB1's updated 12 hours.
        LoginSite.PostBack("Budget/NewBudget.aspx?CreatedBy=Budget", lsPage, "lnkNewOk", mcSession, "txtNewID=PSTB2", "txtNewDesc=Copy", "chkBasedOn=on", "ddBudgetBased=PSTB1")
        Assert.Equal("12.0", Row("SELECT ''||BAHours FROM BudgetActivity WHERE BudgetID='PSTB2'"))
        Assert.Contains("duplicate", LoginSite.PostBack("Budget/NewBudget.aspx?CreatedBy=Budget", lsPage, "lnkNewOk", mcSession, "txtNewID=PSTB2"))
        ' The budget page then shows the new budget, whose line is deleted from its grid.
        lsPage = LoginSite.GetPage("Budget/Budget.aspx", mcSession)
        ' After the new budget is made, a first post on the budget page shows PSTB2, so the delete
        ' button found is on PSTB2's line.
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "-", mcSession)
        LoginSite.PostBack("Budget/Budget.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$imgDeleteButtonSrvc").Value, mcSession)
        ' SUM over the comparison counts the rows for each budget; "0|1" means PSTB2's line is
        ' gone and PSTB1's line is kept.
        Assert.Equal("0|1", Row("SELECT SUM(BudgetID='PSTB2')||'|'||SUM(BudgetID='PSTB1') FROM BudgetActivity WHERE BudgetID LIKE 'PSTB%'"))
    End Sub

    ''' <summary>A budget approved while its page stood open stays approved when that page's Submit
    ''' goes on to the submit window: the window takes where the budget stands from the budget.</summary>
    <Fact>
    Public Sub ABudgetApprovedMeanwhileStaysApprovedOnSubmit()
        ' The budget is written directly with no approval set.
        LoginSite.Execute("INSERT INTO Budget (BudgetID, BudgetGroupDesc, EmployeeID, Status, IsEstimate) VALUES ('PSTB4', 'Approved meanwhile', 'SUPERVISOR', 'Active', 0)")
        Dim lsPage As String = LoginSite.PostBack("Budget/Budget.aspx", LoginSite.GetPage("Budget/Budget.aspx", mcSession), "ddBudgetId", mcSession, "ddBudgetId=PSTB4")
        ' The approval is written while the page still holds the budget as it was when opened.
        LoginSite.Execute("UPDATE Budget SET ApprovalStatus = 2, SubmittedBy = 'SUPERVISOR', ApprovedBy = 'PSTE1' WHERE BudgetID = 'PSTB4'")
        lsPage = LoginSite.PostBack("Budget/Budget.aspx", lsPage, "lnkSubmit", mcSession)
        ' The submit window's address is read from the returned form's action. HtmlDecode turns
        ' &amp; back into &, and the address is taken relative to TimeExpense/.
        Dim lsSubmit As String = "TimeExpense/" & WebUtility.HtmlDecode(Regex.Match(lsPage, "action=""([^""]*)""").Groups(1).Value)
        LoginSite.PostBack(lsSubmit, lsPage, "lnkOK", mcSession, "grpSubmit=rbEmpManager")
        ' The approval written meanwhile must still stand after the submit: status 2, approved by
        ' PSTE1.
        Assert.Equal("2|PSTE1", Row("SELECT ApprovalStatus||'|'||ApprovedBy FROM Budget WHERE BudgetID='PSTB4'"))
    End Sub

    <Fact>
    Public Sub AnEstimateBecomesABudget()
        LoginSite.GetPage("Estimate/Estimate.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Estimate/NewEstimate.aspx?CreatedBy=Estimate", mcSession)
        LoginSite.PostBack("Estimate/NewEstimate.aspx?CreatedBy=Estimate", lsPage, "lnkNewOk", mcSession, "txtID=PSTE1", "txtDesc=Estimate one")
        ' A budget made from the estimate window is stored with IsEstimate -1.
        Assert.Equal("-1", Row("SELECT ''||IsEstimate FROM Budget WHERE BudgetID='PSTE1'"))
        lsPage = LoginSite.GetPage("Estimate/Estimate.aspx", mcSession)
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "ddEstimateId", mcSession, "ddEstimateId=PSTE1")
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$lnkAddNewAct").Value, mcSession)
        ' Only the activity is given here, with no employee, before the line is saved.
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "-", mcSession, "txtact=PSTDES")
        LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "lnkSave", mcSession, "txtHrs=20", "txtRate=100")
        Const lsUrl As String = "Estimate/ConvertEstimateToBudget.aspx?Estimateid=PSTE1"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        ' The estimate's line becomes the line of budget PSTB3.
        Assert.Contains("Data saved successfully", LoginSite.PostBack(lsUrl, lsPage, "lnkNewOk", mcSession, "txtBudgetID=PSTB3", "txtBudgetDesc=From estimate"))
        ' The join reads the new budget's header and line together: IsEstimate 0, the 20 hours
        ' carried over, and EGID stored as "ALL" on the line.
        Assert.Equal("0|20.0|ALL", Row("SELECT IsEstimate||'|'||BAHours||'|'||EGID FROM Budget INNER JOIN BudgetActivity ON Budget.BudgetID=BudgetActivity.BudgetID WHERE Budget.BudgetID='PSTB3'"))
        ' The same budget ID posted again must be refused as existing.
        Assert.Contains("already exists", LoginSite.PostBack(lsUrl, lsPage, "lnkNewOk", mcSession, "txtBudgetID=PSTB3"))
    End Sub

    ' A new estimate line saved before its activity is typed gets the message and stays open: the
    ' user types the activity and saves it.
    <Fact>
    Public Sub AnEstimateLineSavedWithoutItsActivityIsSavedOnTheRetry()
        LoginSite.GetPage("Estimate/Estimate.aspx", mcSession)
        Dim lsPage As String = LoginSite.GetPage("Estimate/NewEstimate.aspx?CreatedBy=Estimate", mcSession)
        LoginSite.PostBack("Estimate/NewEstimate.aspx?CreatedBy=Estimate", lsPage, "lnkNewOk", mcSession, "txtID=PSTE2", "txtDesc=Estimate two")
        lsPage = LoginSite.GetPage("Estimate/Estimate.aspx", mcSession)
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "ddEstimateId", mcSession, "ddEstimateId=PSTE2")
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, Regex.Match(lsPage, "gridService\$ctl\d+\$lnkAddNewAct").Value, mcSession)
        ' The save is posted before any activity is set, so it must come back with the
        ' required-value message.
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "lnkSave", mcSession, "txtHrs=20", "txtRate=100")
        Assert.Contains("You must enter a value for", lsPage)
        ' The page from the refused save is used again, showing that the line stayed open for the
        ' activity to be typed.
        lsPage = LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "-", mcSession, "txtact=PSTDES")
        LoginSite.PostBack("Estimate/Estimate.aspx", lsPage, "lnkSave", mcSession, "txtHrs=20", "txtRate=100")
        Assert.Equal("PSTDES|20.0", Row("SELECT ActivityID||'|'||BAHours FROM BudgetActivity WHERE BudgetID='PSTE2'"))
    End Sub

    <Fact>
    Public Sub JournalCategoriesAreAddedRenamedAndDeleted()
        ' A system category is present in the grid; INSERT OR IGNORE leaves it alone on reruns,
        ' and the steps below use only the "PST site" rows.
        LoginSite.Execute("INSERT OR IGNORE INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType) VALUES ('{00000000-0000-0000-0000-0000000014A9}', 1, 'PST system type', 0, -1)")
        Const lsUrl As String = "Project/ProjectJournalCategory.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        ' The footer's name prefix is taken from its new-description box, and that prefix then
        ' names the Insert link and the box's posted value.
        Dim lsFooter As String = Regex.Match(lsPage, "(gridJournalCategory\$ctl\d+\$)txtNewDescription").Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsFooter & "lnkInsert", mcSession, lsFooter & "txtNewDescription=PST site visit")
        Assert.Equal("1", Row("SELECT COUNT(*) FROM ProjectJournaltype WHERE Description='PST site visit'"))
        Dim lsRow As String = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>PST site visit<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' The row's control prefix; its ctl00 link is posted once to open the edit, then again
        ' with the edited description to save it.
        Dim lsItem As String = Regex.Match(lsRow, "gridJournalCategory\$ctl\d+\$").Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsItem & "ctl00", mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsItem & "ctl00", mcSession, lsItem & "txtEditDescription=PST site meeting")
        Assert.Equal("1", Row("SELECT COUNT(*) FROM ProjectJournaltype WHERE Description='PST site meeting'"))
        lsRow = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>PST site meeting<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' The delete button is looked up inside the renamed row, so only that category goes.
        LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsRow, "gridJournalCategory\$ctl\d+\$imgDeleteButton").Value, mcSession)
        Assert.Equal("0", Row("SELECT COUNT(*) FROM ProjectJournaltype WHERE Description LIKE 'PST site%'"))
    End Sub

    ' The check box named psBox in the row of psGrid that shows psItem.
    Private Shared Function RowBox(ByVal psPage As String, ByVal psGrid As String, ByVal psItem As String, ByVal psBox As String) As String
        ' The same one-row pattern used elsewhere. The box name is then searched only inside that
        ' row, as GridProjectControl$ctlNN$chkProjCtrl, so it belongs to the row of psItem.
        Dim lsRow As String = Regex.Match(psPage, "<tr[^>]*>(?:(?!</tr>).)*>" & Regex.Escape(psItem) & "<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(lsRow, psGrid & "\$ctl\d+\$" & psBox).Value
    End Function

    ' The page as the browser holds it once the user unticks the box psName.
    Private Shared Function Untick(ByVal psPage As String, ByVal psName As String) As String
        ' Deletes the checked attribute from the tag of psName, so a post of the returned page
        ' sends that box unticked and the other boxes as they were.
        Return Regex.Replace(psPage, "(name=""" & Regex.Escape(psName) & """[^>]*?) checked=""checked""", "$1")
    End Function

    ' The project control opened from the project screen, listing 500 rows.
    Private Function ProjectControl(ByVal psProjectID As String) As String
        ' The project screen is opened first, and the control page then opens on that project, as
        ' its pReturnFrom=pProject address suggests. Asking for 500 rows keeps every employee or
        ' activity on one page for RowBox.
        LoginSite.GetPage("Project/ProjectEdit.aspx?ProjectID=" & Uri.EscapeDataString(psProjectID) & "&ProjectLevel=1", mcSession)
        Dim lsPage As String = LoginSite.GetPage(PCUrl, mcSession)
        Return LoginSite.PostBack(PCUrl, lsPage, "ddRows", mcSession, "ddRows=500")
    End Function
    ''' <summary>
    ''' pPC shows the control by project, pEC by employee; both views use the same page.
    ''' </summary>
    Private Const PCUrl As String = "Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject"
    Private Const ECUrl As String = "Project/ProjectControl.aspx?pSViewBY=pEC"

    <Fact>
    Public Sub TheProjectControlAssignsEmployeesAndActivitiesToAProject()
        NewProject("PSTK", "Controlled")
        ' The page ended in an SQL error "near WHERE" (no list chosen, the group lookup had no SELECT).
        Dim lsPage As String = ProjectControl("PSTK:01")
        Assert.DoesNotContain("SQLite error", lsPage)
        ' The page opened from the project screen must show PSTK:01 as its project.
        Assert.Contains("value=""PSTK:01""", lsPage)
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "lnkSave", mcSession, RowBox(lsPage, "GridProjectControl", "PSTE1", "chkProjCtrl") & "=on",
                                    RowBox(lsPage, "GridProjectControl", "PSTE2", "chkProjCtrl") & "=on", RowBox(lsPage, "GridProjectControl", "PSTE2", "txtPCClassification") & "=Drafter")
        Assert.Contains("Data saved successfully", lsPage)
        ' ControlType 1 marks employee rows. IFNULL shows PSTE1's missing classification as empty,
        ' and the rows are ordered by ID before joining.
        Assert.Equal("PSTE1|1|;PSTE2|1|Drafter", Row("SELECT group_concat(ControlID||'|'||ControlType||'|'||IFNULL(Classification,''), ';') FROM (SELECT * FROM ProjectControl WHERE ProjectID='PSTK:01' ORDER BY ControlID)"))
        ' The first employee's box is unticked: that employee is taken off.
        LoginSite.PostBack(PCUrl, Untick(lsPage, RowBox(lsPage, "GridProjectControl", "PSTE1", "chkProjCtrl")), "lnkSave", mcSession)
        Assert.Equal("PSTE2", Row("SELECT group_concat(ControlID) FROM ProjectControl WHERE ProjectID='PSTK:01'"))
        ' The activities: the one assigned with control billable keeps Billable -1.
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "rbActivity", mcSession, "ShowWhat=rbActivity")
        LoginSite.PostBack(PCUrl, lsPage, "lnkSave", mcSession, RowBox(lsPage, "GridProjectControl", "PSTDES", "chkProjCtrl") & "=on", RowBox(lsPage, "GridProjectControl", "PSTDES", "chkCtrlBillable") & "=on")
        Assert.Equal("2|-1", Row("SELECT ControlType||'|'||Billable FROM ProjectControl WHERE ProjectID='PSTK:01' AND ControlID='PSTDES'"))
    End Sub

    <Fact>
    Public Sub TheProjectControlTakesTheEmployeesAndActivitiesOfTheProjectsBudget()
        NewProject("PSTQ", "Budgeted")
        ' The budget's three lines follow: an employee line, an expense line for an inactive
        ' employee, and a group line whose one activity is inactive. Only PSTE1 and PSTDES should
        ' be taken.
        LoginSite.Execute("INSERT INTO Budget (BudgetID, IsEstimate) VALUES ('PSTB9', 0)")
        LoginSite.Execute("INSERT INTO BudgetActivity (BAID, BudgetID, EmployeeID, ActivityID, BAHours) VALUES ('{00000000-0000-0000-0000-0000000014B9}', 'PSTB9', 'PSTE1', 'PSTDES', 5)")
        ' An expense line of the budget names an inactive employee, who is not taken.
        LoginSite.Execute("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpSalt) VALUES ('PSTE3', 'Cid', 'Gone', 'Inactive', 0, '')")
        ' OR REPLACE lets a rerun write the same BEID again, as this table is not cleared by the
        ' constructor.
        LoginSite.Execute("INSERT OR REPLACE INTO BudgetExpense (BEID, BudgetID, EmployeeID, ExpID, BEUnits) VALUES ('{00000000-0000-0000-0000-0000000014E9}', 'PSTB9', 'PSTE3', 'PSTMIL', 1)")
        ' A line of an activity group holding an inactive activity: that activity is not taken either.
        LoginSite.Execute("INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('PSTOLD', 'Old', -1, -1)")
        ' OR REPLACE for the same reason: ActivityGroupDetail is not in the constructor's list.
        LoginSite.Execute("INSERT OR REPLACE INTO ActivityGroupDetail (AGDetailID, AGID, ActivityID) VALUES ('PSTAGD1', 'PSTAG', 'PSTOLD')")
        LoginSite.Execute("INSERT INTO BudgetActivity (BAID, BudgetID, EmployeeID, AGID, BAHours) VALUES ('{00000000-0000-0000-0000-0000000014BA}', 'PSTB9', 'PSTE1', 'PSTAG', 2)")
        ' The budget is tied to the project, so "From budget" on its control page reads these
        ' lines.
        LoginSite.Execute("UPDATE Project SET BudgetID='PSTB9' WHERE ProjectID='PSTQ:01'")
        Dim lsPage As String = ProjectControl("PSTQ:01")
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "lnkFromBudget", mcSession)
        ' The employee comes in with ControlType 1 and Billable 0.
        Assert.Equal("PSTE1|1|0", Row("SELECT ControlID||'|'||ControlType||'|'||Billable FROM ProjectControl WHERE ProjectID='PSTQ:01'"))
        ' The joined list holds PSTE1 alone, so the inactive PSTE3 from the expense line was left
        ' out.
        Assert.Equal("PSTE1", Row("SELECT group_concat(ControlID) FROM ProjectControl WHERE ProjectID='PSTQ:01' AND ControlType=1"))
        ' The activity's billable flag (a Yes/No field, read as "True") ended in a conversion error.
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "rbActivity", mcSession, "ShowWhat=rbActivity")
        LoginSite.PostBack(PCUrl, lsPage, "lnkFromBudget", mcSession)
        ' The activity comes in with ControlType 2 and keeps its billable flag as -1.
        Assert.Equal("PSTDES|2|-1", Row("SELECT ControlID||'|'||ControlType||'|'||Billable FROM ProjectControl WHERE ProjectID='PSTQ:01' AND ControlType=2"))
        ' Only PSTDES is listed, so the inactive PSTOLD from the group line was not added.
        Assert.Equal("PSTDES", Row("SELECT group_concat(ControlID) FROM ProjectControl WHERE ProjectID='PSTQ:01' AND ControlType=2"))
    End Sub

    <Fact>
    Public Sub TheProjectControlWithoutAProjectAsksForOne()
        ' Opened directly, not from a project, so no project is set; the save with an empty
        ' project box must ask for one.
        Dim lsPage As String = LoginSite.GetPage(PCUrl, mcSession)
        Assert.Contains("Please select Project ID to save the data.", LoginSite.PostBack(PCUrl, lsPage, "lnkSave", mcSession, "txtProject="))
    End Sub

    <Fact>
    Public Sub TheEmployeeControlAssignsProjectsToAnEmployeeAndIsCopiedToAnother()
        NewProject("PSTL", "For Ann")
        Dim lsPage As String = LoginSite.GetPage(ECUrl, mcSession)
        ' In the employee view, txtProject holds the employee's ID; this post makes PSTE1 the
        ' employee being edited.
        lsPage = LoginSite.PostBack(ECUrl, lsPage, "txtProject", mcSession, "txtProject=PSTE1")
        lsPage = LoginSite.PostBack(ECUrl, lsPage, "ddRows", mcSession, "ddRows=500")
        ' hddnECMesage starts at 0: the save compared an empty value with 1 (FormatException).
        Assert.Contains("Data saved successfully", LoginSite.PostBack(ECUrl, lsPage, "lnkSave", mcSession, RowBox(lsPage, "GridProjectControl", "PSTL:01", "chkProjCtrl") & "=on"))
        ' EmployeeControl now links PSTE1 to the project with ControlType 1.
        Assert.Equal("PSTL:01|1", Row("SELECT ControlID||'|'||ControlType FROM EmployeeControl WHERE EmployeeID='PSTE1'"))
        ' Copy (the clone link's window): to one employee, the group box unticked.
        Const lsCopy As String = "Project/frmProjEmpCopyToDialog.aspx"
        lsPage = LoginSite.GetPage(lsCopy, mcSession)
        ' Posting the unticked group box switches the dialog's list to employees, where PSTE2 must
        ' appear.
        lsPage = LoginSite.PostBack(lsCopy, Untick(lsPage, "chkGroup"), "chkGroup", mcSession)
        Assert.Contains("value=""PSTE2""", lsPage)
        ' The copy goes to PSTE2, who must end up with the same project row.
        LoginSite.PostBack(lsCopy, lsPage, "lnkOk", mcSession, "ddProjectGroup=PSTE2")
        Assert.Equal("PSTL:01|1", Row("SELECT ControlID||'|'||ControlType FROM EmployeeControl WHERE EmployeeID='PSTE2'"))
    End Sub

    <Fact>
    Public Sub AProjectsControlIsCopiedToAProjectGroup()
        NewProject("PSTM", "Source")
        NewProject("PSTN", "Target")
        LoginSite.Execute("INSERT INTO ProjectGroup (PGID, PGName) VALUES ('PSTG', 'Targets')")
        LoginSite.Execute("INSERT INTO ProjectGroupDetail (PGID, ProjectID) VALUES ('PSTG', 'PSTN:01')")
        ' The source project is typed in the box (its change names the project the copy starts from).
        Dim lsPage As String = ProjectControl("PSTN:01")
        ' The source project is typed while the page stands on PSTN:01, so the copy later starts
        ' from PSTM:01.
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "txtProject", mcSession, "txtProject=PSTM:01")
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "rbActivity", mcSession, "ShowWhat=rbActivity")
        LoginSite.PostBack(PCUrl, lsPage, "lnkSave", mcSession, RowBox(lsPage, "GridProjectControl", "PSTDES", "chkProjCtrl") & "=on", RowBox(lsPage, "GridProjectControl", "PSTDES", "chkCtrlBillable") & "=on")
        Const lsCopy As String = "Project/frmProjEmpCopyToDialog.aspx"
        lsPage = LoginSite.GetPage(lsCopy, mcSession)
        ' An empty group is refused with the prompt.
        Assert.Contains("Please select Project/Group ID.", LoginSite.PostBack(lsCopy, lsPage, "lnkOk", mcSession, "ddProjectGroup="))
        ' The list value has the form "ID |. name", so it is posted whole, exactly as the list
        ' gives it.
        LoginSite.PostBack(lsCopy, lsPage, "lnkOk", mcSession, "ddProjectGroup=PSTG |. Targets")
        ' Billable was read back as True (a BOOLEAN column) and the copy ended in a conversion error.
        Assert.Equal("PSTDES|2|-1", Row("SELECT ControlID||'|'||ControlType||'|'||Billable FROM ProjectControl WHERE ProjectID='PSTN:01'"))
    End Sub

    ' A group that holds the source project as well: the copy goes to the other project only, and
    ' no control row is written for an empty project ID.
    <Fact>
    Public Sub ACopyToAGroupHoldingTheSourceSkipsTheSource()
        NewProject("PSTO", "Source")
        NewProject("PSTP", "Target")
        ' Rows with an empty project ID carry no PST prefix, so the constructor does not clear
        ' them; this delete brings their count to 0 before the copy.
        LoginSite.Execute("DELETE FROM ProjectControl WHERE IFNULL(ProjectID, '') = '' AND ControlID = 'PSTDES'")
        LoginSite.Execute("INSERT INTO ProjectGroup (PGID, PGName) VALUES ('PSTH', 'Both')")
        LoginSite.Execute("INSERT INTO ProjectGroupDetail (PGID, ProjectID) VALUES ('PSTH', 'PSTO:01'), ('PSTH', 'PSTP:01')")
        Dim lsPage As String = ProjectControl("PSTP:01")
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "txtProject", mcSession, "txtProject=PSTO:01")
        lsPage = LoginSite.PostBack(PCUrl, lsPage, "rbActivity", mcSession, "ShowWhat=rbActivity")
        LoginSite.PostBack(PCUrl, lsPage, "lnkSave", mcSession, RowBox(lsPage, "GridProjectControl", "PSTDES", "chkProjCtrl") & "=on")
        Const lsCopy As String = "Project/frmProjEmpCopyToDialog.aspx"
        ' The copy goes to the group that holds both the source and the target.
        LoginSite.PostBack(lsCopy, LoginSite.GetPage(lsCopy, mcSession), "lnkOk", mcSession, "ddProjectGroup=PSTH |. Both")
        ' The joined IDs must be exactly PSTO:01 and PSTP:01, one row each, and the count of
        ' empty-ID rows appended must stay 0.
        Assert.Equal("PSTO:01|PSTP:01|0", Row("SELECT group_concat(ProjectID, '|') || '|' || (SELECT COUNT(*) FROM ProjectControl WHERE IFNULL(ProjectID, '') = '' AND ControlID = 'PSTDES') FROM (SELECT ProjectID FROM ProjectControl WHERE ControlID = 'PSTDES' AND ProjectID LIKE 'PST%' ORDER BY ProjectID)"))
    End Sub

    <Fact>
    Public Sub TheScreensThatSkipAnEmployeesControlAreSaved()
        ' Settings are "1|" repeated: 24 items for module 8 and 16 for module 16. Item n, counted
        ' from 0, starts at position 2n+1, so item 22 is at 45 and item 14 at 29.
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (8, 'PSTE1', '" & String.Concat(Enumerable.Repeat("1|", 24)) & "'), (16, 'PSTE1', '" & String.Concat(Enumerable.Repeat("1|", 16)) & "')")
        Dim lsPage As String = LoginSite.GetPage(ECUrl, mcSession)
        ' Choosing the employee on the employee view sets the person that the skip page saves for.
        LoginSite.PostBack(ECUrl, lsPage, "txtProject", mcSession, "txtProject=PSTE1")
        Const lsUrl As String = "Project/frmSkipEmployeeControlFor.aspx"
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Contains("Data saved successfully.", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "chkTimeEntryScreen=on", "chkProjectScreen=on"))
        ' The ticked screen's "Disable Employee Control" item (time entry 22, project 14) holds 0.
        Assert.Equal("0|0", Row("SELECT group_concat(substr(Settings, CASE ModuleID WHEN 8 THEN 45 ELSE 29 END, 1), '|') FROM (SELECT * FROM SecurityTable WHERE EmployeeID='PSTE1' ORDER BY ModuleID)"))
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        ' The page reopened shows the saved tick again.
        Assert.Matches("name=""chkProjectScreen"" checked", lsPage)
        LoginSite.PostBack(lsUrl, Untick(lsPage, "chkProjectScreen"), "lnkSave", mcSession)
        ' Unticked and saved, the project item goes back to "1".
        Assert.Equal("1", Row("SELECT substr(Settings, 29, 1) FROM SecurityTable WHERE EmployeeID='PSTE1' AND ModuleID=16"))
    End Sub

    <Fact>
    Public Sub HoursAreAllocatedToEmployeesThenUpdatedAndDeleted()
        NewProject("PSTP", "Allocated")
        Const lsUrl As String = "Project/AllocateHrsUnits.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "txtProject", mcSession, "txtProject=PSTP:01")
        ' Dates are posted month/day/year; a start of 12/05 after an end of 12/01 is refused.
        Assert.Contains("cannot be after End Date", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmployee=PSTE1", "txtActivity=PSTDES", "txtControlUnits=10", "txtStartDate=12/05/2026", "txtEndDate=12/01/2026"))
        ' Day 32 does not exist, so the dates are refused as invalid.
        Assert.Contains("must be valid dates", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmployee=PSTE1", "txtActivity=PSTDES", "txtControlUnits=10", "txtStartDate=12/01/2026", "txtEndDate=12/32/2026"))
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmployee=PSTE1", "txtActivity=PSTDES", "txtControlUnits=10", "txtStartDate=12/01/2026", "txtEndDate=12/10/2026")
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "txtEmployee=PSTE2", "txtActivity=PSTDES", "txtControlUnits=4", "txtStartDate=12/02/2026", "txtEndDate=12/03/2026")
        ' Ordered by employee: 10 units from 12/01 for PSTE1 and 4 from 12/02 for PSTE2, the dates
        ' stored with a midnight time.
        Assert.Equal("PSTE1|10.0|2026-12-01 00:00:00;PSTE2|4.0|2026-12-02 00:00:00", Row("SELECT group_concat(EmployeeID||'|'||Units||'|'||StartDate, ';') FROM (SELECT * FROM EmployeeProjectData WHERE ProjectID='PSTP:01' ORDER BY EmployeeID)"))
        ' The row's Select opens it; Update changed nothing (the row was looked up by the bare LineID).
        Dim lsRow As String = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>PSTE1<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' The row's first control, ctl00, is its Select link; the page must then show its 10
        ' units.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsRow, "gridEmpControlData\$ctl\d+\$ctl00").Value, mcSession)
        Assert.Contains("value=""10""", lsPage)
        ' Only PSTE1's row must change, to 12.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkUpdate", mcSession, "txtControlUnits=12")
        Assert.Equal("12.0", Row("SELECT ''||Units FROM EmployeeProjectData WHERE ProjectID='PSTP:01' AND EmployeeID='PSTE1'"))
        lsRow = Regex.Match(lsPage, "<tr[^>]*>(?:(?!</tr>).)*>PSTE2<(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, Regex.Match(lsRow, "gridEmpControlData\$ctl\d+\$ctl00").Value, mcSession)
        ' Delete removes the selected PSTE2 row, leaving PSTE1 only.
        LoginSite.PostBack(lsUrl, lsPage, "lnkDelete", mcSession)
        Assert.Equal("PSTE1", Row("SELECT group_concat(EmployeeID) FROM EmployeeProjectData WHERE ProjectID='PSTP:01'"))
    End Sub

    <Fact>
    Public Sub AnEmployeesControlAndAllocationsAreReassignedToAnother()
        NewProject("PSTR", "Reassigned")
        ' PSTE1 stands in all three places: employee control, project control and allocation, for
        ' the same project.
        LoginSite.Execute("INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID, Billable) VALUES ('{00000000-0000-0000-0000-0000000014C1}', 'PSTE1', 1, 'PSTR:01', 0)")
        LoginSite.Execute("INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID, Billable) VALUES ('{00000000-0000-0000-0000-0000000014C2}', 'PSTR:01', 1, 'PSTE1', 0)")
        LoginSite.Execute("INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, ID, IsEmployeeGroup, Units) VALUES ('{00000000-0000-0000-0000-0000000014C3}', 'PSTE1', 'PSTR:01', 'PSTDES', 0, 3)")
        ' The project control's Re-Assign button redirects to Project/Re-AssignEmployee.aspx.
        Dim lsPage As String = LoginSite.GetPage(ECUrl, mcSession)
        ' The employee view's Re-Assign button lands on the reassign page, whose employee list
        ' shows on the returned page.
        lsPage = LoginSite.PostBack(ECUrl, lsPage, "EmployeeReAssign", mcSession)
        Const lsUrl As String = "Project/Re-AssignEmployee.aspx?pectrl=True"
        Assert.Contains("name=""cmbReassignWith""", lsPage)
        ' Reassigning an employee to himself is refused.
        Assert.Contains("cannot be same", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "cmbEmpToReassign=PSTE1", "cmbReassignWith=PSTE1"))
        Assert.Contains("Re-Assigned Successfully", LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, "cmbEmpToReassign=PSTE1", "cmbReassignWith=PSTE2"))
        ' Each subquery reads one of the three rows; all three now name PSTE2.
        Assert.Equal("PSTE2|PSTE2|PSTE2", Row("SELECT (SELECT EmployeeID FROM EmployeeControl WHERE ControlID='PSTR:01')||'|'||(SELECT ControlID FROM ProjectControl WHERE ProjectID='PSTR:01')||'|'||(SELECT EmployeeID FROM EmployeeProjectData WHERE ProjectID='PSTR:01')"))
    End Sub

End Class
