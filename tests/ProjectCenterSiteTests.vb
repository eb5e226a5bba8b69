' Project Center, to-dos, workflow, messages and the main menu through the running site:
' each test opens a page where the program links to it, behind the login, and posts it back as a
' browser does. Rows of this file use IDs that start with PC15.
<Collection("Site")>
Public Class ProjectCenterSiteTests

    ''' <summary>
    ''' The fixture that every test reaches the site and its database through. It comes in through
    ''' the constructor for the "Site" collection, so all tests of that collection share one site
    ''' and one database, and rows written by one test are still there for the next.
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite

    ''' <summary>
    ''' Only stores the shared fixture. Because the database outlives each test, each test first
    ''' deletes or overwrites the rows it will check, rather than counting on an empty table.
    ''' </summary>
    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
    End Sub

    ' A session behind the login, on a company database that holds this file's client and two
    ' projects.
    Private Function fc_LoggedIn() As System.Net.CookieContainer
        ' Logs in as the supervisor before seeding and returns that login's cookies, so every page
        ' the caller opens runs as the supervisor.
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("supervisor", "supervisor")
        ' INSERT OR REPLACE makes the seed repeatable. Every test calls this, and each call
        ' rewrites the same client row instead of failing on its key.
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, ClientLName, ClientFName, Status) VALUES ('PC15TCLI', 'Center Test Works', 'Lane', 'Ada', 'Active')")
        ' Seeds three plain projects, PC15TP1 to PC15TP3, with no parent, not phases, and 10
        ' percent complete. Each ProjectName is "Center " plus its ID, which is what Find and the
        ' details check look for. REPLACE rewrites every listed column, so values a test changes,
        ' such as PercentComplete 45 or TEMemoRequired -1, go back to these values on the next
        ' call.
        For Each lsID As String In {"PC15TP1", "PC15TP2", "PC15TP3"}
            LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, EmployeeID, ProjectStatus, ParentProjectID, ProjectIsPhase, PercentComplete, NoTax, AutoApproveTE, ACRateSwitch, TEMemoRequired, ELMemoRequired, ProjectConType, ProjectConAmt, LastUpdated) " &
                              "VALUES (@p0, @p1, 'PC15TCLI', 'SUPERVISOR', 'Active', '', 0, 10, 0, 0, 0, 0, 0, 'Hourly', 0, '2026-01-01 00:00:00')", lsID, "Center " & lsID)
        Next
        ' The session is returned only after the seed rows exist, so any page it opens already
        ' sees the client and the projects.
        Return lcSession
    End Function

    ' The details view of a project (as the list's row links it) opens, and leaves the project in
    ' the session for its tabs.
    Private Function fc_DetailsOf(ByVal psProjectID As String) As System.Net.CookieContainer
        ' Each call starts a fresh login, so the details page, and the project it leaves behind,
        ' belong to a new session.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The query string carries the row and page numbers that a list row's link passes along
        ' with the project ID.
        Dim lsPage As String = LoginSite.GetPage("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=" & psProjectID & "&pRowindex=0&RowIndexForSelection=1&CurrentPageNo=0", lcSession)
        ' The label and name run together in the page text. For PC15TP1 the page must hold
        ' "Name:Center PC15TP1", which shows the details page loaded the requested project and not
        ' some other one.
        Assert.Contains("Name:Center " & psProjectID, lsPage)
        Return lcSession
    End Function

    <Fact>
    Public Sub TheListLinksEachProjectToItsDetailsAndStoresPercentComplete()
        ' Uses a fresh session, so the list shows the three seeded projects at 10 percent.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The same relative path is used both to fetch the list and as the target of its postback.
        Const lsList As String = "ProjectCenter/frmProjectCenterListView.aspx"
        ' This page is kept, because its fields are what the postback sends back.
        Dim lsPage As String = LoginSite.GetPage(lsList, lcSession)
        ' The page source HTML-encodes the ampersand, so the link is matched as "&amp;" and not
        ' "&".
        Assert.Contains("frmProjectCenterDetailsView.aspx?ProjectID=PC15TP2&amp;pRowindex=", lsPage)
        ' Finds the grid row of PC15TP1. The lazy match runs from the cell ">PC15TP1<" to the
        ' first percent box after it, and Singleline lets it cross line breaks. The captured
        ' control number, for example "03", names that row's fields. If the project is not listed,
        ' the value is empty, and the post and the check below fail.
        Dim lsRow As String = Regex.Match(lsPage, ">PC15TP1<.*?name=""gridProject\$ctl(\d+)\$txtPercentComplete""", RegexOptions.Singleline).Groups(1).Value
        ' Posts the row's update link as the event target, together with that row's box set to 45.
        ' This is how a browser sends it after the user types into that box.
        LoginSite.PostBack(lsList, lsPage, "gridProject$ctl" & lsRow & "$lnkUpdateCP", lcSession, "gridProject$ctl" & lsRow & "$txtPercentComplete=45")
        ' Scalar returns text, so CDbl turns it into a number before comparing it with 45.
        Assert.Equal(45.0, CDbl(LoginSite.Scalar("SELECT PercentComplete FROM Project WHERE ProjectID = 'PC15TP1'")))
    End Sub

    ' Find searches the fields it names with their table (Project.ProjectName): a shared helper
    ' once dropped them all and the query ended in WHERE ().
    <Fact>
    Public Sub FindShowsTheMatchingProjectOnly()
        ' A fresh login, so Find starts from the plain list.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The same path is both fetched and posted back.
        Const lsList As String = "ProjectCenter/frmProjectCenterListView.aspx"
        ' Find is an image button, so its click is posted as the coordinate fields cmdFind.x and
        ' cmdFind.y with an empty event target. The text "Center PC15TP2" is a project name, so
        ' the search goes through the name field.
        Dim lsPage As String = LoginSite.PostBack(lsList, LoginSite.GetPage(lsList, lcSession), "", lcSession, "txtFind=Center PC15TP2", "cmdFind.x=1", "cmdFind.y=1")
        ' A failing query shows up as "SQLite error" text in the page, so this checks that the
        ' search query ran.
        Assert.DoesNotContain("SQLite error", lsPage)
        ' ">ID<" matches a cell whose whole text is the ID. PC15TP2 must be listed and PC15TP1
        ' must not.
        Assert.Contains(">PC15TP2<", lsPage)
        Assert.DoesNotContain(">PC15TP1<", lsPage)
    End Sub

    ' Paging while Find holds text goes on through the found projects, phases included, as the
    ' first page lists them: fifteen projects and a phase make two pages of fifteen rows.
    <Fact>
    Public Sub FindPagesThroughTheFoundProjectsAndPhases()
        ' Fresh login. The rows added below all start with PC15F, which the seed projects do not,
        ' so Find on "PC15F" returns only these rows.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        Const lsList As String = "ProjectCenter/frmProjectCenterListView.aspx"
        ' The Try makes sure the sixteen extra projects are removed even when an assertion fails,
        ' so other tests' lists do not grow another page.
        Try
            ' Sixteen rows, for i from 0 to 15. Rows 1 to 15 are the projects PC15F01 to PC15F15,
            ' from i.ToString("00"). Row 0 is the phase "PC15F01:PH", with parent PC15F01 and
            ' ProjectIsPhase -1. Each row's name equals its ID.
            For i As Integer = 0 To 15
                LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, EmployeeID, ProjectStatus, ParentProjectID, ProjectIsPhase, PercentComplete, NoTax, AutoApproveTE, ACRateSwitch, TEMemoRequired, ELMemoRequired, ProjectConType, ProjectConAmt, LastUpdated) " &
                                  "VALUES (@p0, @p0, 'PC15TCLI', 'SUPERVISOR', 'Active', @p1, @p2, 10, 0, 0, 0, 0, 0, 'Hourly', 0, '2026-01-01 00:00:00')",
                                  If(i = 0, "PC15F01:PH", "PC15F" & i.ToString("00")), If(i = 0, "PC15F01", ""), If(i = 0, "-1", "0"))
            Next
            ' Find is posted as image-button coordinates with "PC15F". Every inserted ID and name
            ' contains that text.
            Dim lsPage As String = LoginSite.PostBack(lsList, LoginSite.GetPage(lsList, lcSession), "", lcSession, "txtFind=PC15F", "cmdFind.x=1", "cmdFind.y=1")
            ' Collects the text of every cell that starts with PC15F. Name and ID are equal here,
            ' so a row may give the same value twice, which is why the count below takes Distinct.
            Dim lfIDs = Function(psPage As String) Regex.Matches(psPage, ">(PC15F[^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value)
            ' The first page's IDs are fixed into an array before lsPage is replaced by the next
            ' page.
            Dim laFirst As String() = lfIDs(lsPage).ToArray()
            ' The target is the pager link whose text is "&gt;". The lookahead requires the link's
            ' empty-argument __doPostBack call to close right before ">&gt;<", but it stays
            ' outside the match, so Value is just the control name. txtFind is posted again so the
            ' next page keeps the filter.
            lsPage = LoginSite.PostBack(lsList, lsPage, Regex.Match(lsPage, "gridProject\$ctl\d+\$ctl01(?=&#39;,&#39;&#39;\)"">&gt;<)").Value, lcSession, "txtFind=PC15F")
            ' Worked count: fifteen projects plus one phase give 16 distinct values across both
            ' pages. If the second page lost the filter or dropped the phase, the union would
            ' differ from 16.
            Assert.Equal(16, laFirst.Concat(lfIDs(lsPage)).Distinct().Count())
        Finally
            ' LIKE 'PC15F%' also matches the phase "PC15F01:PH", so all sixteen rows go.
            LoginSite.Execute("DELETE FROM Project WHERE ProjectID LIKE 'PC15F%'")
        End Try
    End Sub

    <Fact>
    Public Sub TheJournalSavesListsUpdatesAndDeletesANote()
        ' Opening the details first leaves PC15TP1 in the session for the journal tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP1")
        ' The journal page takes the project both from the session and from projID in its own
        ' query string.
        Const lsJournal As String = "ProjectCenter/frmProjCenterJournal.aspx?projID=PC15TP1"
        ' Clearing the project's notes first lets the later lookups by Notes find exactly one row,
        ' and lets the final count reach 0.
        LoginSite.Execute("DELETE FROM ProjectJournal WHERE ProjectID = 'PC15TP1'")
        ' New opens the empty note form. The save below posts back from this page.
        Dim lsPage As String = LoginSite.PostBack(lsJournal, LoginSite.GetPage(lsJournal, lcSession), "lnkNew", lcSession)
        ' An empty note has to be refused with the page's message.
        lsPage = LoginSite.PostBack(lsJournal, lsPage, "lnkNewJournalSave", lcSession, "txtNewJournalNote=")
        Assert.Contains("Note is required field", lsPage)
        ' Posts from the page that showed the refusal, so the form is still open for a second try.
        lsPage = LoginSite.PostBack(lsJournal, lsPage, "lnkNewJournalSave", lcSession, "txtNewJournalNote=Survey booked")
        ' The saved note is stored under jTYPE 4 for this project.
        Assert.Equal("4", LoginSite.Scalar("SELECT jTYPE FROM ProjectJournal WHERE ProjectID = 'PC15TP1' AND Notes = 'Survey booked'"))
        ' Close hides the form, and the redisplayed list must include the new note.
        lsPage = LoginSite.PostBack(lsJournal, lsPage, "lnkNewJournalClose", lcSession)
        Assert.Contains("Survey booked", lsPage)
        ' In the grid's control naming ctl01 is the header, so ctl02 is the first data row. With
        ' the notes cleared, that row is this test's only note, and its ctl00 link selects it.
        lsPage = LoginSite.PostBack(lsJournal, lsPage, "grdProjectJournal$ctl02$ctl00", lcSession)
        ' Save posts the edited text from the selected note's box.
        lsPage = LoginSite.PostBack(lsJournal, lsPage, "lnkSave", lcSession, "txtJournalNotes=Survey moved")
        ' The query has no Notes filter, so it relies on the project having one note, which the
        ' earlier delete secures.
        Assert.Equal("Survey moved", LoginSite.Scalar("SELECT Notes FROM ProjectJournal WHERE ProjectID = 'PC15TP1'"))
        ' The note is selected again on the page that followed the save, so Delete acts on it.
        lsPage = LoginSite.PostBack(lsJournal, lsPage, "grdProjectJournal$ctl02$ctl00", lcSession)
        LoginSite.PostBack(lsJournal, lsPage, "lnkDelete", lcSession)
        ' With the one note deleted, the project has none left.
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID = 'PC15TP1'"))
    End Sub

    ' The journal's type list is read by row index: the schema's ten system types must be there.
    <Fact>
    Public Sub TheJournalCategoriesAddAUserTypeAfterTheSystemTypesAndRefuseADuplicate()
        ' A fresh login. The categories page takes no project.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The same path is both fetched and posted back.
        Const lsCategories As String = "ProjectCenter/frmProjCenterProjectJournalCategory.aspx"
        ' Removes the user type left by an earlier run, so the first insert below is new and not a
        ' duplicate.
        LoginSite.Execute("DELETE FROM ProjectJournaltype WHERE Description = 'PC15 Site visit'")
        ' New shows the grid's footer row with its empty description box.
        Dim lsPage As String = LoginSite.PostBack(lsCategories, LoginSite.GetPage(lsCategories, lcSession), "lnkNew", lcSession)
        ' Which ctl number the footer gets depends on how many types the grid shows, so it is read
        ' from the footer box's name and not written as a constant.
        Dim lsFooter As String = Regex.Match(lsPage, "name=""(gridJournalCategory\$ctl\d+)\$txtNewDescription""").Groups(1).Value
        ' Inserts from the footer row. Its link and its box share the footer's name prefix.
        lsPage = LoginSite.PostBack(lsCategories, lsPage, lsFooter & "$lnkInsert", lcSession, lsFooter & "$txtNewDescription=PC15 Site visit")
        ' The new type's JType has to be above 10, after the system types the page reads by row
        ' index.
        Assert.True(CInt(LoginSite.Scalar("SELECT JType FROM ProjectJournaltype WHERE Description = 'PC15 Site visit'")) > 10)
        ' New is posted again on the page after the insert, to reach the footer a second time.
        lsPage = LoginSite.PostBack(lsCategories, lsPage, "lnkNew", lcSession)
        ' The footer is searched for again because the grid now has one more row, which can change
        ' its control number.
        lsFooter = Regex.Match(lsPage, "name=""(gridJournalCategory\$ctl\d+)\$txtNewDescription""").Groups(1).Value
        lsPage = LoginSite.PostBack(lsCategories, lsPage, lsFooter & "$lnkInsert", lcSession, lsFooter & "$txtNewDescription=PC15 Site visit")
        ' Inserting the same description again must be refused with this message, with the
        ' description repeated in it.
        Assert.Contains("PC15 Site visit already exists.", lsPage)
    End Sub

    <Fact>
    Public Sub TheProjectCenterTabsOpenForTheProject()
        ' Opening PC15TP2's details leaves it in the session. That matters for the history tab,
        ' whose URL carries no project ID.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP2")
        ' The tab pages as the Project Center links them. The tasks tab takes the project as
        ' pParticularLinkedRecordID with EntryType 3.
        For Each lsTab As String In {"frmProjCenterTimeExpense.aspx?projID=PC15TP2", "frmProjCenterHistory.aspx", "frmprojcenterdocs_files.aspx?projID=PC15TP2",
                                     "frmProjCenterAllocateHrsUnits.aspx?projID=PC15TP2", "frmProjCenterProjectControl.aspx?projID=PC15TP2",
                                     "frmprojectcenterTasks.aspx?pParticularLinkedRecordID=PC15TP2&EntryType=3"}
            ' Each tab is fetched in the same session, one after another.
            Dim lsPage As String = LoginSite.GetPage("ProjectCenter/" & lsTab, lcSession)
            ' A tab counts as opened when its page has a form and no "Exception" text anywhere.
            Assert.DoesNotContain("Exception", lsPage)
            Assert.Contains("<form", lsPage)
        Next
    End Sub

    ' A message opened from the inbox is marked read (the view's reader stays open while it updates
    ' the row); deleting it there hides it from the inbox.
    <Fact>
    Public Sub AMessageOpenedFromTheInboxIsReadAndItsDeleteHidesIt()
        ' A fresh login as the supervisor, who is the message's addressee.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The message has a fixed ID and is sent to SUPERVISOR, unread (0) and not deleted (0).
        ' REPLACE puts both flags back on each run, so the read and delete checks below see a
        ' change made by this run.
        LoginSite.Execute("INSERT OR REPLACE INTO MessageTable (MessageID, MessageDate, MessageFrom, MessageTo, Message, MessageReaded, HasLinkedFiles, DeleteStatus) " &
                          "VALUES ('{15AA0000-0000-4000-8000-0000000000F1}', '2026-12-01 10:00:00', 'PC15EMP', 'SUPERVISOR', 'PC15 hello', 0, 0, 0)")
        ' The inbox is fetched first, so the test follows the link exactly as the inbox writes it.
        Dim lsList As String = LoginSite.GetPage("Message/MessageList.aspx", lcSession)
        ' Takes the view link for this message's ID, including any further query arguments up to
        ' the closing quote. HtmlDecode turns "&amp;" back into "&" before the URL is requested.
        Dim lsLink As String = WebUtility.HtmlDecode(Regex.Match(lsList, "href=""(MessageView\.aspx\?MessageID=\{15AA0000-0000-4000-8000-0000000000F1\}[^""]*)""").Groups(1).Value)
        ' An empty link means the inbox did not list the message.
        Assert.NotEqual("", lsLink)
        ' The link is relative to the Message folder, so that folder is put in front of it.
        Dim lsView As String = LoginSite.GetPage("Message/" & lsLink, lcSession)
        Assert.Contains("PC15 hello", lsView)
        ' Opening the view has to change MessageReaded from 0 to -1.
        Assert.Equal("-1", LoginSite.Scalar("SELECT MessageReaded FROM MessageTable WHERE Message = 'PC15 hello'"))
        ' Delete is posted back to the view's own URL, with the query string the inbox gave it.
        LoginSite.PostBack("Message/" & lsLink, lsView, "lnkDelete", lcSession)
        ' Delete from the view sets DeleteStatus to 2 and does not remove the row.
        Assert.Equal("2", LoginSite.Scalar("SELECT DeleteStatus FROM MessageTable WHERE Message = 'PC15 hello'"))
        ' A second inbox fetch must no longer list the message.
        Assert.DoesNotContain("PC15 hello", LoginSite.GetPage("Message/MessageList.aspx", lcSession))
    End Sub

    <Fact>
    Public Sub AToDoTaskNeedsASubjectAndIsSavedForTheProjectItIsOf()
        ' A fresh login as the supervisor, who is also the task's assignee.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The same path serves the view change, the new form and both saves.
        Const lsTasks As String = "ToDo/frmTasks.aspx"
        ' Clears PC15TP2's tasks so the lookup by LinkedRecordID and Subject below finds only this
        ' run's row.
        LoginSite.Execute("DELETE FROM ToDoTable WHERE LinkedRecordID = 'PC15TP2'")
        ' Posts the view dropdown as its own event target with the value 3. That is the same
        ' EntryType the saved task gets below.
        Dim lsPage As String = LoginSite.PostBack(lsTasks, LoginSite.GetPage(lsTasks, lcSession), "ddViewBy", lcSession, "ddViewBy=3")
        ' New opens the task form. Both saves below post from this same page.
        lsPage = LoginSite.PostBack(lsTasks, lsPage, "lnkNew", lcSession)
        ' An empty subject has to be refused with the page's "Description is a required field"
        ' message.
        Assert.Contains("Description is a required field", LoginSite.PostBack(lsTasks, lsPage, "lnkUpdate", lcSession, "txtSubject=", "txtAssignedTo=SUPERVISOR"))
        ' Posts from the same form page as the refused save, so the refusal's page plays no part.
        ' txtTaskOf ties the task to PC15TP2.
        LoginSite.PostBack(lsTasks, lsPage, "lnkUpdate", lcSession, "txtSubject=PC15 review drawings", "txtAssignedTo=SUPERVISOR", "txtTaskOf=PC15TP2")
        ' A task saved with a project in txtTaskOf is stored under EntryType 3, with the project
        ' as LinkedRecordID.
        Assert.Equal("3", LoginSite.Scalar("SELECT EntryType FROM ToDoTable WHERE LinkedRecordID = 'PC15TP2' AND Subject = 'PC15 review drawings'"))
        ' The project's task shows in the Project Center's to-do list, its priority as a name.
        Assert.Matches("PC15 review drawings.*?PC15TP2.*?Medium", LoginSite.GetPage("ProjectCenter/frmProjectCenterListView.aspx", lcSession))
    End Sub

    ' Each menu entry of the main frame whose page this file covers opens (the calendar, hidden from
    ' the supervisor, answers the supervisor with its own message).
    <Fact>
    Public Sub TheMainMenusOwnEntriesOpen()
        ' A fresh login as the supervisor, whose main frame is what gets read.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The frame's script is HTML-decoded so that encoded quotes become plain apostrophes, and
        ' the entries show as "('page'" the way the script calls them.
        Dim lsMain As String = WebUtility.HtmlDecode(LoginSite.GetPage("wbFrmMain.aspx", lcSession))
        ' Each entry is a path relative to the site root, and the same string is both looked for
        ' in the frame and fetched.
        For Each lsEntry As String In {"Home.aspx", "Message/MessageList.aspx", "ToDo/frmTasks.aspx", "Workflow/frmWorkflow.aspx", "Dashboard.aspx",
                                       "ProjectCenter/frmProjectCenterListView.aspx"}
            ' The main frame has to name the entry in a call that opens it, so the page is reached
            ' where the program links to it.
            Assert.Contains("('" & lsEntry & "'", lsMain)
            ' The page is fetched by the same path the menu uses.
            Dim lsPage As String = LoginSite.GetPage(lsEntry, lcSession)
            ' As with the tabs, the page must show a form and no "Exception" text.
            Assert.DoesNotContain("Exception", lsPage)
            Assert.Contains("<form", lsPage)
        Next
    End Sub

    ' Time entries (and an expense) of an employee on a project, as the time card and expense log
    ' store them (WUD 1, no tax), each GUID "{15AB0000-0000-4000-8000-<psKey>n}"; no workflow rows.
    Private Sub fp_Entries(ByVal psEmployee As String, ByVal psProject As String, ByVal psKey As String, ByVal psMonth As String, ByVal pbExpense As Boolean)
        ' The entries' employee, with bill rate 100 and cost rate 50. REPLACE lets several tests
        ' call this for the same employee.
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, IsSub, AutoApproveTime) VALUES (@p0, 'Ann', @p0, 'Active', 100, 50, 0, 0)", psEmployee)
        ' PC15APR and PC15AP2 are created here as well, because the workflow test submits to them
        ' and the assignment and allocation tests list them.
        For Each lsApprover As String In {"PC15APR", "PC15AP2"}
            LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, EmpBillRate, EmpCostRate, IsSub, AutoApproveTime) VALUES (@p0, 'Ann', @p0, 'Active', 100, 50, 0, 0)", lsApprover)
        Next
        ' The LIKE pattern is the GUID prefix followed by the key and a wildcard. With key
        ' "00000000010" it matches the workflow rows of entries ...0101, ...0102 and ...0103, so
        ' every run starts with no workflow.
        LoginSite.Execute("DELETE FROM WorkFlow WHERE LinkedRecordID LIKE @p0", "{15AB0000-0000-4000-8000-" & psKey & "%")
        ' Removes the employee's earlier time entries and expenses, so the month's list holds only
        ' what is inserted below.
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = @p0", psEmployee)
        LoginSite.Execute("DELETE FROM ExpenseLog WHERE EmployeeID = @p0", psEmployee)
        ' Two time entries, i = 1 and 2. Each TEID is the prefix plus the key plus i, so key
        ' "00000000010" gives "{15AB0000-0000-4000-8000-000000000101}". Each is dated day 0i of
        ' the month, with i + 1 hours, so 2 and 3 hours, or 5 in all. Both start unapproved (0),
        ' unposted (0) and billable (-1).
        For i As Integer = 1 To 2
            LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, ApprovalStatus, TEPosted, TEBill, TEDescription) " &
                              "VALUES (@p0, @p1, @p2, 'PC15ACT', @p3, @p4, @p4, 100, 50, 1, 0, 0, 0, 0, 0, -1, @p5)",
                              "{15AB0000-0000-4000-8000-" & psKey & i & "}", psEmployee, psProject, "2026-" & psMonth & "-0" & i & " 00:00:00", CStr(i + 1), "PC15 time " & i)
        Next
        ' With pbExpense set, an expense gets the key plus "3" and is dated day 03, the newest of
        ' the three. Plain INSERT is enough because the ExpenseLog rows of this employee were
        ' deleted above.
        If pbExpense Then
            LoginSite.Execute("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELChgAmt, ELMarkup, ELBillable, ApprovalStatus, ELPosted, ELDescription) " &
                              "VALUES (@p0, @p1, @p2, 'PC15EXP', @p3, '2', 10, 20, 0, -1, 0, 0, 'PC15 taxi')",
                              "{15AB0000-0000-4000-8000-" & psKey & "3}", psEmployee, psProject, "2026-" & psMonth & "-03 00:00:00")
        End If
    End Sub

    ' The Project Center's time and expense tab, its list refreshed for the month of the entries.
    Private Function fp_TimeExpenseTab(ByVal psProject As String, ByVal psMonth As String, ByVal pcSession As System.Net.CookieContainer) As String
        ' The tab's URL carries the project, and the session also holds the details opened by the
        ' caller.
        Dim lsTab As String = "ProjectCenter/frmProjCenterTimeExpense.aspx?projID=" & psProject
        ' The date range covers days 1 to 28 of the month in 2026. For "11" it is 11/01/2026 to
        ' 11/28/2026, which holds the entries dated days 1 to 3.
        Return LoginSite.PostBack(lsTab, LoginSite.GetPage(lsTab, pcSession), "lnkRefresh", pcSession, "txtDateFrom=" & psMonth & "/01/2026", "txtDateTo=" & psMonth & "/28/2026")
    End Function

    ''' <summary>
    ''' Gives "ApprovalStatus|Posted|ApprovedBy" for one entry. An unapproved entry gives "0|0|" and
    ''' an approved one, for example, "2|-1|SUPERVISOR".
    ''' </summary>
    Private Function fs_Status(ByVal psTable As String, ByVal psID As String) As String
        ' Any table name other than "TimeEntry" is read with ExpenseLog's key and posted column.
        Dim lsKey As String = If(psTable = "TimeEntry", "TEID", "ELID")
        Dim lsPosted As String = If(psTable = "TimeEntry", "TEPosted", "ELPosted")
        ' IFNULL makes an empty ApprovedBy an empty string, not NULL, so the concatenation does
        ' not turn NULL. psID is the last 12 characters of the GUID after its fixed prefix.
        Return LoginSite.Scalar("SELECT ApprovalStatus || '|' || " & lsPosted & " || '|' || IFNULL(ApprovedBy, '') FROM " & psTable & " WHERE " & lsKey & " = @p0", "{15AB0000-0000-4000-8000-" & psID & "}")
    End Function

    ''' <summary>
    ''' Gives one entry's workflow actions in order, such as "1,3,4".
    ''' </summary>
    Private Function fs_Actions(ByVal psID As String) As String
        ' The inner query orders the rows by LastUpdated before GROUP_CONCAT joins them, so the
        ' string follows the order in which the steps were made.
        Return LoginSite.Scalar("SELECT GROUP_CONCAT(WorkFlowAction, ',') FROM (SELECT WorkFlowAction FROM WorkFlow WHERE LinkedRecordID = @p0 ORDER BY LastUpdated)", "{15AB0000-0000-4000-8000-" & psID & "}")
    End Function

    ' The tab lists the project's time and expense entries (newest first); its Approve approves the
    ' checked ones and un-approves an approved one that is unchecked, with their workflow rows.
    <Fact>
    Public Sub TheTimeExpenseTabApprovesAndUnapprovesTheEntries()
        ' PC15TP3's details are left in the session for its time and expense tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP3")
        ' Entries ...0101 (11/01, 2 h) and ...0102 (11/02, 3 h), plus the expense ...0103 (11/03).
        fp_Entries("PC15TEE", "PC15TP3", "00000000010", "11", True)
        ' The postbacks below all go to this tab's URL.
        Const lsTab As String = "ProjectCenter/frmProjCenterTimeExpense.aspx?projID=PC15TP3"
        ' Refreshes the list for November 2026.
        Dim lsPage As String = fp_TimeExpenseTab("PC15TP3", "11", lcSession)
        ' Newest first means the grid rows run ctl02 for the taxi expense (day 3), ctl03 for time
        ' 2 (day 2) and ctl04 for time 1 (day 1). The posts below rely on this order.
        Assert.Matches(New Regex("PC15 taxi.*?PC15 time 2.*?PC15 time 1", RegexOptions.Singleline), lsPage)
        ' The page's script clears a row's HdnApprovalSatus ("99": nothing to record) when its box changes.
        lsPage = LoginSite.PostBack(lsTab, lsPage, "lnkApprove", lcSession, "grdReviewer$ctl02$chkApproved=on", "grdReviewer$ctl03$chkApproved=on",
                                    "grdReviewer$ctl02$HdnApprovalSatus=", "grdReviewer$ctl03$HdnApprovalSatus=")
        ' Rows ctl02 and ctl03 were checked, so the expense and time 2 are approved (2), posted
        ' (-1), by SUPERVISOR.
        Assert.Equal("2|-1|SUPERVISOR", fs_Status("ExpenseLog", "000000000103"))
        Assert.Equal("2|-1|SUPERVISOR", fs_Status("TimeEntry", "000000000102"))
        ' Time 1 (ctl04) was not checked, so it stays unapproved and has no approver.
        Assert.Equal("0|0|", fs_Status("TimeEntry", "000000000101"))
        ' The approval of time 2 writes one workflow row, with action 2.
        Assert.Equal("2", fs_Actions("000000000102"))
        ' Mark Billed bills the checked approved entry and names the unapproved one it skips;
        ' Submit with no entry checked says so.
        Assert.Contains("Some entries were skipped", LoginSite.PostBack(lsTab, lsPage, "LnkBtnMarkBilled", lcSession, "grdReviewer$ctl03$chkSelected=on", "grdReviewer$ctl04$chkSelected=on"))
        ' ctl03 (time 2, approved) and ctl04 (time 1, not approved) were both selected. Ordering
        ' by TEDescription DESC puts time 2 first, so "P|" means only time 2 got bill status P and
        ' time 1 was left empty.
        Assert.Equal("P|", LoginSite.Scalar("SELECT GROUP_CONCAT(IFNULL(TEBillStatus, ''), '|') FROM (SELECT TEBillStatus FROM TimeEntry WHERE EmployeeID = 'PC15TEE' AND TEDescription LIKE 'PC15 time %' ORDER BY TEDescription DESC)"))
        ' Submit with no selection box posted has to answer with the no-selection message.
        Assert.Contains("None of the time or expense records have been selected.", LoginSite.PostBack(lsTab, lsPage, "lnkSubmit", lcSession))
        ' Posts from the page after the approval. ctl02 stays checked with its hidden field as the
        ' page has it, so the expense records nothing new. ctl03's box goes empty and its hidden
        ' field is cleared, so time 2, which was approved, is un-approved.
        LoginSite.PostBack(lsTab, lsPage, "lnkApprove", lcSession, "grdReviewer$ctl02$chkApproved=on", "grdReviewer$ctl03$chkApproved=", "grdReviewer$ctl03$HdnApprovalSatus=")
        ' Time 2 is back to unapproved and unposted, with no approver.
        Assert.Equal("0|0|", fs_Status("TimeEntry", "000000000102"))
        ' Un-approving adds action 5 after the earlier 2, which gives "2,5".
        Assert.Equal("2,5", fs_Actions("000000000102"))
        ' The expense keeps its approval from the first Approve.
        Assert.Equal("2|-1|SUPERVISOR", fs_Status("ExpenseLog", "000000000103"))
        ' A row's memo (the script puts the row's ID and type in the hidden fields) is saved; a
        ' project that requires memos refuses an empty one.
        Dim lfMemo = Function(psMemo As String) LoginSite.PostBack(lsTab, lsPage, "lnkSaveMemo", lcSession, "hdnType=Time", "hdnTEELID={15AB0000-0000-4000-8000-000000000101}", "HiddenFieldProjectID=PC15TP3", "txtMemo=" & psMemo)
        lfMemo("Bring the drawings")
        ' Saving a memo sets TEMemoExists to -1 and stores the text.
        Assert.Equal("-1|Bring the drawings", LoginSite.Scalar("SELECT TEMemoExists || '|' || TEMemo FROM TimeEntry WHERE TEID = '{15AB0000-0000-4000-8000-000000000101}'"))
        ' The project now requires memos. The next test's fc_LoggedIn writes 0 back through
        ' REPLACE.
        LoginSite.Execute("UPDATE Project SET TEMemoRequired = -1 WHERE ProjectID = 'PC15TP3'")
        ' With memos required, an empty memo has to be refused with this message.
        Assert.Contains("Memo cannot be left blank for this Entry.", lfMemo(""))
        ' The refusal leaves the memo saved earlier in place.
        Assert.Equal("Bring the drawings", LoginSite.Scalar("SELECT TEMemo FROM TimeEntry WHERE TEID = '{15AB0000-0000-4000-8000-000000000101}'"))
    End Sub

    ' The workflow's rows come from the tab's Submit (through the submit form), and the home page
    ' lists the submitted time; in the workflow, a row expanded to
    ' its steps, a step selected, Approve approves the time entry, Forward sends it on and Reject
    ' rejects it; Delete removes a row's latest step.
    <Fact>
    Public Sub TheWorkflowApprovesRejectsAndDeletesSubmittedTimeEntries()
        ' PC15TP2's details are left in the session for its time and expense tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP2")
        ' Entries ...0201 (10/01, 2 h) and ...0202 (10/02, 3 h), with no expense.
        fp_Entries("PC15WFE", "PC15TP2", "00000000020", "10", False)
        ' Refreshes the tab's list for October 2026.
        Dim lsPage As String = fp_TimeExpenseTab("PC15TP2", "10", lcSession)
        ' Newest first, ctl02 is entry ...0202 and ctl03 is ...0201. Both are selected for Submit.
        lsPage = LoginSite.PostBack("ProjectCenter/frmProjCenterTimeExpense.aspx?projID=PC15TP2", lsPage, "lnkSubmit", lcSession, "grdReviewer$ctl02$chkSelected=on", "grdReviewer$ctl03$chkSelected=on")
        ' Submit's answer is the submit form, so its fields are posted back to SubmitForm.aspx.
        ' Choosing "Submit to" with PC15APR sends both entries to that employee.
        LoginSite.PostBack("TimeExpense/SubmitForm.aspx?PSubmit=FrmReveiwer", lsPage, "lnkOK", lcSession, "grpSubmit=rbSubmitTo", "cmbEmp=PC15APR |. Ann PC15APR |. EMP")
        ' A submitted entry is status 1, unposted, with the employee it was sent to in ApprovedBy.
        Assert.Equal("1|0|PC15APR", fs_Status("TimeEntry", "000000000201"))
        ' The submission writes one workflow row with action 1 for each entry.
        Assert.Equal("1", fs_Actions("000000000202"))
        ' The home page lists the submitted time under its employee, with the hours.
        Dim lsHome As String = LoginSite.GetPage("Home.aspx", lcSession)
        ' Finds the tree node whose text is "Ann PC15WFE", the first name and last name fp_Entries
        ' gave the employee. Its ID looks like "TN1_0_n". The part after "TN1_" is what the tree's
        ' "sel|" event argument names, and "_0" adds the node's first child.
        Dim lsNode As String = Regex.Match(lsHome, "id=""(TN1_0_\d+)_txt""[^>]*>Ann PC15WFE<").Groups(1).Value
        ' The node's first child must end in "(5)", the 2 + 3 submitted hours.
        Assert.Matches("id=""" & lsNode & "_0_txt""[^>]*>[^<]*\(5\)<", lsHome)
        ' The employee's node opens the time card on the submitted entries.
        Assert.Contains("parent.location.href='wbFrmMain.aspx?pageName=sheetview'", LoginSite.PostBack("Home.aspx", lsHome, "TN1", lcSession, "__EVENTARGUMENT=sel|" & lsNode.Substring(4) & "_0"))
        ' After the redirect, the main frame with pageName=sheetview loads the time card page into
        ' its tab.
        Assert.Contains("pageLoadfromTabs('TimeExpense/TC1_AJAX.aspx'", LoginSite.GetPage("wbFrmMain.aspx?pageName=sheetview", lcSession))

        ' The workflow steps below all post back to this page.
        Const lsWorkflow As String = "Workflow/frmWorkflow.aspx"
        ' Each call fetches the list again and refreshes it for actions by PC15WFE, module 8,
        ' every action type and every time frame, so its rows show the steps written so far.
        Dim lfList = Function() LoginSite.PostBack(lsWorkflow, LoginSite.GetPage(lsWorkflow, lcSession), "lnkRefresh", lcSession, "txtActionBy=PC15WFE", "cmbModuleId=8", "cmbActionType=-1", "cmbTimeFrame=All")
        ' The row of the entry of that day, expanded, its first step selected.
        Dim lfStep = Function(psPage As String, psDay As String)
                         ' Finds the row dated 10/day/2026 up to its expand image. The captured
                         ' ctl number, for example "ctl03", names the row's controls.
                         Dim lsRow As String = Regex.Match(psPage, "10/" & psDay & "/2026<.*?name=""gridWorkFlow\$(ctl\d+)\$ImageP""", RegexOptions.Singleline).Groups(1).Value
                         ' The expand image is an image button, so it is posted as .x/.y
                         ' coordinates with an empty event target.
                         Dim lsOpen As String = LoginSite.PostBack(lsWorkflow, psPage, "", lcSession, "gridWorkFlow$" & lsRow & "$ImageP.x=1", "gridWorkFlow$" & lsRow & "$ImageP.y=1")
                         ' Selects the first step in the row's child grid through that step's
                         ' ctl00 link.
                         Return LoginSite.PostBack(lsWorkflow, lsOpen, "gridWorkFlow$" & lsRow & "$WorkflowGridChild1$ctl01$ctl00", lcSession)
                     End Function
        ' Day 1 is entry ...0201, and Approve approves it.
        LoginSite.PostBack(lsWorkflow, lfStep(lfList(), "1"), "lnkApprove", lcSession)
        ' Approval from the workflow makes it approved, posted and by SUPERVISOR, the same as on
        ' the tab.
        Assert.Equal("2|-1|SUPERVISOR", fs_Status("TimeEntry", "000000000201"))
        ' Approval appends action 2 to the submission's 1.
        Assert.Equal("1,2", fs_Actions("000000000201"))
        ' Forward opens the submit form for the step, which sends it on to another employee.
        lsPage = LoginSite.PostBack(lsWorkflow, lfStep(lfList(), "2"), "lnkForward", lcSession)
        ' The submit form's own action, HTML-decoded, is posted to under TimeExpense/. The form is
        ' sent on to PC15AP2 with a memo.
        LoginSite.PostBack("TimeExpense/" & WebUtility.HtmlDecode(Regex.Match(lsPage, "<form[^>]*action=""([^""]*)""").Groups(1).Value), lsPage, "lnkOK", lcSession,
                           "grpSubmit=rbSubmitTo", "cmbEmp=PC15AP2 |. Ann PC15AP2 |. EMP", "txtMemo=Please check")
        ' Forwarding appends action 3, which gives "1,3" for entry ...0202.
        Assert.Equal("1,3", fs_Actions("000000000202"))
        ' The forward row keeps the new addressee in SentTo and the memo in Notes.
        Assert.Equal("PC15AP2|Please check", LoginSite.Scalar("SELECT SentTo || '|' || Notes FROM WorkFlow WHERE LinkedRecordID = '{15AB0000-0000-4000-8000-000000000202}' AND WorkFlowAction = 3"))
        LoginSite.PostBack(lsWorkflow, lfStep(lfList(), "2"), "lnkReject", lcSession)
        ' Rejection sets status 4, leaves the entry unposted, and keeps PC15AP2, the employee it
        ' was forwarded to, in ApprovedBy.
        Assert.Equal("4|0|PC15AP2", fs_Status("TimeEntry", "000000000202"))
        ' Rejection appends action 4.
        Assert.Equal("1,3,4", fs_Actions("000000000202"))

        ' A fresh list, so the Delete link found below belongs to the current rows.
        lsPage = lfList()
        ' Takes the first postback target after the 10/2/2026 row whose link text is Delete. The
        ' captured name is "gridWorkFlow$ctlNN$ctlMM".
        Dim lsDelete As String = Regex.Match(lsPage, "10/2/2026<.*?__doPostBack\(&#39;(gridWorkFlow\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Delete<", RegexOptions.Singleline).Groups(1).Value
        ' Delete is posted on the same page the link was read from.
        LoginSite.PostBack(lsWorkflow, lsPage, lsDelete, lcSession)
        ' Removing the row's latest step takes the 4 off "1,3,4".
        Assert.Equal("1,3", fs_Actions("000000000202"))
    End Sub

    ' A page method as the page's script calls it (JSON posted to Page.aspx/Method).
    Private Function fs_PageMethod(ByVal psPath As String, ByVal psJson As String, ByVal pcSession As System.Net.CookieContainer) As String
        ' The page method's URL is the site's base address plus "Page.aspx/Method".
        Dim lrRequest As System.Net.HttpWebRequest = System.Net.WebRequest.Create(LoginSite.BaseUrl & psPath)
        ' Sharing the session's cookie container sends the login with the call.
        lrRequest.CookieContainer = pcSession
        lrRequest.Method = "POST"
        ' A JSON content type is what makes the site treat the post as a page method call.
        lrRequest.ContentType = "application/json; charset=utf-8"
        ' The JSON text is encoded as UTF-8, as the charset in the content type says.
        Dim lbBody As Byte() = System.Text.Encoding.UTF8.GetBytes(psJson)
        ' The body has to be fully written, and its stream closed by Using, before GetResponse
        ' sends the request.
        Using lsBody As System.IO.Stream = lrRequest.GetRequestStream()
            lsBody.Write(lbBody, 0, lbBody.Length)
        End Using
        Dim lrResponse As System.Net.WebResponse
        ' GetResponse throws a WebException on an error status such as 500.
        Try
            lrResponse = lrRequest.GetResponse()
        Catch ex As System.Net.WebException When ex.Response IsNot Nothing
            lrResponse = ex.Response
        End Try
        ' The whole body is returned as text, for example a JSON object wrapping the result in
        ' "d".
        Using lrReader As New System.IO.StreamReader(lrResponse.GetResponseStream())
            Return lrReader.ReadToEnd()
        End Using
    End Function

    ' The project's Tasks window (TasksNew, as the project page opens it) saves a task for the
    ' project and names a missing description; the Project Center's tasks tab lists the project's
    ' tasks, its selected task is updated and completed; the to-do list's Delete removes it.
    <Fact>
    Public Sub AProjectsTaskIsSavedListedUpdatedCompletedAndDeleted()
        ' A fresh login as the supervisor, who is the first task's assignee.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' Clears PC15TP3's tasks, so the list and the final check see only this run's two tasks.
        LoginSite.Execute("DELETE FROM ToDoTable WHERE LinkedRecordID = 'PC15TP3'")
        ' TasksNew with EntryType 3, linked to PC15TP3 and called from Project.
        Const lsNew As String = "ToDo/TasksNew.aspx?EntryType=3&pLinkedrecordID=PC15TP3&pCalledFrom=Project"
        Dim lsPage As String = LoginSite.GetPage(lsNew, lcSession)
        ' An empty subject is refused with the same message as on the to-do page.
        Assert.Contains("Description is a required field", LoginSite.PostBack(lsNew, lsPage, "lnkSave", lcSession, "txtSubject=", "txtAssignedTo=SUPERVISOR"))
        ' Saves "PC15 order survey" with priority value 2, assigned to SUPERVISOR.
        LoginSite.PostBack(lsNew, lsPage, "lnkSave", lcSession, "txtSubject=PC15 order survey", "txtAssignedTo=SUPERVISOR", "cmbPriority=2")
        ' A fresh GET, so the second task starts from an empty form and not from the first one's
        ' page. It gets priority value 0 and PC15APR.
        LoginSite.PostBack(lsNew, LoginSite.GetPage(lsNew, lcSession), "lnkSave", lcSession, "txtSubject=PC15 book crane", "txtAssignedTo=PC15APR", "cmbPriority=0")
        ' The task is stored as EntryType 3 and Active, with the priority value as posted.
        Assert.Equal("3|2|Active|SUPERVISOR", LoginSite.Scalar("SELECT EntryType || '|' || Priority || '|' || Status || '|' || AssignedTo FROM ToDoTable WHERE LinkedRecordID = 'PC15TP3' AND Subject = 'PC15 order survey'"))

        ' The tasks tab for PC15TP3, as the Project Center links it.
        Const lsTab As String = "ProjectCenter/frmprojectcenterTasks.aspx?pParticularLinkedRecordID=PC15TP3&EntryType=3"
        ' The tab is opened from its link, without a postback first.
        lsPage = LoginSite.GetPage(lsTab, lcSession)
        ' The list shows the priority as a name: value 2 is shown as "Low", and the next check
        ' shows value 0 as "High".
        Assert.Matches(">PC15 order survey</td><td>PC15TP3</td><td>Low</td><td>SUPERVISOR<", lsPage)
        Assert.Matches(">PC15 book crane</td><td>PC15TP3</td><td>High</td><td>PC15APR<", lsPage)
        ' Takes the Select link of the row whose cells include "PC15 order survey". [^\n]*? keeps
        ' the match on one line of the page, so it cannot reach another row's subject.
        Dim lsRow As String = Regex.Match(lsPage, "gridToDoLists\$(ctl\d+)\$ctl00&#39;,&#39;&#39;\)"">Select</a></td><td>[^\n]*?>PC15 order survey<").Groups(1).Value
        ' Posting the row's ctl00 link selects the task into the edit fields.
        lsPage = LoginSite.PostBack(lsTab, lsPage, "gridToDoLists$" & lsRow & "$ctl00", lcSession)
        ' The selected task's subject fills the text box.
        Assert.Contains("value=""PC15 order survey""", lsPage)
        ' Updates the subject, sets status Complete and 100 percent, and gives the completion date
        ' as month/day/year.
        lsPage = LoginSite.PostBack(lsTab, lsPage, "lnkUpdate", lcSession, "txtSubject=PC15 order the survey", "cmbStatus=Complete", "txtCompletePercent=100", "dtpDateCompleted=12/10/2026")
        Assert.Contains("Entry updated successfully.", lsPage)
        ' The date 12/10/2026 is stored as "2026-12-10 00:00:00", and the task stays linked to
        ' PC15TP3.
        Assert.Equal("Complete|100.0|2026-12-10 00:00:00|PC15TP3", LoginSite.Scalar("SELECT Status || '|' || PercentComplete || '|' || DateCompleted || '|' || LinkedRecordID FROM ToDoTable WHERE Subject = 'PC15 order the survey'"))

        ' The ID becomes the page method's argument.
        Dim lsID As String = LoginSite.Scalar("SELECT ToDoID FROM ToDoTable WHERE Subject = 'PC15 order the survey'")
        ' Calls the to-do page's delete method as its script does, with the ID in "args".
        fs_PageMethod("ToDo/frmTasks.aspx/fp_DeleteTask", "{""args"":""" & lsID & """}", lcSession)
        ' Only the other task remains, so GROUP_CONCAT gives its subject alone.
        Assert.Equal("PC15 book crane", LoginSite.Scalar("SELECT GROUP_CONCAT(Subject) FROM ToDoTable WHERE LinkedRecordID = 'PC15TP3'"))
    End Sub

    ' The documents tab lists the files attached to the project and to its time entries (this
    ' month's), filters them by kind, saves a row's description with its Update and deletes a row.
    <Fact>
    Public Sub TheDocumentsTabListsFiltersUpdatesAndDeletesTheProjectsFiles()
        ' PC15TP3's details are left in the session for the documents tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP3")
        ' Removes this file's earlier documents, found by their PC15 descriptions.
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE Description LIKE 'PC15%'")
        ' The time entry that the receipt below is attached to, for the project.
        LoginSite.Execute("INSERT OR REPLACE INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours) VALUES ('{15AB0000-0000-4000-8000-000000000301}', 'PC15DOC', 'PC15TP3', 'PC15ACT', '2026-09-02 00:00:00', 1)")
        ' The site plan is attached to the project (EntryType 3) and the receipt to the time entry
        ' (EntryType 2). Both get LastUpdated datetime('now'), so "This Month" includes them on
        ' any day the test runs.
        LoginSite.Execute("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, EmployeeID, LastUpdated) VALUES " &
                          "('{15AD0000-0000-4000-8000-000000000001}', 'PC15TP3', 3, 'Files/site plan.pdf', 'PC15 site plan', 'SUPERVISOR', datetime('now')), " &
                          "('{15AD0000-0000-4000-8000-000000000002}', '{15AB0000-0000-4000-8000-000000000301}', 2, 'Files/receipt.png', 'PC15 receipt', 'SUPERVISOR', datetime('now'))")
        ' The documents tab URL for PC15TP3.
        Const lsTab As String = "ProjectCenter/frmprojcenterdocs_files.aspx?projID=PC15TP3"
        ' Posts the period dropdown as its own event target.
        Dim lsPage As String = LoginSite.PostBack(lsTab, LoginSite.GetPage(lsTab, lcSession), "ddPeriod", lcSession, "ddPeriod=This Month")
        ' Files are listed by the name after "Files/" in FileURL.
        Assert.Contains(">site plan.pdf<", lsPage)
        Assert.Contains(">receipt.png<", lsPage)
        ' Viewing by Project drops the file attached to the time entry. lsPage is not replaced, so
        ' the posts below start from the unfiltered page.
        Assert.DoesNotContain(">receipt.png<", LoginSite.PostBack(lsTab, lsPage, "ddViewBy", lcSession, "ddViewBy=Project"))
        ' Finds a row's control number from the description box that holds the given text.
        Dim lfRow = Function(psPage As String, psDescription As String) Regex.Match(psPage, "value=""" & psDescription & """ name=""gridLinkedDocuments\$(ctl\d+)\$txtDescription""").Groups(1).Value
        Dim lsRow As String = lfRow(lsPage, "PC15 site plan")
        ' The row's ctl00 link is its Update, posted with the edited description in that row's
        ' box.
        lsPage = LoginSite.PostBack(lsTab, lsPage, "gridLinkedDocuments$" & lsRow & "$ctl00", lcSession, "gridLinkedDocuments$" & lsRow & "$txtDescription=PC15 site plan rev B")
        ' The new description is saved on the site plan's row.
        Assert.Equal("PC15 site plan rev B", LoginSite.Scalar("SELECT Description FROM LinkedFiles WHERE LinkedFileID = '{15AD0000-0000-4000-8000-000000000001}'"))
        ' The receipt's row is looked up again on the page after the update, and its ctl01 link
        ' deletes it.
        LoginSite.PostBack(lsTab, lsPage, "gridLinkedDocuments$" & lfRow(lsPage, "PC15 receipt") & "$ctl01", lcSession)
        ' Only the site plan's PC15 description remains.
        Assert.Equal("PC15 site plan rev B", LoginSite.Scalar("SELECT GROUP_CONCAT(Description) FROM LinkedFiles WHERE Description LIKE 'PC15%'"))
    End Sub

    ' A click on the documents tab's Date header sorts the files by date, a second click the other
    ' way.
    <Fact>
    Public Sub TheDocumentsTabSortsByTheClickedColumn()
        ' PC15TP2's details are left in the session for the documents tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP2")
        ' Leaves the project with exactly the two files inserted below.
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE LinkedRecordID = 'PC15TP2'")
        ' later.pdf is dated 2026-03-02 and earlier.pdf is dated 2026-03-01.
        LoginSite.Execute("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, EmployeeID, LastUpdated) VALUES " &
                          "('{15AD0000-0000-4000-8000-000000000011}', 'PC15TP2', 3, 'Files/later.pdf', 'PC15 later', 'SUPERVISOR', '2026-03-02 00:00:00'), " &
                          "('{15AD0000-0000-4000-8000-000000000012}', 'PC15TP2', 3, 'Files/earlier.pdf', 'PC15 earlier', 'SUPERVISOR', '2026-03-01 00:00:00')")
        Const lsTab As String = "ProjectCenter/frmprojcenterdocs_files.aspx?projID=PC15TP2"
        ' "All" as the period makes sure the fixed March dates are listed.
        Dim lsPage As String = LoginSite.PostBack(lsTab, LoginSite.GetPage(lsTab, lcSession), "ddPeriod", lcSession, "ddPeriod=All")
        ' Gives the base names of the listed PDFs in page order, for example "later,earlier".
        Dim lfFiles = Function(psPage As String) String.Join(",", Regex.Matches(psPage, ">(\w+)\.pdf<").Cast(Of Match)().Select(Function(pm) pm.Groups(1).Value))
        ' Before any click, the later file is listed first.
        Assert.Equal("later,earlier", lfFiles(lsPage))
        ' ctl01 is the grid's header row, and its ctl00 link is the Date header.
        lsPage = LoginSite.PostBack(lsTab, lsPage, "gridLinkedDocuments$ctl01$ctl00", lcSession)
        ' The first click puts the earlier file first.
        Assert.Equal("earlier,later", lfFiles(lsPage))
        ' A second click, posted from the sorted page, puts the later one first again.
        Assert.Equal("later,earlier", lfFiles(LoginSite.PostBack(lsTab, lsPage, "gridLinkedDocuments$ctl01$ctl00", lcSession)))
    End Sub

    ' The history tab lists the project's invoices with their payments, and the balance.
    <Fact>
    Public Sub TheHistoryTabListsTheProjectsInvoicesAndPayments()
        ' The history tab's URL has no project ID, so it relies on PC15TP3 being in the session.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP3")
        ' Clears the project's transactions, so the tab's total comes only from the rows below.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE ProjectID = 'PC15TP3'")
        ' The payment's date, 11/20, is what the tab shows next to it.
        LoginSite.Execute("INSERT OR REPLACE INTO Payment (PayID, PayDate, PayMethod) VALUES ('{15AE0000-0000-4000-8000-000000000001}', '2026-11-20 00:00:00', '1')")
        ' One invoice row of 500 and one row applying the payment's 200 to the same invoice number
        ' PC15-1.
        LoginSite.Execute("INSERT OR REPLACE INTO TransactionTable (TransactionID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, PayID, TransactionPayAmtApplied, ProjectID, ClientID, TransactionJointInv, TransactionManInv) VALUES " &
                          "('{15AF0000-0000-4000-8000-000000000001}', 'PC15-1', '2026-11-05 00:00:00', 500, NULL, NULL, 'PC15TP3', 'PC15TCLI', 0, 0), " &
                          "('{15AF0000-0000-4000-8000-000000000002}', 'PC15-1', NULL, NULL, '{15AE0000-0000-4000-8000-000000000001}', 200, 'PC15TP3', 'PC15TCLI', 0, 0)")
        ' Every tag becomes a space, so cell texts cannot run together.
        Dim lsPage As String = Regex.Replace(LoginSite.GetPage("ProjectCenter/frmProjCenterHistory.aspx", lcSession), "<[^>]*>", " ")
        ' After runs of whitespace are collapsed, the payment has to follow the invoice and be
        ' shown negated as -200.
        Assert.Matches("Invoice\s+11/5/2026\s+PC15-1\s+500\s.*?Payment\s+11/20/2026\s+PC15-1\s+-200\s", Regex.Replace(lsPage, "\s+", " "))
        ' The balance is 500 - 200 = 300, shown as currency.
        Assert.Contains("Total: $300.00", lsPage)
    End Sub

    ' The assignment tab assigns the checked employees to the project, shows them checked when it
    ' opens again, and takes off one that is unchecked.
    <Fact>
    Public Sub TheAssignmentTabAssignsAndTakesOffEmployees()
        ' PC15TP3's details are left in the session for the assignment tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP3")
        ' Called for the employees it creates, PC15TEE, PC15APR and PC15AP2, which the tab must
        ' list.
        fp_Entries("PC15TEE", "PC15TP3", "00000000010", "11", False)
        ' Clears the project's assignments, so only this test's saves count.
        LoginSite.Execute("DELETE FROM ProjectControl WHERE ProjectID = 'PC15TP3'")
        Const lsTab As String = "ProjectCenter/frmProjCenterProjectControl.aspx?projID=PC15TP3"
        ' Posts ddRows=400 so that every employee fits on one page and each box can be found.
        Dim lfOpen = Function() LoginSite.PostBack(lsTab, LoginSite.GetPage(lsTab, lcSession), "ddRows", lcSession, "ddRows=400")
        ' The name of the box in the row whose cell is the given employee.
        Dim lfBox = Function(psPage As String, psEmployee As String) Regex.Match(psPage, "<td>" & psEmployee & "</td>.*?name=""(GridProjectControl\$ctl\d+\$chkProjCtrl)""", RegexOptions.Singleline).Groups(1).Value
        Dim lsPage As String = lfOpen()
        ' Saves with PC15APR's and PC15AP2's boxes checked.
        LoginSite.PostBack(lsTab, lsPage, "lnkSave", lcSession, lfBox(lsPage, "PC15APR") & "=on", lfBox(lsPage, "PC15AP2") & "=on")
        ' Assigned employees are stored as ControlType 1 rows. Ordered by ControlID this gives
        ' "PC15AP2|PC15APR".
        Assert.Equal("PC15AP2|PC15APR", LoginSite.Scalar("SELECT GROUP_CONCAT(ControlID, '|') FROM (SELECT ControlID FROM ProjectControl WHERE ProjectID = 'PC15TP3' AND ControlType = 1 ORDER BY ControlID)"))
        ' The tab is opened again to check what it shows for saved assignments.
        lsPage = lfOpen()
        For Each lsEmployee As String In {"PC15AP2", "PC15APR"}
            ' Regex.Escape is needed because box names contain "$".
            Assert.Matches("name=""" & Regex.Escape(lfBox(lsPage, lsEmployee)) & """ checked=""checked""", lsPage)
        Next
        ' PC15TEE was never checked, so its box must not show checked.
        Assert.DoesNotMatch("name=""" & Regex.Escape(lfBox(lsPage, "PC15TEE")) & """ checked=""checked""", lsPage)
        ' Only PC15AP2's box is posted empty. PC15APR's box is left as the reopened page shows it,
        ' checked.
        LoginSite.PostBack(lsTab, lsPage, "lnkSave", lcSession, lfBox(lsPage, "PC15AP2") & "=")
        ' The unchecked employee is taken off, and PC15APR stays.
        Assert.Equal("PC15APR", LoginSite.Scalar("SELECT GROUP_CONCAT(ControlID, '|') FROM ProjectControl WHERE ProjectID = 'PC15TP3' AND ControlType = 1"))
    End Sub

    ' The allocation tab saves an employee's hours on an activity of the project, lists them, and
    ' updates and deletes the selected one.
    <Fact>
    Public Sub TheAllocationTabSavesListsUpdatesAndDeletesAllocations()
        ' PC15TP3's details are left in the session for the allocation tab.
        Dim lcSession As System.Net.CookieContainer = fc_DetailsOf("PC15TP3")
        ' Called for the employees, including PC15APR and PC15AP2.
        fp_Entries("PC15TEE", "PC15TP3", "00000000010", "11", False)
        ' The activity the allocations name.
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('PC15ACT', 'PC15 survey work', -1, 0)")
        ' Clears the project's allocations, so the final check sees only the ones this test
        ' leaves.
        LoginSite.Execute("DELETE FROM EmployeeProjectData WHERE ProjectID = 'PC15TP3'")
        Const lsTab As String = "ProjectCenter/frmProjCenterAllocateHrsUnits.aspx?projID=PC15TP3"
        ' The tab page is kept so the first New can post back from it.
        Dim lsPage As String = LoginSite.GetPage(lsTab, lcSession)
        For Each lsEmployee As String In {"PC15APR", "PC15AP2"}
            ' For each employee, the inner postback opens a new entry and the outer one saves 12
            ' hours on PC15ACT for December 2026.
            lsPage = LoginSite.PostBack(lsTab, LoginSite.PostBack(lsTab, lsPage, "lnkNew", lcSession), "lnkSave", lcSession, "txtEmployee=" & lsEmployee, "txtActivity=PC15ACT", "txtControlHours=12", "TxtStartDate=12/01/2026", "TxtEndDate=12/31/2026")
            Assert.Contains("Data saved successfully.", lsPage)
        Next
        ' The Select link of the row for the employee, project, activity and 12 hours.
        Dim lfRow = Function(psPage As String, psEmployee As String) Regex.Match(psPage, "(gridEmpControlData\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Select</a></td><td>" & psEmployee & "</td><td>PC15TP3</td><td>PC15ACT</td><td>12</td>").Groups(1).Value
        ' Selects PC15APR's allocation.
        lsPage = LoginSite.PostBack(lsTab, lsPage, lfRow(lsPage, "PC15APR"), lcSession)
        ' Only the hours are changed, to 20.
        lsPage = LoginSite.PostBack(lsTab, lsPage, "lnkUpdate", lcSession, "txtControlHours=20")
        Assert.Contains("Data Updated successfully.", lsPage)
        ' PC15AP2's row, still at 12 hours, is found on the page after the update, selected, and
        ' then deleted.
        lsPage = LoginSite.PostBack(lsTab, LoginSite.PostBack(lsTab, lsPage, lfRow(lsPage, "PC15AP2"), lcSession), "lnkDelete", lcSession)
        ' The remaining allocation stores the activity in ID, 20.0 units, and the start date
        ' 12/01/2026 as "2026-12-01 00:00:00".
        Assert.Equal("PC15APR|PC15ACT|20.0|2026-12-01 00:00:00", LoginSite.Scalar("SELECT GROUP_CONCAT(EmployeeID || '|' || ID || '|' || Units || '|' || StartDate) FROM EmployeeProjectData WHERE ProjectID = 'PC15TP3'"))
    End Sub

    ' The inbox's Delete hides the checked messages from it, deletes outright one that its sender
    ' has already deleted, and asks for a message when none is checked.
    <Fact>
    Public Sub TheInboxDeletesTheCheckedMessages()
        ' A fresh login as the supervisor, the addressee of both messages.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' "PC15 second" has DeleteStatus 0 and "PC15 third" has DeleteStatus 1.
        For Each lsMessage As String() In {New String() {"{15AA0000-0000-4000-8000-0000000000F2}", "PC15 second", "0"}, New String() {"{15AA0000-0000-4000-8000-0000000000F3}", "PC15 third", "1"}}
            ' The array's three items fill @p0 to @p2, for the ID, the text and the status.
            LoginSite.Execute("INSERT OR REPLACE INTO MessageTable (MessageID, MessageDate, MessageFrom, MessageTo, Message, MessageReaded, HasLinkedFiles, DeleteStatus) " &
                              "VALUES (@p0, '2027-01-01 10:00:00', 'PC15EMP', 'SUPERVISOR', @p1, 0, 0, @p2)", lsMessage)
        Next
        ' The inbox page, both fetched and posted back.
        Const lsList As String = "Message/MessageList.aspx"
        ' The checkbox names are read from this page.
        Dim lsPage As String = LoginSite.GetPage(lsList, lcSession)
        ' Each row's box posted as the user leaves it (PostBack takes the "checked" in its onclick
        ' script for the attribute), the two messages' boxes checked.
        Dim lfBoxes = Function(psChecked As String())
                          ' For each text, finds the name of the select box in the same row. The
                          ' tempered "(?:(?!</tr>).)*?" stops the match at the row's end.
                          Dim lsMine As String() = psChecked.Select(Function(t) Regex.Match(lsPage, "name=""(gridMessage\$ctl\d+\$chkSelect)""(?:(?!</tr>).)*?>" & t & "<", RegexOptions.Singleline).Groups(1).Value).ToArray()
                          ' Every select box on the page is posted, "=on" for the chosen rows and
                          ' "=" for the rest, so no box keeps a checked state from the page.
                          Return Regex.Matches(lsPage, "name=""(gridMessage\$ctl\d+\$chkSelect)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value & If(lsMine.Contains(m.Groups(1).Value), "=on", "=")).ToArray()
                      End Function
        ' With every box posted empty, Delete has to ask for a selection.
        Assert.Contains("Please select message(s)", LoginSite.PostBack(lsList, lsPage, "lnkDelete", lcSession, lfBoxes({})))
        ' Both chosen rows are counted in the answer.
        Assert.Contains("2 Message(s) deleted successfully.", LoginSite.PostBack(lsList, lsPage, "lnkDelete", lcSession, lfBoxes({"PC15 second", "PC15 third"})))
        ' A message with status 0 is hidden by setting status 2.
        Assert.Equal("2", LoginSite.Scalar("SELECT DeleteStatus FROM MessageTable WHERE Message = 'PC15 second'"))
        ' A message already at status 1 is removed outright.
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM MessageTable WHERE Message = 'PC15 third'"))
    End Sub

    ' The calendar (a feature of employees, not of the supervisor) sends an event to the company
    ' database as the employee's time entry, through its page method, and answers success with the
    ' entry's ID; the event sent again updates the entry.
    <Fact>
    Public Sub TheCalendarSendsAnEventAsATimeEntry()
        ' Called only to seed the project, and its supervisor session is dropped.
        fc_LoggedIn()
        ' The calendar's employee, with a LoginID so it can log in.
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub, EmpBillRate, EmpCostRate) VALUES ('PC15CAL', 'PC15CAL', 'Cal', 'PC15CAL', 'Active', 0, 100, 50)")
        ' Clears the employee's security rows, so the insert below is the only module 0 row.
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'PC15CAL'")
        ' The module 0 settings begin with the encrypted password, followed by "|1|". The login
        ' below uses the same plain password, "cal15".
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'PC15CAL', @p0)", WebSuite.mdlEncryption.DoEncrypt("cal15") & "|1|")
        ' The activity the event names.
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('PC15ACT', 'PC15 survey work', -1, 0)")
        ' Clears the employee's time entries, so the single-row lookups below find this test's
        ' entry.
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'PC15CAL'")
        ' The login as the employee the calendar belongs to.
        Dim lcSession As System.Net.CookieContainer = LoginSite.LoggedIn("PC15CAL", "cal15")
        ' The calendar page has to open for this login before its page method is called.
        Dim lsPage As String = LoginSite.GetPage("CalendarMainView.aspx", lcSession)
        Assert.Contains("<form", lsPage)
        ' An empty teid asks for a new entry. The event carries the project, the activity, and a
        ' duration of 2.
        Dim lsAnswer As String = fs_PageMethod("CalendarMainView.aspx/SendToBillQuickDatabase", "{""improperEvent"":{""id"":""PC15EV1"",""teid"":"""",""title"":""Site survey"",""description"":""PC15 calendar survey"",""startDate"":""12/10/2026"",""endDate"":""12/10/2026"",""duration"":2,""project_id"":""PC15TP3"",""employee_id"":""PC15CAL"",""activity_id"":""PC15ACT"",""tedate"":""\/Date(1796860800000)\/"",""startTime"":""9:00 AM"",""endTime"":""11:00 AM"",""billable"":true,""approved"":false,""notes"":"""",""chkMatchByName"":false}}", lcSession)
        ' The single time entry of the employee, read back to learn its ID.
        Dim lsTEID As String = LoginSite.Scalar("SELECT TEID FROM TimeEntry WHERE EmployeeID = 'PC15CAL'")
        ' The answer names the insert and the entry's ID with its braces trimmed and in lower
        ' case. A stored "{ABC-...}" is answered as "abc-...".
        Assert.Equal("{""d"":""TimeEntrySuccess:Insert:" & lsTEID.Trim("{"c, "}"c).ToLower() & """}", lsAnswer)
        ' The entry gets the event's project, activity, the duration of 2 as its hours, the date
        ' 12/10/2026, and the description.
        Assert.Equal("PC15TP3|PC15ACT|2.0|2026-12-10 00:00:00|PC15 calendar survey", LoginSite.Scalar("SELECT ProjectID || '|' || ActivityID || '|' || TEHours || '|' || TEDate || '|' || TEDescription FROM TimeEntry WHERE EmployeeID = 'PC15CAL'"))
        ' Sent again with the entry's ID, the longer event updates the entry.
        lsAnswer = fs_PageMethod("CalendarMainView.aspx/SendToBillQuickDatabase", "{""improperEvent"":{""id"":""PC15EV1"",""teid"":""" & lsTEID.Trim("{"c, "}"c) & """,""title"":""Site survey"",""description"":""PC15 calendar survey"",""startDate"":""12/10/2026"",""endDate"":""12/10/2026"",""duration"":3,""project_id"":""PC15TP3"",""employee_id"":""PC15CAL"",""activity_id"":""PC15ACT"",""tedate"":""\/Date(1796860800000)\/"",""startTime"":""9:00 AM"",""endTime"":""12:00 PM"",""billable"":true,""approved"":false,""notes"":"""",""chkMatchByName"":false}}", lcSession)
        ' With teid set, the answer reports an update.
        Assert.StartsWith("{""d"":""TimeEntrySuccess:Update:", lsAnswer)
        ' Still one entry, now with the longer event's 3 hours.
        Assert.Equal("1|3.0", LoginSite.Scalar("SELECT COUNT(*) || '|' || MAX(TEHours) FROM TimeEntry WHERE EmployeeID = 'PC15CAL'"))
    End Sub

    ' The security profile window (NSS), for the employee the security page shows, saves that
    ' employee's settings of each module under the profile's name and lists the profile.
    <Fact>
    Public Sub TheSecurityProfileWindowSavesTheEmployeesSettingsAsAProfile()
        ' A fresh login as the supervisor, who opens the security pages.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The employee whose settings will become the profile.
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub) VALUES ('PC15SEC', 'PC15SEC', 'Sec', 'PC15SEC', 'Active', 0)")
        ' Clears the employee's security rows, so module 8's row below is the one the profile
        ' copies.
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID = 'PC15SEC'")
        ' Settings for module 8 only.
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (8, 'PC15SEC', '|1|0|1|')")
        ' Removes the profile left by an earlier run.
        LoginSite.Execute("DELETE FROM EmpSecurityTemplate WHERE SettingName = 'PC15PROF'")
        Const lsSecurity As String = "Security/FrmSecurity.aspx"
        ' Posting txtEmployee as its own event target chooses the employee on the security page,
        ' in this session.
        LoginSite.PostBack(lsSecurity, LoginSite.GetPage(lsSecurity, lcSession), "txtEmployee", lcSession, "txtEmployee=PC15SEC")
        ' NSS's Save stores the chosen employee's settings under the name in txtTemplate.
        Dim lsPage As String = LoginSite.PostBack("NSS.aspx", LoginSite.GetPage("NSS.aspx", lcSession), "lnkSave", lcSession, "txtTemplate=PC15PROF")
        ' After saving, the profile list shows the new profile as selected.
        Assert.Matches("<option selected=""selected"" value=""PC15PROF"">", lsPage)
        ' Module 8's settings are copied verbatim into the profile.
        Assert.Equal("|1|0|1|", LoginSite.Scalar("SELECT Settings FROM EmpSecurityTemplate WHERE SettingName = 'PC15PROF' AND ModuleID = 8"))
        ' More than one row means the profile holds settings for other modules as well as module
        ' 8.
        Assert.True(CInt(LoginSite.Scalar("SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName = 'PC15PROF'")) > 1)
    End Sub

    ' The quick summary (GetSummary, for the employee its caller names) adds up the employee's
    ' billed and unbilled hours of the month.
    <Fact>
    Public Sub TheQuickSummaryAddsUpTheMonthsHours()
        ' A fresh login as the supervisor, who opens the summary.
        Dim lcSession As System.Net.CookieContainer = fc_LoggedIn()
        ' The first day of the current month, so the entries fall within "Month" on any day the
        ' test runs.
        Dim lsFirst As String = New Date(Date.Today.Year, Date.Today.Month, 1).ToString("yyyy-MM-dd 00:00:00")
        ' Clears the employee's entries, so the sums come only from the two rows below.
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'PC15SUM'")
        ' 4 hours with bill status N and 1.5 hours with P.
        LoginSite.Execute("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillStatus) VALUES " &
                          "('{15AB0000-0000-4000-8000-000000000401}', 'PC15SUM', 'PC15TP3', 'PC15ACT', @p0, 4, '4', 'N'), ('{15AB0000-0000-4000-8000-000000000402}', 'PC15SUM', 'PC15TP3', 'PC15ACT', @p0, 1.5, '1.5', 'P')", lsFirst)
        ' The employee is named in the path argument.
        Dim lsPage As String = LoginSite.GetPage("GetSummary.aspx?path=PC15SUM", lcSession)
        ' The P entry is summed as billed (1.50) and the N entry as unbilled (4.00), each shown
        ' with two decimals.
        Assert.Matches("<td>Month</td><td class='Billed' align='center'>1.50</td><td class='UnBilled' align='center'>4.00</td>", lsPage)
    End Sub

End Class
