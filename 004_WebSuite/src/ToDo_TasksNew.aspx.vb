Imports System.Data
Imports System.Data.OleDb
Imports System.Diagnostics
Imports System.Math
Imports System.Globalization
Imports System.Web
Imports System.Web.Services

Partial Public Class ToDo_TasksNew
    Inherits System.Web.UI.Page

    Dim objToDo As WebSuite.BQWS_ToDoLists.ToDoLists
    ''' <summary>
    ''' Set from the query string only on the first load; on postbacks it is back to 0, so
    ''' fp_SaveNewTask reads the entry type from ViewState("EntryType") instead.
    ''' </summary>
    Dim fi_EntryType As Integer
    ''' <summary>
    ''' Like fi_EntryType, this holds a value only during the first load;
    ''' ViewState("PLinkedRecordID") carries it to later postbacks.
    ''' </summary>
    Dim fi_LinkedRecordID As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' A session whose stored ID differs from the current SessionID gets the timeout message,
        ' and Response.End stops the request so none of the setup below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Check for Popup security
        If HttpContext.Current.Session("MainSecurity_ToDoTask") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Runs on every request that passes both checks, postbacks included.
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then


            'This means that the Page has been loaded from a hard refresh
            Session("TasksEmployeeTableAJAX_NOECPC") = Nothing
            ' The cached lookup tables are cleared on a fresh load so that fp_PopulateCombos
            ' refills them, rather than reusing tables cached by an earlier visit in the same
            ' session.
            Session("TasksProjectTableAJAX_NOECPC") = Nothing
            Session("TasksActivityTableAJAX_NOECPC") = Nothing
            ' The empty GUID marks "nothing saved yet": fp_SaveNewTask passes this value to
            ' CheckExisting to choose insert or update, and after a successful insert it holds the
            ' new record's GUID so a second Save updates that record.
            hdnIsExistingGUID.Value = Guid.Empty.ToString

            ' Order matters here: the two security readers fill the session flags, and
            ' fp_ImplementToDoSecurities then acts on them by ending the response or disabling
            ' Save.
            fp_GetToDoSecurity()
            fp_GetTimeEntrySecurity()
            fp_ImplementToDoSecurities()


            'Set default dates to current date.
            dtpStartDate.Text = Now.Date
            ' Start, end and time-entry dates default to today; the completed and reminder dates
            ' stay blank, so fp_SaveNewTask stores them as Nothing unless the user fills them in.
            dtpEndDate.Text = Now.Date
            txtDateTE.Text = Now.Date
            dtpDateCompleted.Text = ""
            dtpRemindOn.Text = ""

            'save the date format so it can be easily accessed by javascripts
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower ' uses the current user's regional settings
            ' Example: a ShortDatePattern of "M/d/yyyy" is lowercased to "m/d/yyyy" and then
            ' shortened to "m/d/yy" before it reaches the client scripts.
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy") ' shorten to 2 digit yr format for easier parsing

            ' Fills the priority and status lists and caches the employee, project and activity
            ' tables in session for the autocomplete boxes.
            fp_PopulateCombos()

            fp_ControlAttributes()
            HideControls("NO OF TASKS")

            fp_SetCustomLabels()

            ' read the EntryType passed in from the query string
            fi_EntryType = Convert.ToInt32(Request.QueryString("EntryType"))
            ' A missing EntryType converts to 0, while non-numeric text throws. The enum name of
            ' the type is passed on, and fp_GetExistingTasks filters only when that name is
            ' GENERAL, EMPLOYEES, VENDORS, CLIENTS or PROJECTS; any other name leaves the list
            ' unfiltered by type.
            fp_GetExistingTasks(CType(fi_EntryType, enTables).ToString)
            fi_LinkedRecordID = Request.QueryString("pLinkedrecordID")
            ' The title changes only for types 0 to 3; any other type keeps the title from the
            ' markup.
            fp_SetFormTitleCustomlabels(fi_EntryType)


            ' For type 17 the user picks the type, and nothing is written to ViewState, so
            ' fp_SaveNewTask does not set EntryType or LinkedRecordID on the task object.
            If fi_EntryType = 17 Then ' general combination. no seletion by default
                Me.cmbEntryType.Enabled = True
                Me.lblEntryType.Enabled = True
            Else
                Me.cmbEntryType.Enabled = False
                Me.lblEntryType.Enabled = False
                ' A fixed type locks the combo to it, and the type and linked record ID go into
                ' ViewState so that the Save postback can read them.
                Me.cmbEntryType.SelectedValue = fi_EntryType
                Me.ViewState("EntryType") = fi_EntryType
                Me.ViewState("PLinkedRecordID") = fi_LinkedRecordID
            End If

            HideControls("Hide Controls")

        End If

        ' When the postback came from a control whose ID starts with txtSelectExisting, the chosen
        ' task's fields are copied in as a template, with its dates, reminder and percentage
        ' cleared. The GUID is reset so that the next save inserts a new task instead of updating
        ' the source one. This check runs on first loads too.
        If Not Request(postEventSourceID) Is Nothing Then
            If Request(postEventSourceID).StartsWith("txtSelectExisting") Then
                fp_GetTaskFields(True)
                hdnIsExistingGUID.Value = Guid.Empty.ToString
            End If
        End If

    End Sub
    ''' <summary>
    ''' The Integer entry type arrives as a String, and each comparison converts it back to a
    ''' number: 3 becomes "3" and matches the project branch. Each label comes from session, so a
    ''' missing label leaves "New  Task".
    ''' </summary>
    Private Sub fp_SetFormTitleCustomlabels(ByVal pEntrytype As String)
        If pEntrytype = 2 Then
            Me.Title = "New " & Session("Client_CustomLabel") & " Task"
        ElseIf pEntrytype = 0 Then
            Me.Title = "New " & Session("gs_Employee_CusLabels_0") & " Task"
        ElseIf pEntrytype = 1 Then
            Me.Title = "New " & Session("VNDRCustonLabel") & " Task"
        ElseIf pEntrytype = 3 Then
            Me.Title = "New " & Session("gs_Project_CusLabels_0") & " Task"
        End If

    End Sub

    ''' <summary>
    ''' The mode is trimmed and uppercased before matching, so " no of tasks " selects the same
    ''' branch as "NO OF TASKS"; any unmatched mode does nothing.
    ''' </summary>
    Sub HideControls(Optional ByVal pMode As String = "Show Controls")

        Dim lstrMode As String = pMode.Trim.ToUpper
        If lstrMode = "SHOW CONTROLS" Then


        ElseIf lstrMode = "HIDE CONTROLS" Then

        ElseIf lstrMode = "NO OF TASKS" Then
            Dim result As Object = gf_ExecuteQueryScalar("SELECT COUNT(ToDoID) FROM ToDoTable ", Session("cnGlobal"))
            ' An empty result leaves the link's enabled state as it already was.
            If result <> "" Then
                If CInt(result) > 0 Then
                    lnkClone.Enabled = True
                Else
                    lnkClone.Enabled = False
                End If
            End If


        End If


    End Sub

    Private Sub fp_GetTaskFields(Optional ByVal pExisting As Boolean = False)
        Try
            Dim lorcReader As IDataReader = Nothing
            Dim lstrSqlQuery As String = String.Empty
            Dim lstrLookin As String = String.Empty
            Dim lstrGuid As String = ""

            lstrGuid = hdnCloneFromGuid.Value
            If lstrGuid <> "" Then
                ' Single quotes in the GUID are doubled so that they cannot close the SQL string
                ' literal.
                lstrSqlQuery = "SELECT * FROM ToDoTable WHERE ToDoID = '" & lstrGuid.Replace("'", "''") & "';"
                Try

                    lorcReader = gf_ExecuteReader(lstrSqlQuery, Session("cnGlobal"))
                    If lorcReader.Read Then
                        ' Appending "" turns a DBNull column into an empty string, so null columns
                        ' clear the field instead of raising an error.
                        txtSubject.Text = lorcReader("Subject") & ""
                        If pExisting Then
                            dtpStartDate.Text = ""
                        Else
                            dtpStartDate.Text = lorcReader("StartDate") & ""
                        End If

                        If pExisting Then
                            dtpEndDate.Text = ""
                        Else
                            dtpEndDate.Text = lorcReader("EndDate") & ""
                        End If

                        cmbPriority.SelectedValue = lorcReader("Priority") & ""
                        cmbStatus.SelectedValue = lorcReader("Status") & ""

                        If pExisting Then
                            txtCompletePercent.Text = ""
                        Else
                            txtCompletePercent.Text = lorcReader("PercentComplete") & ""
                        End If

                        If pExisting Then
                            dtpRemindOn.Text = ""
                        Else
                            dtpRemindOn.Text = lorcReader("RemindOn") & ""
                        End If


                        txtMemo.Text = lorcReader("Notes") & ""
                        If pExisting Then
                            dtpDateCompleted.Text = ""
                        Else
                            dtpDateCompleted.Text = lorcReader("DateCompleted") & ""
                        End If

                        txtAssignedTo.Text = lorcReader("AssignedTo") & ""


                    End If
                    gp_CloseReader(lorcReader)

                Catch ex As Exception
                    ' Errors from the query or from setting the controls are reported without
                    ' stopping the page, and fields after the failing one stay unchanged.
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    lstrSqlQuery = Nothing
                    gp_CloseReader(lorcReader)
                    lstrLookin = Nothing

                End Try
            End If


        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Reads five To-Do permission flags (read, add, update, delete, all-employee data) into
    ''' session. Each flag starts as True and is turned off only by a "0" in the matching slot of
    ''' the pipe-separated setting string, and only when security is on for a non-SUPERVISOR user.
    ''' </summary>
    Private Sub fp_GetToDoSecurity()
        Dim lstrSecurityArray As String = ""
        Dim liCounter As Short
        Dim llInsertSecuritybit As Short
        Dim larrSecurityBit(4) As Byte
        Session("giToDo_AllowRead") = True
        Session("giToDo_AllowAddNew") = True
        Session("giToDo_AllowUpdate") = True
        Session("giToDo_AllowDelete") = True
        Session("giToDo_AllowRUDForAllEmpData") = True
        For liCounter = 0 To 4
            ' Every slot defaults to 1, so a slot missing from the setting string grants the
            ' permission.
            larrSecurityBit(liCounter) = "1"
        Next liCounter
        lstrSecurityArray = gf_GetSecuritySettings(36, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' One Replace pass fills only every other empty slot in a run: "1|||0" becomes "1|1||0"
        ' after the first pass and "1|1|1|0" after the second. Three passes fill runs of up to
        ' three empty slots.
        lstrSecurityArray = lstrSecurityArray.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Only every second character is read, as the value between pipes. Example: "1|0|1|1|0"
        ' yields 1,0,1,1,0, which turns off add-new and all-employee access. A sixth slot raises
        ' IndexOutOfRangeException, which the empty Catch swallows, so only the first five count.
        For liCounter = 0 To Len(Trim(lstrSecurityArray)) - 1 Step 2
            Try
                larrSecurityBit(llInsertSecuritybit) = lstrSecurityArray.Substring(liCounter, 1)
            Catch
            End Try
            llInsertSecuritybit = llInsertSecuritybit + 1 'Increment security bit
        Next liCounter
        ' The comparison uppercases the user ID, so "supervisor" in any case is exempt, and every
        ' flag stays True for that user.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If larrSecurityBit(0) = "0" Then
                Session("giToDo_AllowRead") = False
            End If
            If larrSecurityBit(1) = "0" Then
                Session("giToDo_AllowAddNew") = False
            End If
            If larrSecurityBit(2) = "0" Then
                Session("giToDo_AllowUpdate") = False
            End If
            If larrSecurityBit(3) = "0" Then
                Session("giToDo_AllowDelete") = False
            End If
            If larrSecurityBit(4) = "0" Then
                Session("giToDo_AllowRUDForAllEmpData") = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The three employee-related time-entry flags default to True and the project-control flag to
    ''' False. Each one is replaced by its module setting only when security is on and the user is
    ''' not SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetTimeEntrySecurity()

        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("giTERUDNUrTEs") = True
        Session("giTE_SkipEmployeeControl") = True ' skip the employee control for Employee typed entries..

        Session("giTE_ApplyPConEC") = False

        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            Session("gi_TEAllow_RUD_EmpMNGR") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 18)
            Session("giTERUDNUrTEs") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 4)
            Session("giTE_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22)


            Session("giTE_ApplyPConEC") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 34)
        End If

    End Sub

    ''' <summary>
    ''' Applies the flags set by fp_GetToDoSecurity, so it must run after it.
    ''' </summary>
    Private Sub fp_ImplementToDoSecurities()
        ' For SUPERVISOR the read, add-new and all-employee flags are forced back to True.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Session("giToDo_AllowRead") = True
            Session("giToDo_AllowAddNew") = True
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If
        ' Response.End stops the page, so the combos, dates and labels set up later in Page_Load
        ' are never filled for a user without read access.
        If Session("giToDo_AllowRead") = False Then 'Don't allow user to acces this page
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If (Session("giToDo_AllowAddNew") = False) Then
            ' With Save disabled, neither the insert path nor the update path of fp_SaveNewTask
            ' can be reached from the button.
            lnkSave.Enabled = False
        End If

        If Session("giToDo_AllowRUDForAllEmpData") = False Then
            Session("giToDo_AllowRUDForAllEmpData") = False
        Else
            Session("giToDo_AllowRUDForAllEmpData") = True

        End If
    End Sub


    ''' <summary>
    ''' Builds the priority and status lists and caches three lookup tables in session under the
    ''' _NOECPC keys, which Page_PreRender's autocomplete script asks Proj_Engine.aspx for.
    ''' </summary>
    Private Sub fp_PopulateCombos()
        Try

            Dim ldtcombvalues As New DataTable
            Dim lArray(4) As String
            Dim lrowPriority As DataRow = ldtcombvalues.NewRow

            'Priority Combo
            ldtcombvalues.Columns.Add("Name", GetType(System.String))
            ' Priority values 0, 1 and 2 for High, Medium and Low match the CASE mapping that
            ' fp_GetExistingTasks uses, and Medium (1) is the default.
            ldtcombvalues.Columns.Add("Value", GetType(System.Double))
            lrowPriority("Name") = "High"
            lrowPriority("Value") = 0
            ldtcombvalues.Rows.Add(lrowPriority)

            lrowPriority = ldtcombvalues.NewRow
            lrowPriority("Name") = "Medium"
            lrowPriority("Value") = 1
            ldtcombvalues.Rows.Add(lrowPriority)

            lrowPriority = ldtcombvalues.NewRow
            lrowPriority("Name") = "Low"
            lrowPriority("Value") = 2
            ldtcombvalues.Rows.Add(lrowPriority)

            cmbPriority.DataSource = ldtcombvalues
            cmbPriority.DataBind()
            cmbPriority.SelectedValue = 1

            'Status Combo
            lArray(0) = "Active"
            lArray(1) = "Inactive"
            lArray(2) = "Hold"
            lArray(3) = "Complete"
            lArray(4) = "Incomplete"
            ' Bound from a plain string array, so each item's value equals its text, and
            ' fp_SaveNewTask stores the text.
            cmbStatus.DataSource = lArray
            cmbStatus.DataBind()
            cmbStatus.SelectedValue = "Active"


            'Assigned To Combo

            Dim ldtEmployee As New DataTable
            Dim lstrOwnerIDSQLStatement As String = ""
            If UCase(Session("gs_DataProvider")) = "SQL" Then


                ' On SQL Server, + with a NULL would null the whole string, so coalesce swaps each
                ' nullable part for ''. Access's & already treats Null as empty. Each row reads
                ' "ID |. Last |. First |. MI |. Title".
                lstrOwnerIDSQLStatement = "SELECT  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"


            Else


                lstrOwnerIDSQLStatement = "SELECT  EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"


            End If


            Dim fi_TotalCount As Integer
            Dim fi_CurrentPage As Integer
            ' These fixed values feed both the data-table calls below and the GetFullList query
            ' string, which then reads "txtBx=2&ReqObj=1".
            fi_TotalCount = 2
            fi_CurrentPage = 1
            ldtEmployee = gf_GetDataTable(Session("CnGlobal"), lstrOwnerIDSQLStatement, CInt(fi_CurrentPage), 10, CInt(Session("MaximumRecords")), True)

            Dim ldrNewRow As DataRow = ldtEmployee.NewRow
            ' The SUPERVISOR row goes in at index 0 so it heads the cached list; only its ID
            ' column is set.
            ldrNewRow("ID") = "SUPERVISOR |. Built-In  |. Account |.  |. "
            ldtEmployee.Rows.InsertAt(ldrNewRow, 0)
            Session("TasksEmployeeTableAJAX_NOECPC") = ldtEmployee

            'Also store the combos data
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The custom project label is appended as a literal third segment, with its quotes
                ' doubled. Example: label "Job" gives "P100 |. Bridge |. Job". IsGroup is the
                ' constant 0 for every row.
                lstrOwnerIDSQLStatement = "SELECT  ProjectID, ProjectID + ' |. ' + ProjectName + ' |. ' +  '" & (Session("gs_Project_CusLabels_0") & "").Replace("'", "''") & "' AS ID,0 AS IsGroup"
            Else
                lstrOwnerIDSQLStatement = "SELECT ProjectID,ProjectID & "" |. "" & ProjectName & "" |. "" &  '" & (Session("gs_Project_CusLabels_0") & "").Replace("'", "''") & "' AS ID, 0 AS IsGroup"
            End If
            lstrOwnerIDSQLStatement = lstrOwnerIDSQLStatement & " FROM Project"


            Session("TasksProjectTableAJAX_NOECPC") = gf_GetDataTable(Session("CnGlobal"), lstrOwnerIDSQLStatement, CInt(fi_CurrentPage), 10, CInt(Session("MaximumRecords")), True)
            If UCase(Session("gs_DataProvider")) = "SQL" Then


                lstrOwnerIDSQLStatement = "SELECT ActivityID,  ActivityID + ' |. ' + coalesce(ActivityDescription,'') as ID  "


            Else


                lstrOwnerIDSQLStatement = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription as ID  "


            End If
            lstrOwnerIDSQLStatement = lstrOwnerIDSQLStatement & " FROM Activity "


            Session("TasksActivityTableAJAX_NOECPC") = gf_GetDataTable(Session("CnGlobal"), lstrOwnerIDSQLStatement, CInt(fi_CurrentPage), 10, CInt(Session("MaximumRecords")), True)


            ' The full-list popup is given the assigned-to box as its target and asked to include
            ' the supervisor entry; the div it fills is divFullList.
            imgList.Attributes.Add("OnClick", "javascript:GetFullList('" + "txtBx=" + fi_TotalCount.ToString + "&ReqObj=" + fi_CurrentPage.ToString + "&reqtextbxName=" + "txtAssignedTo" + "&flts=True&ShowSupervisor=True" + "','divFullList','" + "txtAssignedTo" + "');")

        Catch ex As Exception

            ' Errors are reported and the page goes on, so any lists filled before the failure
            ' keep their data.
            gp_ExceptionHandler(ex, False, "")


        End Try
    End Sub
    ''' <summary>
    ''' Builds the employee, project and activity tables for the time-entry dialog under the session
    ''' keys without the _NOECPC suffix. If any one of the three is missing, all three are rebuilt;
    ''' otherwise the cached tables are reused.
    ''' </summary>
    Private Sub fp_PopulateTEDialogCombos(Optional ByVal pPriority As Integer = 1, Optional ByVal pStatus As String = "Active", Optional ByVal pReadNone As Boolean = False)
        Try

            Dim lstrOwnerIDSQLStatement As String = ""

            If Session("TasksEmployeeTableAJAX") Is Nothing Or Session("TasksProjectTableAJAX") Is Nothing Or Session("TasksActivityTableAJAX") Is Nothing Then

                Dim params As WebSuite.AJAXEngine.GetDataTables

                ' Only "JET" selects the Access type here; any other provider, an empty one
                ' included, is treated as SQL.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    params = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    params = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
                End If

                ' Page_PreRender fills txtProjectTE from ViewState before calling this method, so
                ' the current project is the task's linked record.
                params.CurrentProjectID = Me.txtProjectTE.Text.Trim
                params.CurrentUserLoggedIn = Session("gs_UserID")

                params.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

                If Not Session("MaximumRecords") Is Nothing Then
                    ' Falls back to 10000 rows when no session limit is set.
                    params.MaximumRecords = CInt(Session("MaximumRecords"))
                Else
                    params.MaximumRecords = 10000
                End If

                params.ProjectControl = CBool(Session("UseProjectCtrl"))

                ' The BAS and LITE flavors force employee control off. Other flavors re-read the
                ' setting and overwrite the session flag that fp_GetTimeEntrySecurity set, whether
                ' or not security is on or the user is SUPERVISOR.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    params.SkipEmployeeControl = True
                    Session("giTE_SkipEmployeeControl") = True
                Else
                    Session("giTE_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 22)
                    params.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
                End If

                Session("TasksEmployeeTableAJAX") = params.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)
                Session("TasksProjectTableAJAX") = params.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)
                Session("TasksActivityTableAJAX") = params.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "", 999)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    ''' <summary>
    ''' Wires the client-side handlers and limits. Five characters leave room for values such as
    ''' "100.0" in the percentage box.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtSelectExisting.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtSelectExisting.Text = "Type an existing task name"
        txtSelectExisting.ForeColor = Drawing.Color.LightGray
        txtSubject.MaxLength = 255
        txtCompletePercent.MaxLength = 5
        txtCompletePercent.Attributes.Add("onkeyup", "javascript:PercentageValidation(this);")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List_New.htm',false);return false;")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")
    End Sub


    ''' <summary>
    ''' Each required field is checked in order, and the first empty one shows an alert, takes focus
    ''' and stops the save. The task object is then filled from the form and either inserted or
    ''' updated, depending on hdnIsExistingGUID.
    ''' </summary>
    Private Sub fp_SaveNewTask()

        If txtSubject.Text.Trim = "" Then
            Alert.Show("Description is a required field")
            txtSubject.Focus()
            Exit Sub
        End If

        If txtAssignedTo.Text.Trim = "" Then
            Alert.Show("Assigned To is a required field")
            txtAssignedTo.Focus()
            Exit Sub
        End If

        If cmbPriority.Text.Trim = "" Then
            Alert.Show("Priority is a required field")
            cmbPriority.Focus()
            Exit Sub
        End If

        If cmbStatus.Text.Trim = "" Then
            Alert.Show("Status is a required field")
            cmbStatus.Focus()
            Exit Sub
        End If

        ' A new page instance is created for each postback, so in practice the object is built
        ' once per save.
        If objToDo Is Nothing Then
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                objToDo = New WebSuite.BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), WebSuite.BQWS_ToDoLists.DataBaseType.SQL)
            Else
                objToDo = New WebSuite.BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), WebSuite.BQWS_ToDoLists.DataBaseType.MSAccess)
            End If
        End If

        ' ViewState holds an entry type only when the page was opened with a type other than 17.
        If Not Me.ViewState("EntryType") Is Nothing Then
            objToDo.EntryType = CShort(Me.ViewState("EntryType"))
            objToDo.LinkedRecordID = CStr(Me.ViewState("PLinkedRecordID"))
        End If

        objToDo.Subject = txtSubject.Text

        ' An empty date box is saved as Nothing; any other text is assigned as entered.
        If dtpStartDate.Text = "" Then
            objToDo.StartDate = Nothing
        Else
            objToDo.StartDate = dtpStartDate.Text
        End If

        If dtpEndDate.Text = "" Then
            objToDo.EndDate = Nothing
        Else
            objToDo.EndDate = dtpEndDate.Text
        End If

        ' Priority stores the numeric list value (0, 1 or 2), while Status stores the displayed
        ' text.
        objToDo.Priority = cmbPriority.SelectedValue
        objToDo.Status = cmbStatus.Text
        ' A blank percentage is saved as 0.
        objToDo.PercentComplete = IIf(txtCompletePercent.Text.Trim = "", 0, txtCompletePercent.Text)


        If dtpRemindOn.Text = "" Then
            objToDo.RemindOn = Nothing
        Else
            objToDo.RemindOn = dtpRemindOn.Text
        End If

        ' The owner is always the logged-in user; only the assignee comes from the form.
        objToDo.OwnerID = Session("gs_UserID").ToString
        objToDo.Notes = txtMemo.Text

        If dtpDateCompleted.Text = "" Then
            objToDo.DateCompleted = Nothing
        Else
            objToDo.DateCompleted = dtpDateCompleted.Text
        End If
        objToDo.AssignedTo = txtAssignedTo.Text

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' The timestamp is stored in UTC; for Access it is wrapped in # signs, Access's
            ' date-literal delimiters.
            objToDo.LastUpdated = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
        Else
            objToDo.LastUpdated = "#" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "#"
        End If


        Dim lblnRecordInserted As Boolean = True
        Dim lstrMessage As String = ""

        ' The first save finds no record for the empty GUID, so a new GUID is stored before the
        ' insert. If the insert fails, it goes back to the empty GUID so the next attempt inserts
        ' again; on success, the assignee is notified.
        If Not objToDo.CheckExisting(hdnIsExistingGUID.Value) Then
            'New Record
            hdnIsExistingGUID.Value = Guid.NewGuid().ToString
            lblnRecordInserted = objToDo.InsertNewEntry(hdnIsExistingGUID.Value)
            If lblnRecordInserted = False Then
                hdnIsExistingGUID.Value = Guid.Empty.ToString
            Else
                fp_SendNotificationsAndEmails()
                lstrMessage = "Entry saved successfully."
            End If

        Else
            'Update
            If Session("giToDo_AllowUpdate") = False _
            OrElse (Session("giToDo_AllowRUDForAllEmpData") = False AndAlso Not ToDo_frmTasks.fp_IsOwnTask(hdnIsExistingGUID.Value)) Then
                Alert.Show("You do not have permission to update the entry.", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            lblnRecordInserted = objToDo.SaveRecord(hdnIsExistingGUID.Value)
            If lblnRecordInserted Then lstrMessage = "Entry updated successfully."
        End If
        If lblnRecordInserted = True Then
            ' The confirmation script is registered only after a successful insert or update, with
            ' lstrMessage set by whichever path ran.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_TasksNew), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lstrMessage & "','MID'); </script>")
        End If

        HideControls("Hide Controls")

    End Sub

    ''' <summary>
    ''' Notifies a single recipient, the trimmed assignee text. Both the result and any exception
    ''' are ignored, so a notification failure does not surface after the task is already saved.
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails()
        Dim arrrecepients As String() = {txtAssignedTo.Text.Trim}
        Try

            Dim lblnemailsent As Boolean
            lblnemailsent = gf_SendNotification(Me.Page, arrrecepients, Session("gs_UserID"), "TODO ASSIGNED", Session("cnGlobal"), txtSubject.Text.Trim)

        Catch ex As Exception
        End Try

    End Sub

    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' Runs on every request. Typing clears the box if it holds '[', and the lookup uses the
        ' _NOECPC employee table cached by fp_PopulateCombos.
        txtAssignedTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksEmployeeTableAJAX_NOECPC',false);")
        txtAssignedTo.Attributes.Add("autocomplete", "off")
        txtAssignedTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtAssignedTo')")

        ' Lookups in this box read the TasksGetExisting table that fp_GetExistingTasks stores in
        ' session.
        txtSelectExisting.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksGetExisting',true)")
        txtSelectExisting.Attributes.Add("autocomplete", "off")
        txtSelectExisting.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtSelectExisting')")

        memoTimeStampTE.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemoTE','" & Session("ShortDateTimePattern") & "');")
        ' The time-entry fields are wired only when the page is opened from a project. The project
        ' box takes the linked record ID from ViewState, which is empty when the entry type was
        ' 17.
        If Not Request.QueryString("pCalledFrom") Is Nothing Then
            If Request.QueryString("pCalledFrom") = "Project" Then
                txtProjectTE.Text = Me.ViewState("PLinkedRecordID")
                fp_PopulateTEDialogCombos()

                ' The Save link is routed through OpenTEDialog only when both time-entry settings
                ' are True; the postback then goes ahead only if that script returns true.
                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 0) = True AndAlso gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 3) = True Then
                    lnkSave.Attributes.Add("Onclick", "javascript:if(OpenTEDialog()==true){return true;}else{return false;}skipWarning=true;")
                End If
                Me.txtProjectTE.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksProjectTableAJAX',false);")
                Me.txtProjectTE.Attributes.Add("autocomplete", "off")
                Me.txtProjectTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectTE')")
                Me.txtProjectTE.Attributes.Add("onfocus", "javascript:setProjectControl();")

                Me.txtEmployeeTE.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksEmployeeTableAJAX',false);")
                Me.txtEmployeeTE.Attributes.Add("autocomplete", "off")
                Me.txtEmployeeTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmployeeTE')")
                Me.txtEmployeeTE.Attributes.Add("onfocus", "javascript:setProjectControl();")

                Me.txtActivityTE.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','TasksActivityTableAJAX',false);")
                Me.txtActivityTE.Attributes.Add("autocomplete", "off")
                Me.txtActivityTE.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivityTE')")
                Me.txtActivityTE.Attributes.Add("onfocus", "javascript:setProjectControl();")

            End If
        End If
    End Sub

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click

        fp_SaveNewTask()


    End Sub
    ''' <summary>
    ''' Declared as a web method but also called directly from Page_Load. It reads session through
    ''' HttpContext.Current and returns nothing, storing its table in session under TasksGetExisting
    ''' instead.
    ''' </summary>
    <WebMethod()> _
    Public Shared Sub fp_GetExistingTasks(ByVal args As String)

        Dim ldtTasks As DataTable = Nothing
        Dim ldrNewEmptyRow As DataRow = Nothing
        ldtTasks = New DataTable
        Dim fi_CurrentPage As Integer
        Dim fi_TotalCount As Integer
        Dim lstrOwnerIDSQLStatement As String = ""


        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ' Each row reads "GUID |. Subject | Priority | Owner | Assignee", with priority 0
            ' shown as High, 1 as Medium and anything else as Low.
            lstrOwnerIDSQLStatement = "SELECT ToDoID, CONVERT(VARCHAR(40),ToDoTable.ToDoID) + ' |. '  + coalesce(Subject,'')  + ' | '  + CASE Priority WHEN 0 THEN 'High'  WHEN 1 THEN 'Medium' ELSE 'Low'  End  + ' | '  + coalesce(OwnerID,'')  + ' | '  + coalesce(AssignedTo,'') as ID FROM ToDoTable"
        Else
            lstrOwnerIDSQLStatement = "SELECT ToDoID, ToDoID & ' |. ' & Subject & ' | ' & IIF(Priority = 0,'High', IIF(Priority = 1,'Medium', 'Low')) & ' | ' & OwnerID & ' | ' & AssignedTo as ID FROM ToDoTable"
        End If

        Select Case args.ToUpper
            Case "GENERAL"
                lstrOwnerIDSQLStatement += " WHERE EntryType=17"
            Case "EMPLOYEES"
                lstrOwnerIDSQLStatement += " WHERE EntryType=0"
            Case "VENDORS"
                lstrOwnerIDSQLStatement += " WHERE EntryType=1"
            Case "CLIENTS"
                lstrOwnerIDSQLStatement += " WHERE EntryType=2"
            Case "PROJECTS"
                lstrOwnerIDSQLStatement += " WHERE EntryType=3"
        End Select

        ' Without all-employee access, the list is limited to tasks the user owns or is assigned.
        ' Example: "PROJECTS" for user X gives "... WHERE EntryType=3 AND (OwnerID = 'X' OR
        ' AssignedTo = 'X')".
        If HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            Dim lstrUserID As String = HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''")
            lstrOwnerIDSQLStatement += If(lstrOwnerIDSQLStatement.Contains(" WHERE "), " AND", " WHERE") & " (OwnerID = '" & lstrUserID & "' OR AssignedTo = '" & lstrUserID & "')"
        End If

        ' Ascending priority puts High (0) tasks first.
        lstrOwnerIDSQLStatement += " ORDER BY Priority;"
        fi_TotalCount = 2
        fi_CurrentPage = 1

        ldtTasks = gf_GetDataTable(HttpContext.Current.Session("CnGlobal"), lstrOwnerIDSQLStatement, CInt(fi_CurrentPage), 10, CInt(HttpContext.Current.Session("MaximumRecords")), True)

        HttpContext.Current.Session("TasksGetExisting") = ldtTasks

    End Sub

    Protected Sub txtAssignedTo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAssignedTo.TextChanged
        HideControls("Hide Controls")
    End Sub

#Region "Custom Labels and Multicurrency"

    ''' <summary>
    ''' The autocomplete setting is read from the database once per session and cached. Each label
    ''' is replaced only when its session value is non-empty; appending "" makes a missing value
    ''' count as empty.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
        End If

        ' Project label
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            Me.lblProjectTE.Text = Session("gs_Project_CusLabels_0")
        End If

        If Session("Activity_CustomLabel") <> "" Then
            Me.lblActivityTE.Text = Session("Activity_CustomLabel")
        End If

        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            Me.lblEmployeeTE.Text = Session("gs_Employee_CusLabels_0")
        End If

    End Sub
#End Region



End Class
