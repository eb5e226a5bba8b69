' The AJAX engines as the pages' scripts call them, the find page, the linked documents, the report
' list and its security, and the auto-complete list, through the running site behind the
' login. The test data uses IDs that begin with E18.
<Collection("Site")>
Public Class EnginesSiteTests

    ''' <summary>
    ''' The shared site fixture passed into the constructor; the tests use it both for direct SQL
    ''' (Execute, Scalar) and for HTTP requests (GetPage, PostBack, PostBackTo).
    ''' </summary>
    Private ReadOnly LoginSite As LoginSite
    ''' <summary>
    ''' Cookies of the supervisor login; passing the same container to every request keeps them in
    ''' one server session, which several tests need because one request stores lists or choices
    ''' that a later request reads.
    ''' </summary>
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        ' Runs once per test, since xUnit builds a new instance of the class for each test, so
        ' each test starts from a fresh supervisor login.
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    ' The postback target of the grid link whose text is psText.
    Private Shared Function LinkTarget(ByVal psPage As String, ByVal psBefore As String) As String
        ' psBefore is spliced into the pattern as regex text, not escaped, so callers may pass
        ' fragments such as [^<]*. The match needs the encoded __doPostBack('target','') call
        ' followed at once by the tag close and psBefore; with no match the result is an empty
        ' string.
        Return Regex.Match(psPage, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">" & psBefore).Groups(1).Value
    End Function

    ' Auto-complete list: two entries are saved (a taken ID gets the page's message), the selected
    ' one is updated and a ticked one deleted.
    <Fact>
    Public Sub AutoCompleteEntriesAreSavedUpdatedAndDeleted()
        ' The class has no cleanup after tests, so leftovers from an earlier run are cleared
        ' before the saves.
        LoginSite.Execute("DELETE FROM AutoComplete WHERE ACompID LIKE 'e18%'")
        ' Each PostBack takes the previous page's HTML, the event target, the session and extra
        ' name=value form fields; e18one is posted without chkEditIsShared, e18two with it ticked.
        Dim lsPage As String = LoginSite.PostBack("AutoComplete.aspx", LoginSite.GetPage("AutoComplete.aspx", mcSession), "lnkSave", mcSession, "txtAutoCompID=e18one", "txtAutoCompText=First phrase")
        lsPage = LoginSite.PostBack("AutoComplete.aspx", lsPage, "lnkSave", mcSession, "txtAutoCompID=e18two", "txtAutoCompText=Second phrase", "chkEditIsShared=on")
        ' The inner ORDER BY fixes the order group_concat sees, and the shared flag reads 0 for
        ' unticked, -1 for ticked: e18one|First phrase|0,e18two|Second phrase|-1.
        Assert.Equal("e18one|First phrase|0,e18two|Second phrase|-1", LoginSite.Scalar("SELECT group_concat(ACompID || '|' || ACompText || '|' || IsShared) FROM (SELECT * FROM AutoComplete WHERE ACompID LIKE 'e18%' ORDER BY ACompID)"))
        ' Only the answer is checked; lsPage keeps the page from before this duplicate save, so
        ' the next postback does not carry its state.
        Assert.Contains("already exists", LoginSite.PostBack("AutoComplete.aspx", lsPage, "lnkSave", mcSession, "txtAutoCompID=e18two", "txtAutoCompText=Again"))
        ' The trailing "<" ties the match to link text that is exactly e18two.
        lsPage = LoginSite.PostBack("AutoComplete.aspx", lsPage, LinkTarget(lsPage, "e18two<"), mcSession)
        Assert.Contains("value=""e18two""", lsPage)
        ' Only the text is posted; the selection made by the previous postback decides which row
        ' the save changes, so e18two is updated, not added again.
        lsPage = LoginSite.PostBack("AutoComplete.aspx", lsPage, "lnkSave", mcSession, "txtAutoCompText=Second changed")
        Assert.Equal("Second changed", LoginSite.Scalar("SELECT ACompText FROM AutoComplete WHERE ACompID = 'e18two'"))
        ' Row controls share the grid's ctlNN prefix, found here from the checkbox in the row
        ' whose next cell reads e18one.
        Dim lsRow As String = Regex.Match(lsPage, "name=""(gridAutoComp\$ctl\d+)\$chkSelected"" /></td><td>e18one<").Groups(1).Value
        ' The delete button of that row is the target, and its checkbox is ticked in the same
        ' post.
        Assert.Contains("Selected row(s) deleted successfully.", LoginSite.PostBack("AutoComplete.aspx", lsPage, lsRow & "$imgDeleteButton", mcSession, lsRow & "$chkSelected=on"))
        Assert.Equal("e18two", LoginSite.Scalar("SELECT group_concat(ACompID) FROM AutoComplete WHERE ACompID LIKE 'e18%'"))
    End Sub

    ' The to-do script's project-control call fills the session's lists for the employee and
    ' project (a project outside them is named), and ActEngine answers the typed start of an
    ' activity from that list.
    <Fact>
    Public Sub ActEngineAnswersFromTheListTheAjaxFunctionsFill()
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('E18DES', 'Design', -1, 0), ('E18DRW', 'Drawing', 0, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('E18P1', 'Office', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('E18EMP', 'Eve', 'Engine', 'Active', 0)")
        ' The unknown project comes first and is refused; the call with E18P1 then fills the
        ' session lists ActEngine reads.
        Assert.Equal("projectid_not_found", LoginSite.GetPage("MultiPurposeAJAXFunctions.aspx?operation=SETPROJECTCONTROLTODO&currentEmployeeID=E18EMP&currentProjectID=E18NONE", mcSession))
        Assert.Equal("success", LoginSite.GetPage("MultiPurposeAJAXFunctions.aspx?operation=SETPROJECTCONTROLTODO&currentEmployeeID=E18EMP&currentProjectID=E18P1", mcSession))
        ' The request names no employee or project, only the session list in SnName, so the answer
        ' depends on the earlier call having used the same session.
        Assert.Equal("[{""ID"":""E18DES |. Design |. B""},{""ID"":""E18DRW |. Drawing |. NB""}]",
                     LoginSite.GetPage("ServerEngines/ActEngine.aspx?ids=E18D&SnName=TasksActivityTableAJAX", mcSession))
    End Sub

    ' The AJAX functions store what the scripts send: the ticked and unticked projects' selection
    ' flags, and a project's standard invoice template.
    <Fact>
    Public Sub AjaxFunctionsStoreSelectionFlagsAndTheInvoiceTemplate()
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, SelectionFlag) VALUES ('E18P1', 'Office', 'Active', 0), ('E18P2', 'Shed', 'Active', -1)")
        Assert.Equal("success", LoginSite.GetPage("MultiPurposeAJAXFunctions.aspx?operation=POSTUPDATESELECTIONFLAG&action=ADD&ProjectIds=E18P1&UncheckedProjectIds=E18P2", mcSession))
        ' Ordered by ProjectID: E18P1 now -1 (ticked), E18P2 now 0 (unticked).
        Assert.Equal("-1,0", LoginSite.Scalar("SELECT group_concat(SelectionFlag) FROM (SELECT SelectionFlag FROM Project WHERE ProjectID IN ('E18P1', 'E18P2') ORDER BY ProjectID)"))
        Assert.Equal("Invoice Template Updated", LoginSite.GetPage("MultiPurposeAJAXFunctions.aspx?operation=UPDATEINVOICETEMPLATE&pIsInvStandardJointOrManual=Standard%20Invoice&pNewInvTemplate=E18%20Plain.rpt&pProjectID=E18P1", mcSession))
        Assert.Equal("E18 Plain.rpt", LoginSite.Scalar("SELECT ProjectInvoiceFile FROM Project WHERE ProjectID = 'E18P1'"))
    End Sub

    ' A to-do's time is saved as a time entry through FP_SAVETODO_TE; a project that forbids entries
    ' answers with the rule's message and nothing is saved.
    <Fact>
    Public Sub AToDosTimeIsSavedAsATimeEntry()
        LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('E18DES', 'Design', -1, 0)")
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('E18TD', 'Tod', 'Do', 'Active', 0)")
        ' The two projects differ only in PreventTEEL, set to -1 on E18TP2.
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ProjectStatus, NoTax, ProjectConType, AutoApproveTE, ACRateSwitch, PreventTEEL) VALUES ('E18TP1', 'Open', 'Active', 0, 'Hourly', 0, 0, 0), ('E18TP2', 'Locked', 'Active', 0, 'Hourly', 0, 0, -1)")
        LoginSite.Execute("DELETE FROM TimeEntry WHERE EmployeeID = 'E18TD'")
        ' The project ID is left last so one call string serves both projects; the date 12/10/2026
        ' is read month first and stored as 2026-12-10.
        Const lsCall As String = "MultiPurposeAJAXFunctions.aspx?operation=FP_SAVETODO_TE&pTEdate=12/10/2026&pEmployeeID=E18TD&pActivityID=E18DES&paHours=2.5&pDescription=E18%20todo&pMemo=m&pProjectID="
        Assert.Contains("Prevent Time Entry/Expense Entry rule has been set for this project", LoginSite.GetPage(lsCall & "E18TP2", mcSession))
        Assert.Equal("true", LoginSite.GetPage(lsCall & "E18TP1", mcSession))
        Assert.Equal("E18TP1|E18DES|2.5|ToDo : E18 todo|2026-12-10", LoginSite.Scalar("SELECT group_concat(ProjectID || '|' || ActivityID || '|' || TEHours || '|' || TEDescription || '|' || substr(TEDate, 1, 10)) FROM TimeEntry WHERE EmployeeID = 'E18TD'"))
    End Sub

    ' The project's group list comes back as check boxes, the project's own group ticked.
    <Fact>
    Public Sub AjaxFunctionsListTheProjectGroupsWithTheProjectsTicked()
        LoginSite.Execute("INSERT OR REPLACE INTO ProjectGroup (PGID, PGName, isInactive) VALUES ('E18PGA', 'A', 0), ('E18PGB', 'B', 0)")
        ' Earlier group links of E18P1 are removed so only E18PGB should come back ticked.
        LoginSite.Execute("DELETE FROM ProjectGroupDetail WHERE ProjectID = 'E18P1'")
        LoginSite.Execute("INSERT INTO ProjectGroupDetail (PGDetailID, PGID, ProjectID) VALUES ('{E1800000-0000-4000-8000-000000000C01}', 'E18PGB', 'E18P1')")
        Dim lsList As String = LoginSite.GetPage("MultiPurposeAJAXFunctions.aspx?operation=GETPROJECTGROUPDATA&ProjectGroupID=E18&ProjectID=E18P1", mcSession)
        Assert.Matches("type=""checkbox""[^>]*value=""E18PGA""", lsList)
        Assert.Matches("checked=""checked"" value=""E18PGB""", lsList)
        Assert.DoesNotMatch("checked=""checked"" value=""E18PGA""", lsList)
    End Sub

    ' A security profile saved over an existing one (the profile window, opened from an employee's
    ' security) is given, through the AJAX call its script makes, to the employees who have it;
    ' answered No, those employees get custom security instead.
    <Fact>
    Public Sub AProfileSavedOverIsGivenToItsEmployees()
        ' E18SRC has custom security and is the source; E18TGT has the profile E18 Prof, the name
        ' the save goes over.
        LoginSite.Execute("INSERT OR REPLACE INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub, EmpNSS) VALUES ('E18SRC', 'E18SRC', 'S', 'Src', 'Active', 0, 'Custom'), ('E18TGT', 'E18TGT', 'T', 'Tgt', 'Active', 0, 'E18 Prof')")
        LoginSite.Execute("DELETE FROM SecurityTable WHERE EmployeeID IN ('E18SRC', 'E18TGT')")
        ' The module 0 rows hold each employee's own header and the module 3 rows hold settings,
        ' all different so the copy can be seen.
        LoginSite.Execute("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (0, 'E18SRC', 'pw1|1|'), (3, 'E18SRC', '1|0|1|0|'), (0, 'E18TGT', 'pw2|1|'), (3, 'E18TGT', '1|1|1|1|')")
        ' Requested only for its effect on the session, which decides whose security the profile
        ' window saves; the page is discarded.
        LoginSite.GetPage("Security/FrmSecurity.aspx?FromEmployee=True&EmployeeID=E18SRC", mcSession)
        ' The overwrite field is set to 1, so saving over the existing name leads to the script
        ' call checked on the next line.
        Dim lsPage As String = LoginSite.PostBack("NSS.aspx", LoginSite.GetPage("NSS.aspx", mcSession), "lnkSave", mcSession, "txtTemplate=E18 Prof", "hddOverwriteTemplate=1")
        Assert.Contains("UpdateEmployeeSecurity('SAVE_TEMPLATE','E18 Prof')", lsPage)
        ' Posted straight to the AJAX page with no page HTML or target, as the script sends it;
        ' YES gives the profile to its employees.
        LoginSite.PostBack("MultiPurposeAJAXFunctions.aspx?operation=UPDATEEMPLOYEESECURITY", "", "", mcSession, "pOperation=SAVE_TEMPLATE", "yesNo=YES")
        ' E18TGT keeps its own header pw2|1| but takes E18SRC's module 3 settings 1|0|1|0|.
        Assert.Equal("pw2|1|,1|0|1|0|", LoginSite.Scalar("SELECT group_concat(Settings) FROM (SELECT Settings FROM SecurityTable WHERE EmployeeID = 'E18TGT' ORDER BY ModuleID)"))
        LoginSite.PostBack("NSS.aspx", LoginSite.GetPage("NSS.aspx", mcSession), "lnkSave", mcSession, "txtTemplate=E18 Prof", "hddOverwriteTemplate=1")
        LoginSite.PostBack("MultiPurposeAJAXFunctions.aspx?operation=UPDATEEMPLOYEESECURITY", "", "", mcSession, "pOperation=SAVE_TEMPLATE", "yesNo=NO")
        ' Answered NO, the employee who had the profile is marked Custom instead.
        Assert.Equal("Custom", LoginSite.Scalar("SELECT EmpNSS FROM Employee WHERE EmployeeID = 'E18TGT'"))
    End Sub

    ' The list window pages the activity list that ListHandler built: page 2 goes on after page 1's
    ' thirty rows.
    <Fact>
    Public Sub JayListPagesTheListTheHandlerBuilt()
        ' Thirty-five activities is more than one page of thirty; the "00" format makes E18A01 to
        ' E18A35 sort by number in ordinal order.
        For liActivity As Integer = 1 To 35
            LoginSite.Execute("INSERT OR REPLACE INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES (@p0, 'Paged', -1, 0)", "E18A" & liActivity.ToString("00"))
        Next
        ' ListHandler builds the list and answers with its first page; the IDs are pulled from its
        ' JSON "ID" fields.
        Dim lsFirst As String() = Regex.Matches(LoginSite.GetPage("ListHandler.ashx?txtBx=3&ReqObj=0&flts=True&reqtextbxName=txtActivity", mcSession), """ID"":""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        ' Only the page number is sent, so this reads the list the previous request stored in the
        ' session.
        Dim lsPage2 As String = LoginSite.GetPage("JAY_List.ashx?PageNumber=2", mcSession)
        Dim lsSecond As String() = Regex.Matches(lsPage2, """ID"":""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
        Assert.Equal(30, lsFirst.Length)
        Assert.Contains("""PageData"":""", lsPage2)
        Assert.NotEmpty(lsSecond)
        ' Other activities may be listed too, so only the order across the page break is checked;
        ' the message shows both IDs on failure.
        Assert.True(String.CompareOrdinal(lsFirst.Last(), lsSecond.First()) < 0, lsFirst.Last() & " / " & lsSecond.First())
    End Sub

    ' Find: choosing a table lists its fields; a search over all fields without a keyword gets the
    ' page's message; a search goes on to the result page, which no file of the program holds.
    <Fact>
    Public Sub TheFindPageListsFieldsAndSearches()
        ' Posting the list box as the target stands for choosing Client, which reloads the field
        ' list.
        Dim lsPage As String = LoginSite.PostBack("Wbfrm_Find.aspx", LoginSite.GetPage("Wbfrm_Find.aspx", mcSession), "lb_DataTables", mcSession, "lb_DataTables=Client")
        Assert.Contains("value=""ClientCompany""", lsPage)
        Assert.Contains("Please make sure you have entered the keyword", LoginSite.PostBack("Wbfrm_Find.aspx", lsPage, "cmdSearch", mcSession, "chk_optall=All"))
        ' The first field's box is ticked with keyword E18; only the result page's name in the
        ' answer is checked.
        Assert.Contains("Wbfrm_result.aspx", LoginSite.PostBack("Wbfrm_Find.aspx", lsPage, "cmdSearch", mcSession, "ckb_1=on", "txt_keyword1=E18"))
    End Sub

    ' Report list: an empty file name gets the page's message; two custom reports are saved, a file
    ' already listed is refused, the selected report is updated and deleted.
    <Fact>
    Public Sub ReportListSavesUpdatesAndDeletesCustomReports()
        LoginSite.Execute("DELETE FROM ReportList WHERE ReportName LIKE 'E18%'")
        Dim lsPage As String = LoginSite.GetPage("ReportList.aspx", mcSession)
        ' A save with no fields posted at all.
        Assert.Contains("ReportFile Name is a required field", LoginSite.PostBack("ReportList.aspx", lsPage, "lnkSave", mcSession))
        lsPage = LoginSite.PostBack("ReportList.aspx", lsPage, "lnkSave", mcSession, "txtReportName=E18 Sales", "txtReportFile=e18sales.rpt", "txtGroupName=E18G")
        lsPage = LoginSite.PostBack("ReportList.aspx", lsPage, "lnkSave", mcSession, "txtReportName=E18 Costs", "txtReportFile=e18costs.rpt", "txtGroupName=E18G")
        Assert.Contains("Alraedy exists", LoginSite.PostBack("ReportList.aspx", lsPage, "lnkSave", mcSession, "txtReportName=E18 Again", "Textbox1=e18sales.rpt"))
        Assert.Equal("2", LoginSite.Scalar("SELECT COUNT(*) FROM ReportList WHERE ReportName LIKE 'E18%' AND isSystemReport = 0"))
        ' The pattern skips one cell between the Select link and the report name.
        lsPage = LoginSite.PostBack("ReportList.aspx", lsPage, LinkTarget(lsPage, "Select</a></td><td>[^<]*</td><td>E18 Costs<"), mcSession)
        LoginSite.PostBack("ReportList.aspx", lsPage, "lnkUpdate", mcSession, "txtGroupName=E18H")
        Assert.Equal("E18H", LoginSite.Scalar("SELECT ReportGroup FROM ReportList WHERE ReportName = 'E18 Costs'"))
        ' The list is fetched afresh before the next selection.
        lsPage = LoginSite.GetPage("ReportList.aspx", mcSession)
        lsPage = LoginSite.PostBack("ReportList.aspx", lsPage, LinkTarget(lsPage, "Select</a></td><td>[^<]*</td><td>E18 Sales<"), mcSession)
        LoginSite.PostBack("ReportList.aspx", lsPage, "lnkDelete", mcSession)
        ' After deleting E18 Sales only E18 Costs is left.
        Assert.Equal("E18 Costs", LoginSite.Scalar("SELECT group_concat(ReportName) FROM ReportList WHERE ReportName LIKE 'E18%'"))
    End Sub

    ' Report security, from the security page's link: an unticked report is saved as denied to the
    ' employee, and ticked again it is allowed.
    <Fact>
    Public Sub ReportSecuritySavesTheUntickedReportsAsDenied()
        LoginSite.Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportFileName, ReportGroup, isSystemReport) VALUES ('{E1800000-0000-4000-8000-0000000000A1}', 'E18 Report A', 'e18a.rpt', 'E18G', 0), ('{E1800000-0000-4000-8000-0000000000B2}', 'E18 Report B', 'e18b.rpt', 'E18G', 0)")
        LoginSite.Execute("DELETE FROM ReportControl WHERE EmployeeID = 'E18SEC'")
        Const lsUrl As String = "ReportList/ReportSecurity.aspx?VWBY=E18SEC&Label=Employee"
        ' 500 rows per page puts every report on one page.
        Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "ddRows", mcSession, "ddRows=500")
        ' From the report's name, the lazy match stops at the first ChkAsn box before the next
        ' row, so it is the box of that row.
        Dim lsBox As String = Regex.Match(lsPage, ">E18 Report B<(?:(?!<tr).)*?name=""([^""]*ChkAsn)""", RegexOptions.Singleline).Groups(1).Value
        ' Renaming the box in the page keeps PostBack from sending it under its own name, as a
        ' browser leaves out an unticked box.
        lsPage = LoginSite.PostBack(lsUrl, lsPage.Replace("name=""" & lsBox & """", "name=""unticked"""), "lnkSave", mcSession)
        Assert.Equal("{E1800000-0000-4000-8000-0000000000B2}", LoginSite.Scalar("SELECT group_concat(ReportID) FROM ReportControl WHERE EmployeeID = 'E18SEC'"))
        ' The page returned after the save shows that report's box unticked.
        Assert.DoesNotMatch("name=""" & Regex.Escape(lsBox) & """[^>]*checked", lsPage)
        ' Posting the box as on ticks it again, which removes the denial.
        LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, lsBox & "=on")
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM ReportControl WHERE EmployeeID = 'E18SEC'"))
    End Sub

    ' Opened for security profiles (the security page's list shows profiles), the denied report is
    ' saved under each profile's name, two profiles denying the same report.
    <Fact>
    Public Sub ReportSecuritySavesAProfilesDeniedReports()
        LoginSite.Execute("INSERT OR REPLACE INTO ReportList (ReportID, ReportName, ReportFileName, ReportGroup, isSystemReport) VALUES ('{E1800000-0000-4000-8000-0000000000B3}', 'E18 Report C', 'e18c.rpt', 'E18G', 0)")
        ' Cleared by setting name, since profile rows are filed under the profile's name.
        LoginSite.Execute("DELETE FROM ReportControl WHERE SettingName LIKE 'E18%'")
        ' Opened first so the session holds the security page's profile view, from which the
        ' report window is opened.
        LoginSite.GetPage("Security/FrmSecurity.aspx", mcSession)
        For Each lsProfile As String In {"E18 One", "E18 Two"}
            ' The profile name is escaped, its space becoming %20.
            Dim lsUrl As String = "ReportList/ReportSecurity.aspx?VWBY=" & Uri.EscapeDataString(lsProfile) & "&Label=Security%20Profiles"
            Dim lsPage As String = LoginSite.PostBack(lsUrl, LoginSite.GetPage(lsUrl, mcSession), "ddRows", mcSession, "ddRows=500")
            Dim lsBox As String = Regex.Match(lsPage, ">E18 Report C<(?:(?!<tr).)*?name=""([^""]*ChkAsn)""", RegexOptions.Singleline).Groups(1).Value
            LoginSite.PostBack(lsUrl, lsPage.Replace("name=""" & lsBox & """", "name=""unticked"""), "lnkSave", mcSession)
        Next
        ' The part after each bar is empty, so the rows keep an empty EmployeeID rather than a
        ' NULL, which would drop them from group_concat.
        Assert.Equal("E18 One|,E18 Two|", LoginSite.Scalar("SELECT group_concat(SettingName || '|' || EmployeeID) FROM (SELECT * FROM ReportControl WHERE ReportID = '{E1800000-0000-4000-8000-0000000000B3}' ORDER BY SettingName)"))
    End Sub

    ' Linked documents, viewed by client for one client ID: a description is saved, and deleting
    ' the client's last file clears its attachment mark.
    <Fact>
    Public Sub LinkedDocumentsSaveADescriptionAndDelete()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status, HasLinkedFiles) VALUES ('E18C1', 'E one', 'Active', -1)")
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE LinkedRecordID = 'E18C1'")
        LoginSite.Execute("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, EmployeeID, LastUpdated) VALUES " &
                          "('{E1800000-0000-4000-8000-0000000000D1}', 'E18C1', 4, 'webdocs/e18a.txt', 'E18 first', 'SUPERVISOR', @p0), ('{E1800000-0000-4000-8000-0000000000D2}', 'E18C1', 4, 'webdocs/e18b.txt', 'E18 second', 'SUPERVISOR', @p0)",
                          Date.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Const lsUrl As String = "FileAttach/LinkedDocuments.aspx"
        Dim lsPage As String = LoginSite.GetPage(lsUrl, mcSession)
        ' Takes the value of the fifth option (index 4 counts from zero) of the ddViewBy list.
        Dim lsClient As String = Regex.Matches(Regex.Match(lsPage, "<select name=""ddViewBy"".*?</select>", RegexOptions.Singleline).Value, "value=""([^""]*)""")(4).Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "ddViewBy", mcSession, "ddViewBy=" & lsClient, "ddPeriod=This Month")
        ' From and To are the same ID so only this client's files are listed.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkRefresh", mcSession, "txtFrom=E18C1", "txtTo=E18C1")
        Dim lsRows As MatchCollection = Regex.Matches(lsPage, "name=""(gridLinkedDocuments\$ctl\d+)\$txtDescription""")
        Assert.Equal(2, lsRows.Count)
        ' The row's first control saves the description posted with it.
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsRows(0).Groups(1).Value & "$ctl00", mcSession, lsRows(0).Groups(1).Value & "$txtDescription=E18 renamed")
        Assert.Equal("1", LoginSite.Scalar("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = 'E18C1' AND Description = 'E18 renamed'"))
        lsPage = LoginSite.PostBack(lsUrl, lsPage, lsRows(0).Groups(1).Value & "$ctl01", mcSession)
        ' One file remains after the first delete, so the client stays marked.
        Assert.Equal("True", LoginSite.Scalar("SELECT HasLinkedFiles FROM Client WHERE ClientID = 'E18C1'"))
        ' After the first delete the remaining file is in the first row again.
        LoginSite.PostBack(lsUrl, lsPage, lsRows(0).Groups(1).Value & "$ctl01", mcSession)
        Assert.Equal("0", LoginSite.Scalar("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = 'E18C1'"))
        Assert.Equal("False", LoginSite.Scalar("SELECT HasLinkedFiles FROM Client WHERE ClientID = 'E18C1'"))
    End Sub

    ' The invoice review's Select Existing window lists the files of the invoice's project and
    ' links the ticked one to the invoice, which then leaves the list.
    <Fact>
    Public Sub SelectExistingLinksAProjectFileToTheInvoice()
        LoginSite.Execute("INSERT OR REPLACE INTO Client (ClientID, ClientCompany, Status) VALUES ('E18C2', 'E two', 'Active')")
        LoginSite.Execute("INSERT OR REPLACE INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectConAmt, ProjectStatus) VALUES ('E18LP', 'E18 Linked', 'E18C2', 'Hourly', 0, 'Active')")
        ' The fixed invoice ID is removed first so the insert does not clash with an earlier run.
        LoginSite.Execute("DELETE FROM TransactionTable WHERE TransactionID = '{E1800000-0000-4000-8000-0000000000F1}'")
        LoginSite.Execute("INSERT INTO TransactionTable (TransactionID, TransactionInvNum, ProjectID, ClientID, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt, TransactionPayAmtApplied, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv) " &
                          "VALUES ('{E1800000-0000-4000-8000-0000000000F1}', 'e18-inv1', 'E18LP', 'E18C2', '2026-05-04 00:00:00', '2026-05-04 00:00:00', 100, 100, 0, 0, 0, 0, 0, 0)")
        LoginSite.Execute("DELETE FROM LinkedFiles WHERE LinkedRecordID IN ('E18LP', 'e18-inv1')")
        ' Two project files (EntryType 3); the test links one and checks the other stays listed.
        LoginSite.Execute("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, EmployeeID, LastUpdated) VALUES " &
                          "('{E1800000-0000-4000-8000-0000000000E1}', 'E18LP', 3, 'webdocs/e18plan.txt', 'E18 plan', 'SUPERVISOR', '2026-05-01 00:00:00'), ('{E1800000-0000-4000-8000-0000000000E2}', 'E18LP', 3, 'webdocs/e18spec.txt', 'E18 spec', 'SUPERVISOR', '2026-05-01 00:00:00')")
        Dim lsPage As String = LoginSite.GetPage("Billing/InvReview.aspx", mcSession)
        ' The invoice's grid row is found by the value of its invoice number box.
        Dim lsRow As String = Regex.Match(lsPage, "value=""e18-inv1"" name=""(gridIR\$ctl\d+)\$txtInvoiceNo""").Groups(1).Value
        ' Ticking the row is posted with the checkbox as the target, so the page records the
        ' selected invoice.
        lsPage = LoginSite.PostBack("Billing/InvReview.aspx", lsPage, lsRow & "$chkSelected", mcSession, lsRow & "$chkSelected=on")
        Assert.Contains("window.open('../FileAttach/SelectedlinkedDocuments.aspx'", LoginSite.PostBack("Billing/InvReview.aspx", lsPage, "lnkSelectExisting", mcSession))
        Const lsUrl As String = "FileAttach/SelectedlinkedDocuments.aspx"
        ' Fetched in the same session, which carries the invoice chosen on the review page.
        lsPage = LoginSite.GetPage(lsUrl, mcSession)
        Assert.Contains("e18plan.txt", lsPage)
        ' The box whose label, before the next input, names e18spec.txt.
        Dim lsBox As String = Regex.Match(lsPage, "name=""(TreeView1_cs_\d+_\d+)"" type=""checkbox"" />(?:(?!<input).)*?e18spec\.txt", RegexOptions.Singleline).Groups(1).Value
        lsPage = LoginSite.PostBack(lsUrl, lsPage, "lnkSave", mcSession, lsBox & "=on")
        ' The link made for the invoice keeps the file's URL and description but has EntryType 9.
        Assert.Equal("9|webdocs/e18spec.txt|E18 spec", LoginSite.Scalar("SELECT EntryType || '|' || FileURL || '|' || Description FROM LinkedFiles WHERE LinkedRecordID = 'e18-inv1'"))
        Assert.Contains("e18plan.txt", lsPage)
        Assert.DoesNotContain("e18spec.txt", lsPage)
    End Sub

End Class
