#Region "References..."
Imports System
Imports System.Web
Imports System.Math
Imports Microsoft.Exchange.WebServices.Data
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports BQBase.General
Imports BQBase
Imports BQBase.IntegrationBase
Imports System.Resources
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports WebSuite.BQENUMS
Imports System.Configuration
Imports System.Web.UI.ScriptManager
Imports System.Web.UI
Imports System.Collections.Generic

#End Region

Namespace AllocateHrsUnits

#Region " Project_AllocateHrsUnits "

Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region " Control Attributes and other Stuff..."


    ''' <summary>
    ''' Compares each hidden field, which holds the value the page last rendered, with its textbox
    ''' to find out what the user edited. It sets the shared flags fb_EndDateChanged,
    ''' fs_DelayChanged, fn_DelayValue and fb_TaskCompleted. fp_AdjustStartAndEndDateForDelay acts
    ''' only on the delay flag and difference set here.
    ''' </summary>
    Private Sub fp_CheckIfDateChanged()

        Dim ln_nDelay As Integer
        Dim ln_nNewDelay As Integer

        ' Check if end date was changed through a textbox.
        If txtEndDate.Text <> hdnEndDate.Value Then
            ' A date picked another way can leave the textbox and hidden field equal, so only
            ' typed changes are caught by this comparison.
            fb_EndDateChanged = True
        End If

        ' The hidden value is compared untrimmed, while the textbox is trimmed.
        If hdnDelay.Value <> txtDelay.Text.Trim Then
            'Check if the delay has changed.
            'Check what the delay was.
            If hdnDelay.Value.Trim = "" Then
                ' An empty old or new delay counts as zero, so a cleared box is a real change,
                ' e.g. 4 to empty gives a difference of -4.
                ln_nDelay = 0
            Else
                ' The hidden string is converted implicitly, so a non-numeric value throws here.
                ln_nDelay = hdnDelay.Value
            End If
            'Check what the delay is now. If zero then set the current delay to 0.
            If txtDelay.Text.Trim = "" Then
                ln_nNewDelay = 0
            Else
                ' CInt rounds halves to even, so "2.5" is read as 2. The difference is new minus
                ' old, e.g. a delay raised from 2 to 5 gives fn_DelayValue = 3.
                ln_nNewDelay = CInt(txtDelay.Text.Trim)
            End If
            'Calculate the difference between the 2 delays
            fn_DelayValue = ln_nNewDelay - ln_nDelay
            If fn_DelayValue = 0 Then
                fs_DelayChanged = False
            End If
            fs_DelayChanged = True
        End If

        ' Completion is checked only when the percentage was edited, so a task already saved at
        ' 100 is not flagged again.
        If hdnPercentComplete.Value <> txtPercentComplete.Text.Trim Then
            If txtPercentComplete.Text.Trim <> "" Then
                ' Any value of 100 or more, e.g. 150, marks the task completed. Non-numeric text
                ' throws in CDbl.
                If CDbl(txtPercentComplete.Text.Trim) >= 100 Then
                    fb_TaskCompleted = True
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Looks up the stored end date of one task by its LineID. It returns the scalar query result,
    ''' or an empty string when the ID is not a GUID.
    ''' </summary>
    Private Function ff_getTaskEndDate(ByVal ls_TaskID As String) As String

        Dim ls_SQL As String
        Dim lg_TaskID As Guid

        ' The ID is put into the SQL text only after it parses as a GUID, and no query runs for
        ' any other text.
        If Not Guid.TryParse(ls_TaskID, lg_TaskID) Then
            Return ""
        End If

        ls_SQL = "SELECT  EndDate FROM EmployeeProjectData WHERE LineID="

        ' The SQL provider takes a quoted GUID string, and every other provider takes the {guid
        ' {...}} literal form, e.g. 'abc' versus {guid {abc}}.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ls_SQL = ls_SQL & "'" & ls_TaskID & "';"
        Else
            ls_SQL = ls_SQL & "{guid {" & ls_TaskID & "}};"
        End If

        Return mdlGDataAccess.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))

    End Function
    ''' <summary>
    ''' Moves the task's start and end dates after a delay change when the task follows a
    ''' predecessor. It writes the new dates to the textboxes, the ByRef strings and the data
    ''' object.
    ''' </summary>
    Private Sub fp_AdjustStartAndEndDateForDelay(ByRef Obj_ProjCtrl2 As WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData, _
                                               ByRef ls_StartDate As String, ByRef ls_EndDate As String)
        'Adjust for liaison tasks.
        Dim ls_NewEndDate As String
        Dim ls_NewStartDate As String
        Dim ln_NewStartDate As Integer
        Dim ln_Duration As Integer
        Dim ls_PredTaskEndDate As String

        'First adjust for the delay.
        If fs_DelayChanged = True Then
            ' A change back to the same delay gives a zero difference and leaves the dates
            ' unchanged.
            If fn_DelayValue <> 0 Then
                ' An empty selected value is the blank first row that fp_fillPredecessorCombo
                ' inserts, meaning no predecessor.
                If ddPredecessorTask.SelectedValue <> "" Then 'Task has a liaison.
                    ls_PredTaskEndDate = ff_getTaskEndDate(ddPredecessorTask.SelectedValue)

                    If txtDelay.Text.ToString = "" Then
                        ln_NewStartDate = 0
                    Else
                        ' The new start is offset by the full delay typed, not by the difference
                        ' in fn_DelayValue.
                        ln_NewStartDate = CInt(txtDelay.Text)
                    End If

                Else
                    'Task does not have a liaison.
                    'Adjust end date for delay only if start date is empty.
                    If txtStartDate.Text <> "" Then
                        ' Without a predecessor end date, the date shift below does not run.
                        ls_PredTaskEndDate = ""
                    End If
                End If

                ' Duration comes from ViewState and counts as zero when it is missing or not
                ' numeric.
                If IsNumeric(Me.ViewState.Item("Duration")) Then
                    ln_Duration = Me.ViewState.Item("Duration")
                Else
                    ln_Duration = 0
                End If

                ' Only when a predecessor end date was found are the dates moved.
                If ls_PredTaskEndDate <> "" Then
                    ls_NewStartDate = DateAdd(DateInterval.Day, ln_NewStartDate, CDate(ls_PredTaskEndDate))
                    ' Weekend starts are pushed to Monday. For example, a predecessor ending on a
                    ' Thursday with a delay of 2 lands on Saturday, and adding 2 gives Monday. A
                    ' Sunday gets 1 day.
                    If CDate(ls_NewStartDate).DayOfWeek = DayOfWeek.Saturday Then
                        ls_NewStartDate = DateAdd(DateInterval.Day, 2, CDate(ls_NewStartDate))
                    End If
                    If CDate(ls_NewStartDate).DayOfWeek = DayOfWeek.Sunday Then
                        ls_NewStartDate = DateAdd(DateInterval.Day, 1, CDate(ls_NewStartDate))
                    End If

                    ' The end is counted from the predecessor's end date, not from the adjusted
                    ' start. With the Thursday example, delay 2 and duration 3 give Thursday plus
                    ' 5, a Tuesday. A weekend result is pushed to Monday the same way.
                    ls_NewEndDate = DateAdd(DateInterval.Day, ln_NewStartDate + ln_Duration, CDate(ls_PredTaskEndDate))
                    If CDate(ls_NewEndDate).DayOfWeek = DayOfWeek.Saturday Then
                        ls_NewEndDate = DateAdd(DateInterval.Day, 2, CDate(ls_NewEndDate))
                    End If
                    If CDate(ls_NewEndDate).DayOfWeek = DayOfWeek.Sunday Then
                        ls_NewEndDate = DateAdd(DateInterval.Day, 1, CDate(ls_NewEndDate))
                    End If

                    ' DateAdd returns a Date, so converting it to text gives a non-empty string
                    ' and the Else branches are not reached from the values set above.
                    If ls_NewStartDate <> "" Then
                        txtStartDate.Text = ls_NewStartDate
                        ls_StartDate = ls_NewStartDate
                        Obj_ProjCtrl2.StartDate = ls_StartDate
                    Else
                        txtStartDate.Text = ""
                    End If
                    If ls_NewEndDate <> "" Then
                        txtEndDate.Text = ls_NewEndDate
                        ls_EndDate = ls_NewEndDate
                        Obj_ProjCtrl2.EndDate = ls_EndDate
                    Else
                        txtEndDate.Text = ""
                    End If

                    ' Marks the end date as changed so later steps treat the shifted date like a
                    ' user edit.
                    fb_EndDateChanged = True

                End If
            End If
            ' The flag is cleared so the same delay change is applied only once.
            fs_DelayChanged = False
        End If

    End Sub


    ''' <summary>
    ''' Puts the session's custom entity labels into the field labels and grid headers. Grid columns
    ''' 2 to 6 are addressed by position, so reordering the grid columns changes which header gets
    ''' which text.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()

        lblEmployeeID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"

        chk_Vendor.Text = "Show " & Session("VNDRCustonLabel")

        With gridEmpControlData
            ' The label is used without " ID:" here, e.g. "Employee ID" rather than "Employee
            ' ID:".
            .Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            .Columns(4).HeaderText = "ID"
            .Columns(5).HeaderText = "Units"
            .Columns(6).HeaderText = " " & Session("EC_CustomLabel")
        End With
    End Sub

    Private Sub fp_ControlAttributes()

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Allocate.htm','false')")
        ' Returning the result of formValidation lets a false result cancel the postback, so the
        ' server save is not triggered.
        lnkSave.Attributes.Add("onclick", "javascript:return formValidation();")

    End Sub

    ''' <summary>
    ''' Loads the project, item and employee/vendor lists into session keys ProjCtrl2Proj,
    ''' ProjCtrl2Act and ProjCtrl2EV. The rows chosen depend on the view mode, the user and the
    ''' Allocate_* session flags set by the security routine.
    ''' </summary>
    Private Sub fp_FillDataTable()

        Dim Obj_Rpt1 As WebSuite.AJAXEngine.GetDataTables

        ' Only "JET" selects the Access database type, and every other provider string is treated
        ' as SQL.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Obj_Rpt1 = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            Obj_Rpt1 = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        Obj_Rpt1.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' When viewing by employee, the employee ID is taken from the ProjIdSelecte session value.
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString() Then
            Obj_Rpt1.CurrentEmployeeID = Session("ProjIdSelecte").ToString().Trim()
            Session("ProjCtrl2Proj") = Obj_Rpt1.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
        Else
            ' Non-supervisors get controlled projects limited by the employee-control and view-all
            ' flags. A supervisor gets every active project.
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Obj_Rpt1.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                Obj_Rpt1.CurrentEmployeeID = txtEmployee.Text.Trim()
                Obj_Rpt1.CurrentUserLoggedIn = Session("gs_UserID").ToString()
                Obj_Rpt1.SkipEmployeeControl = Session("Allocate_EmployeeControl")
                Obj_Rpt1.RestrictToManager = Session("Allocate_AllowViewAllProjects")
                Session("ProjCtrl2Proj") = Obj_Rpt1.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            Else
                Session("ProjCtrl2Proj") = Obj_Rpt1.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.None, "", 999)
            End If
        End If

        ' ProjIdSelecte is set to an empty string when missing, so the ToString call below has a
        ' value to work on.
        If Not Session("ProjIdSelecte") Is Nothing Then
            Obj_Rpt1.CurrentProjectID = Session("ProjIdSelecte").ToString().Trim()
        Else
            Session("ProjIdSelecte") = String.Empty
        End If

        ' A non-empty result from gf_GetProjectCtrlItems for the selected project switches project
        ' control on for the item query.
        If gf_GetProjectCtrlItems(1, Session("ProjIdSelecte").ToString().Trim(), Session("cnGlobal")).Trim() <> "" Then
            Obj_Rpt1.ProjectControl = True

        Else
            Obj_Rpt1.ProjectControl = False
        End If

        Obj_Rpt1.GetAllEmployeeData = True

        ' The entry boxes are cleared each time the lists are reloaded.
        txtActivity.Text = String.Empty
        txtEmployee.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtControlUnits.Text = String.Empty


        lnkSave.Enabled = True

        'Standard User
        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            'Step 1. Get the project ids.
            Obj_Rpt1.CurrentProjectID = Session("gs_UserID").ToString()
            Obj_Rpt1.CurrentUserLoggedIn = Session("gs_UserID").ToString()
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                '***********************************
                'Different sessions for supervisors.
                '***********************************
                'Get the employees who use my projects.
                If Session("Allocate_EmployeeControl") = "False" Then
                    Obj_Rpt1.SkipEmployeeControl = False
                End If

            Else
                Obj_Rpt1.SkipEmployeeControl = True

            End If
            ' Items are fetched with the options built above, including CurrentProjectID set to
            ' the user ID.
            Session("ProjCtrl2Act") = Obj_Rpt1.GetDataTable(Bqws_TableName.Items, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)
            'Get activities for all the employees.

            'Step 2. Get Combination of Employees and vendors.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()

        Else
            'Administrative user. Access to all of the employees.
            '*******************************************************************
            'Supervisor loads all the employees and all the vendor information.
            '*******************************************************************
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            Session("ProjCtrl2Act") = Obj_Rpt1.GetDataTable(Bqws_TableName.Items, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "", 999)

        End If
    End Sub

    ''' <summary>
    ''' Fills the predecessor dropdown with tasks for the given project or employee ID, plus the
    ''' tasks those tasks point to as predecessors. When editing, the current task and the IDs
    ''' gathered for it are left out. With lb_OnNew set, nothing is excluded.
    ''' </summary>
    Private Sub fp_fillPredecessorCombo(ByVal pID As String, Optional ByVal lb_OnNew As Boolean = False)

        Dim Query As String
        Dim filtercol As String
        Dim SelectedTaskrows As DataRow
        Dim Selectedids As String
        Dim NodeGUID As String
        Dim lg_LineID As Guid
        Dim dt As DataTable = Nothing

        SelectedTaskrows = Nothing

        Try

            ' An empty ID leaves the dropdown as it was.
            If pID <> "" Then
                Selectedids = ""
                'Check whether View state is null
                If Not Me.ViewState.Item("lineID") Is Nothing AndAlso _
                    Me.ViewState.Item("lineID") <> "" AndAlso _
                    Guid.TryParse(Me.ViewState.Item("lineID").ToString(), lg_LineID) Then

                    Select Case UCase(Session("gs_DataProvider"))

                        Case "SQL"

                            NodeGUID = "'" & lg_LineID.ToString() & "'"

                        Case Else
                            NodeGUID = "{guid {" & lg_LineID.ToString() & "}}"

                    End Select

                    ' The IDs gathered from the current task's GUID literal go into Selectedids,
                    ' and the task's own literal is added last. With nothing gathered, the list is
                    ' just that one literal.
                    fp_GetTaskIDsRecursively(NodeGUID, Selectedids)
                    If Selectedids = "" Then
                        Selectedids = Selectedids & NodeGUID
                    Else
                        Selectedids = Selectedids & "," & NodeGUID
                    End If

                End If

                ' The filter column follows the view mode, ProjectID for the project label and
                ' EmployeeID otherwise.
                If ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0").ToString Then
                    filtercol = "ProjectID"
                Else
                    filtercol = "EmployeeID"
                End If

                ' Quotes are doubled so the ID stays one SQL string literal, e.g. O'Neil becomes
                ' O''Neil.
                pID = pID.Replace("'", "''")

                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    Query = "SELECT * FROM ("
                    Query = Query & "SELECT LineID,ProjectID,EmployeeID,ID,Units,[Description],StartDate,EndDate,PredecessorTask,PercentComplete,"
                    ' TaskID is the display text, e.g. P1 | E1 | A1 | 8. In the SQL form STR pads
                    ' the number to ten characters, and REPLACE removes the padding.
                    Query = Query & "(ProjectID + ' | ' + EmployeeID+ ' | ' +ID+ ' | ' + REPLACE(str(units),' ','')) AS TaskID FROM EmployeeProjectData where " & filtercol & " ='" & pID & "' "

                    Query = Query & " UNION "

                    Query = Query & " SELECT e1.LineID,e1.ProjectID,e1.EmployeeID,e1.ID,e1.Units,e1.[Description],e1.StartDate,e1.EndDate,e1.PredecessorTask,e1.PercentComplete,"
                    Query = Query & " (ProjectID + ' | ' + EmployeeID+ ' | ' +ID+ ' | ' + REPLACE(str(units),' ','')) AS TaskID from EmployeeProjectData  e1 "
                    Query = Query & " INNER JOIN (SELECT PredecessorTask FROM EmployeeProjectData where " & filtercol & " ='" & pID & "' "
                    Query = Query & ")x ON x.predecessortask=e1.lineid "
                    ' The NOT IN filter is added only when editing with a non-empty exclusion
                    ' list.
                    If lb_OnNew OrElse Selectedids = "" Then
                        Query = Query & ")A;"
                    Else
                        Query = Query & ")A WHERE A.lineid NOT IN(" & Selectedids & ");"
                    End If
                Else
                    Query = "SELECT * FROM ("
                    Query = Query & "SELECT LineID,ProjectID,EmployeeID,ID,Units,Description,StartDate,EndDate,PredecessorTask,PercentComplete,"
                    ' The Access form uses the same query, but without brackets around Description
                    ' and without removing spaces from str(units).
                    Query = Query & "(ProjectID + ' | ' + EmployeeID+ ' | ' +ID+ ' | ' + str(units)) AS TaskID FROM EmployeeProjectData where " & filtercol & " ='" & pID & "' "

                    Query = Query & " UNION "

                    Query = Query & " SELECT e1.LineID,e1.ProjectID,e1.EmployeeID,e1.ID,e1.Units,e1.Description,e1.StartDate,e1.EndDate,e1.PredecessorTask,e1.PercentComplete,"
                    Query = Query & " (ProjectID + ' | ' + EmployeeID+ ' | ' +ID+ ' | ' + str(units)) AS TaskID from EmployeeProjectData  e1 "
                    Query = Query & " INNER JOIN (SELECT PredecessorTask FROM EmployeeProjectData where " & filtercol & " ='" & pID & "' "
                    Query = Query & ")x ON x.predecessortask=e1.lineid "
                    If lb_OnNew OrElse Selectedids = "" Then
                        Query = Query & ")A;"
                    Else
                        Query = Query & ")A WHERE A.lineid NOT IN(" & Selectedids & ");"
                    End If
                End If

                ' The row set comes from the UNION, which also drops rows that appear in both
                ' halves.
                dt = mdlGDataAccess.gf_GetDataTable2(Session("cnGlobal"), Query, True)

                ddPredecessorTask.DataSource = dt

                'add a blank TaskID to top of list to identify tasks with no predecessor.
                SelectedTaskrows = dt.NewRow()
                ' Column 10 is TaskID, the eleventh selected column. The blank row gives an empty
                ' LineID value, which means no predecessor.
                SelectedTaskrows(10) = ""
                dt.Rows.InsertAt(SelectedTaskrows, 0)

                ddPredecessorTask.DataTextField = "TaskID"
                ddPredecessorTask.DataValueField = "LineID"

                ' DataBind copies the rows into list items, so disposing the table in Finally does
                ' not empty the dropdown.
                ddPredecessorTask.DataBind()

            End If

        Catch ex As Exception
            ' On any error the dropdown is emptied rather than left with stale tasks.
            ddPredecessorTask.Items.Clear()
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
            End If

            If Not dt Is Nothing Then
                dt = Nothing
            End If

            If Not dt Is Nothing Then
                SelectedTaskrows = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The keys are the stored priority numbers and the values are the text shown. The empty first
    ''' entry means no priority, which the save routine skips.
    ''' </summary>
    Private Sub fp_fillPriorityCombo()

        Dim dict As New Dictionary(Of String, String)
        dict.Add("", "")
        dict.Add("100", "Urgent")
        dict.Add("80", "High")
        dict.Add("60", "Medium")
        dict.Add("40", "Low")

        ddPriority.DataSource = Nothing
        ddPriority.DataSource = dict
        ddPriority.DataValueField = "Key"
        ddPriority.DataTextField = "Value"
        ddPriority.DataBind()
        ddPriority.SelectedIndex = 0

    End Sub


#Region "Security Functions..."

#Region "Allocate Security"
    ''' <summary>
    ''' Reads the user's permission flags and turns off the matching links. It stores the view and
    ''' access rights in Session and ViewState.
    ''' </summary>
    Private Sub fp_AllocateHrsAndUnitsSecurity(ByVal UID As String)

        'This procedure checks the security and sets the permission for 
        'adding , editing and deleting of items
        Dim j As Short
        Dim lc_SecuritySetting As String
        Dim aSecurityArray(10) As Byte
        Dim i As Short

        ' The strings are converted to Byte, so every one of the 11 flags starts at 1, meaning
        ' allowed.
        For i = 0 To aSecurityArray.Length - 1
            aSecurityArray(i) = "1"

        Next

        ' Adding stays allowed unless flag 1 is read as 0 below.
        Me.ViewState.Item("AllowAddNew") = True
        '1  = Add permission
        '10 = Edit permission
        '100 = Delete Permission
        '1000 = Print Permission

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ' A supervisor gets every flag and right and skips the stored settings.
            aSecurityArray(0) = 1
            aSecurityArray(1) = 1
            aSecurityArray(2) = 1
            aSecurityArray(3) = 1
            aSecurityArray(4) = 1
            aSecurityArray(5) = 1
            aSecurityArray(6) = 1
            aSecurityArray(7) = 1
            aSecurityArray(8) = 1
            aSecurityArray(9) = 1
            aSecurityArray(10) = 1
            Session("Allocate_EmployeeControl") = True
            Session("Allocate_AllowViewAllProjects") = True
            Me.ViewState.Item("Allocate_Allow_Access_To_ All_Emp") = True
            Me.ViewState.Item("Allocate_Update_PercentComplete") = True
            Me.ViewState.Item("Allocate_Update_Memo") = True
            Me.ViewState.Item("Allocate_Allow_Access_To_ Notifications") = True

            Exit Sub
        End If


        ' The setting is read as a bar-separated string of one-character flags.
        lc_SecuritySetting = gf_GetSecuritySettings(54, UID, Session("cnGlobal"), True, False)

        ' Empty fields become 1. Replace does not reuse a bar it has already matched, so extra
        ' passes are needed for runs of empty fields, e.g. "|0|||1|" becomes "|0|1||1|" and then
        ' "|0|1|1|1|".
        lc_SecuritySetting = lc_SecuritySetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Try
            If Left(lc_SecuritySetting, 1) = "|" Then
                ' The first and last characters are dropped, e.g. "|0|1|1|1|" becomes "0|1|1|1".
                lc_SecuritySetting = Mid(lc_SecuritySetting, 2, lc_SecuritySetting.Length - 2)

            End If
            ' Every second character is a flag, so "0|1|1|1" fills indexes 0 to 3 with 0,1,1,1.
            ' The rest keep 1, and fields past index 10 fail and are ignored.
            For i = 0 To Len(Trim(lc_SecuritySetting)) - 1 Step 2

                Try
                    aSecurityArray(j) = "1"
                Catch
                End Try
                Try
                    ' A character that is not a digit fails conversion and leaves the flag at 1.
                    aSecurityArray(j) = lc_SecuritySetting.Substring(i, 1)
                Catch
                    'we have reached the end of the security setting string then set the rest to true
                End Try
                j = j + 1

            Next

        Catch ex As Exception
        End Try
        ' With security off, none of the flags below take effect, and the Session and ViewState
        ' rights are not set here.
        If Session("gb_SecurityOn") = True Then

            'Add Permissions
            If aSecurityArray(0) = 0 Then
                ' A zero in flag 0 ends the response with the permission message, so no other part
                ' of the page runs.
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If

            'New Tasks
            If aSecurityArray(1) = 0 Then
                ' Flag 1 blocks new tasks, including the hidden field and the ViewState copy of
                ' the same right.
                lnkNew.Enabled = False
                hdnAllowAddNew.Value = "0"
                lnkSave.Enabled = False
                Me.ViewState.Item("AllowAddNew") = False

            End If

            'Update Permissions
            If aSecurityArray(2) = 0 Then
                lnkUpdate.Enabled = False

            End If

            'Delete Permissions
            If aSecurityArray(3) = 0 Then
                lnkDelete.Enabled = False
            End If

            'Print Permissions
            If aSecurityArray(4) = 0 Then
                lnkPrint.Enabled = False
                lnkPrintAllocation1.Enabled = False
                lnkPrintAllocation2.Enabled = False
                lnkPrintAllocation3.Enabled = False

            End If

            'AllowViewAllProjects
            If aSecurityArray(5) = 0 Then
                ' Flags 5 to 10 are stored for later use, not applied to controls here.
                Session("Allocate_AllowViewAllProjects") = False

            Else
                Session("Allocate_AllowViewAllProjects") = True

            End If

            If aSecurityArray(6) = 0 Then
                Session("Allocate_EmployeeControl") = False
            Else
                Session("Allocate_EmployeeControl") = True
            End If

            If aSecurityArray(7) = 0 Then
                Me.ViewState.Item("Allocate_Allow_Access_To_ All_Emp") = False
            Else
                Me.ViewState.Item("Allocate_Allow_Access_To_ All_Emp") = True
            End If

            If aSecurityArray(8) = 0 Then
                Me.ViewState.Item("Allocate_Update_PercentComplete") = False
            Else
                Me.ViewState.Item("Allocate_Update_PercentComplete") = True
            End If

            If aSecurityArray(9) = 0 Then
                Me.ViewState.Item("Allocate_Update_Memo") = False
            Else
                Me.ViewState.Item("Allocate_Update_Memo") = True
            End If
            'Notifications
            If aSecurityArray(10) = 0 Then
                Me.ViewState.Item("Allocate_Allow_Access_To_ Notifications") = False
            Else
                Me.ViewState.Item("Allocate_Allow_Access_To_ Notifications") = True
            End If
        End If

    End Sub

#End Region

#End Region

#End Region
End Class


#End Region

End Namespace
