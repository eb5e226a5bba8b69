' Moves every control assignment held by one employee to another employee. Page_Load lets the
' request through only when the session is current and the user holds the needed rights; otherwise
' it writes a message and ends the response. On the first load it keeps the caller flag in
' ViewState, applies per-user security to the controls, and stores two employee lists in Session
' under keys that the client-side GetItems lookup reads. Clicking save runs fp_ReassingEmp. It
' rewrites EmployeeControl and then ProjectControl, removes duplicate rows, then rewrites
' EmployeeProjectData. Focus and the close link are reset on every request.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web.UI

Partial Class Project_Re_AssignEmployee
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only from the query string on the first load; a new page instance is built for each
    ''' postback, so the value is copied into ViewState to last.
    ''' </summary>
    Dim prjempctrl As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the live SessionID is treated as expired;
        ' Response.End stops all further processing of the page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_PROJECTCONTROL") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' VB's Or evaluates both sides, so the security lookup runs even when the UTILITIES flag
        ' is already False.
        If Session("MainSecurity_UTILITIES") = False Or Not gf_GetSingleSecuritySetting(SecurityModuleID.UtilitiesMenu, ModuleAuthority.RecordDelete) Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then

            ' In VB, a string compared with Nothing is compared with an empty string, so an empty
            ' pectrl value counts as absent.
            If Request.QueryString("pectrl") <> Nothing Then
                ' Assigning the query string text to a Boolean converts it; text that can't be
                ' converted throws an InvalidCastException.
                prjempctrl = Request.QueryString("pectrl")
                ViewState("CalledFrom_ProjEmp_Control") = prjempctrl
            End If

            ' If the security setup throws, the exception is passed on and the page is not rendered.
            Try
                Call fp_SetSecurityForReassignment()
            Catch ex As Exception
                Throw
            End Try

            Call control_Attributes()
            Call fp_CallReassignEmp()
        End If

        ' These run on postbacks too, so focus and the close-link visibility are set again after
        ' every save.
        Call fp_SetFocus()
        Call fp_ShowHideControls()

    End Sub

    Private Sub fp_SetFocus()

        ' If the source box is empty it gets focus; if both boxes are filled, save gets focus; if
        ' only the source is filled, the target box gets focus.
        If cmbEmpToReassign.Text = "" Then
            cmbEmpToReassign.Focus()
        ElseIf cmbEmpToReassign.Text <> "" And cmbReassignWith.Text <> "" Then
            lnkSave.Focus()
        Else
            cmbReassignWith.Focus()
        End If

    End Sub

    Private Sub fp_CallReassignEmp()

        Dim str As String
        Dim tbl As DataTable
        Dim FldNo As Integer
        Dim ListWidth As Integer

        'get a list of Items to populate the list
        If UCase(Session("gs_DataProvider")) = "SQL" Then

            ' Source list: employees that appear in EmployeeControl, or as a ControlType 1
            ' ControlID in ProjectControl. COALESCE keeps a null name part from nulling the whole
            ' string under '+'. UNION drops rows present in both halves, so such an employee is
            ' listed once. Each ID reads like 'E01 |. Last |. First |. M |. Title'.
            str = "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'') + ' |. ' + COALESCE(EmpMI,'') + ' |. ' +  COALESCE(EmpTitle,'') as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(EmployeeID) from EmployeeControl)"
            str += " UNION "
            str += "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'') + ' |. ' + COALESCE(EmpMI,'') + ' |. ' +  COALESCE(EmpTitle,'') as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(ControlID) from ProjectControl WHERE ControlType = 1) "
        Else
            ' Jet branch: the & operator treats a null part as empty, so no COALESCE is used.
            str = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(EmployeeID) from EmployeeControl)"
            str += " UNION "
            str += "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(ControlID) from ProjectControl WHERE ControlType = 1) "

        End If


        tbl = New DataTable

        tbl = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), str, 1, 10, CType(Session("MaximumRecords"), Integer), True)

        ListWidth = 2
        FldNo = 1

        ' The key names passed to GetItems in Page_PreRender match these Session keys, so typing
        ' in each box searches the matching table.
        Session("SelectedEmpToReassign") = tbl

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' Target list: only employees whose Status is 'Active', ordered by EmployeeID.
            str = "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'') + ' |. ' + COALESCE(EmpMI,'') + ' |. ' +  COALESCE(EmpTitle,'') AS ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
        Else
            str = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle AS ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
        End If

        tbl = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), str, 1, 10, CType(Session("MaximumRecords"), Integer), True)

        Session("SelectedEmpReassignWith") = tbl

        ' Each popup names its own textbox in reqtextbxName, so a pick from the full list fills
        ' the matching box.
        imgList.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=28&ReqObj=" & FldNo & "&reqtextbxName=cmbEmpToReassign&flts=True','divFullList','cmbEmpToReassign');")
        imgList1.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & ListWidth & "&ReqObj=" & FldNo & "&reqtextbxName=cmbReassignWith&flts=True','divFullList','cmbReassignWith');")
    End Sub

    ''' <summary>
    ''' Runs only on the first load. It disables the editing controls when the user lacks rights.
    ''' The test applies only when security is on and the user ID, upper-cased, is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_SetSecurityForReassignment()

        'Verify whether the Security is ON for a user (Configuration Module for Directory -> Security) (this is not for SUPERVISOR rights)
        If Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            'Check for the employee Updates change from configuration based on Security Settings as 'Employee' defined under 'Add/Modify List/Records' Module in 'Security' under Setup Tab
            If gf_GetSingleSecuritySetting(SecurityModuleID.ProjectControl, ModuleAuthority.AccessOK) = False Then
                cmbReassignWith.Enabled = False
                cmbEmpToReassign.Enabled = False
                lnkSave.Enabled = False

                imgList.Visible = False
                imgList1.Visible = False
            End If

            ' Save is disabled if either right is missing: RecordUpdate on
            ' AllocationAndForecasting, or AccessOK on Employee.
            If gf_GetSingleSecuritySetting(SecurityModuleID.AllocationAndForecasting, ModuleAuthority.RecordUpdate) = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Employee, ModuleAuthority.AccessOK) = False Then
                lnkSave.Enabled = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Each step runs in order and a failed Try shows an alert and exits. Earlier updates are not
    ''' rolled back, so a failure in ProjectControl leaves EmployeeControl already moved.
    ''' </summary>
    Private Sub fp_ReassingEmp()

        Dim strSQL As String = ""
        Dim tbl As DataTable
        Dim Ctr As Integer

        If cmbReassignWith.Text = "" Or cmbEmpToReassign.Text = "" Then Return

        ' Repeats the rights check from fp_SetSecurityForReassignment at save time, so the write
        ' is refused here as well as by the disabled link.
        If Not fp_CanSaveReassignment() Then Return

        'Validate to check that the reassign with and reassign to is not same 
        If cmbReassignWith.Text = cmbEmpToReassign.Text Then
            Alert.Show("The From and To " & Session("gs_Employee_CusLabels_0") & " cannot be same.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        'Update EmployeeControl table replacing EmployeeID
        Try

            ' Single quotes are doubled so names such as O'Neil stay inside the SQL literal.
            strSQL = "UPDATE EmployeeControl SET " & "EmployeeID = '" & Replace(cmbReassignWith.Text.Trim, "'", "''") & "'," 'Leaving a space beetween the two strings
            ' Jet date literals need # delimiters; other providers get a quoted string. The stamp
            ' is the current time converted to UTC, then formatted by MakeUSDATE.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# " 'Leaving a space beetween the two strings
            Else
                strSQL = strSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' " 'Leaving a space beetween the two strings
            End If

            strSQL = strSQL & " WHERE EmployeeID = '" & Replace(cmbEmpToReassign.Text, "'", "''") & "';"

            Call gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
            ' Each completed table update gets its own log entry.
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), Session("gs_Employee_CusLabels_0"), Session("gs_Employee_CusLabels_0") & "Re-Assign updated", cmbReassignWith.Text.Trim & " for " & cmbEmpToReassign.Text.Trim & CStr(Date.Now))


        Catch ex As Exception
            Alert.Show("The " & Session("gs_Employee_CusLabels_0") & " could not be re-assigned.", "", False, "", Me.Page.Title)
            Exit Sub
        End Try

        ' '--Update ProjectControl table replacing Employee StringID
        Try
            ' Every ProjectControl row whose ControlID equals the old ID is changed, whatever its
            ' ControlType.
            strSQL = "UPDATE ProjectControl SET " & "ControlID = '" & Replace(cmbReassignWith.Text.Trim, "'", "''") & "'," 'Leaving a space beetween the two strings
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# " 'Leaving a space beetween the two strings
            Else
                strSQL = strSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' " 'Leaving a space beetween the two strings
            End If

            strSQL = strSQL & " WHERE ControlID = '" & Replace(cmbEmpToReassign.Text, "'", "''") & "';"


            Call gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), Session("gs_Employee_CusLabels_0"), Session("gs_Employee_CusLabels_0") & "Re-Assign updated", cmbReassignWith.Text.Trim & " for " & cmbEmpToReassign.Text.Trim & CStr(Date.Now))


        Catch ex As Exception
            Alert.Show("The " & Session("gs_Employee_CusLabels_0") & " could not be re-assigned.", "", False, "", Me.Page.Title)
            Exit Sub
        End Try

        ' After the move, the new employee may hold the same EmployeeID, ControlType and ControlID
        ' twice. This finds each such group.
        strSQL = "SELECT COUNT(*), EmployeeID, ControlType, ControlID FROM EmployeeControl GROUP BY EmployeeID, ControlType, ControlID HAVING COUNT(*) > 1;"

        tbl = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True)

        If tbl.Rows.Count > 0 Then

            'remove the extra emp,control,controlID record
            For Ctr = 0 To tbl.Rows.Count - 1
                ' The scalar query yields one EmployeeControlID from the group. Only one row per
                ' group is deleted, so a group of 2 ends with 1, while a group of 3 still has 2
                ' after one pass.
                strSQL = "SELECT EmployeeControlID FROM  EmployeeControl WHERE EmployeeID ='" & Replace(tbl.Rows(Ctr)("EmployeeID").ToString, "'", "''") & "' AND ControlType = " & tbl.Rows(Ctr)("ControlType") & " AND ControlID = '" & Replace(tbl.Rows(Ctr)("ControlID").ToString, "'", "''") & "';"
                Dim EmpControlRecID As String = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)).ToString

                strSQL = "DELETE FROM EmployeeControl WHERE EmployeeControlID ='" & Replace(EmpControlRecID, "'", "''") & "';"
                ' A history record is written only when the delete removed a row and the ID text
                ' was not empty.
                If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL) > 0 AndAlso EmpControlRecID <> "" Then
                    Call gp_ChangeIDHistoryAddRecord(1, "EmployeeControl", EmpControlRecID, EmpControlRecID, System.Web.HttpContext.Current.Session("gs_UserID").ToString)
                End If
            Next Ctr
        End If

        ' Same duplicate cleanup for ProjectControl, grouped by ProjectID, ControlType and
        ' ControlID.
        strSQL = "SELECT COUNT(*) , ProjectID, ControlType, ControlID FROM ProjectControl GROUP BY ProjectID, ControlType, ControlID hAVING COUNT(*) > 1;"
        tbl = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True)

        If tbl.Rows.Count > 0 Then

            'remove the extra project,control,controlID record
            For Ctr = 0 To tbl.Rows.Count - 1
                strSQL = "SELECT ProjectControlID FROM  ProjectControl WHERE ProjectID ='" & Replace(tbl.Rows(Ctr)("ProjectID").ToString, "'", "''") & "' AND ControlType = " & tbl.Rows(Ctr)("ControlType") & " AND ControlID = '" & Replace(tbl.Rows(Ctr)("ControlID").ToString, "'", "''") & "';"
                Dim ProjControlRecID As String = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)).ToString

                strSQL = "DELETE FROM ProjectControl WHERE ProjectControlID ='" & Replace(ProjControlRecID, "'", "''") & "';"
                If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL) > 0 AndAlso ProjControlRecID <> "" Then
                    Call gp_ChangeIDHistoryAddRecord(1, "ProjectControl", ProjControlRecID, ProjControlRecID, System.Web.HttpContext.Current.Session("gs_UserID").ToString)
                End If
            Next Ctr
        End If

        ' Only rows with IsEmployeeGroup = 0 are moved; group rows keep the old EmployeeID.
        Try
            '--update EmployeeProjectData table with new EmployeeID 
            strSQL = "UPDATE EmployeeProjectData SET " & "EmployeeID = '" & Replace(cmbReassignWith.Text.Trim, "'", "''") & "'," 'Leaving a space beetween the two strings

            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# " 'Leaving a space beetween the two strings
            Else
                strSQL = strSQL & " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' " 'Leaving a space beetween the two strings
            End If

            strSQL = strSQL & " WHERE IsEmployeeGroup = 0 AND EmployeeID = '" & Replace(cmbEmpToReassign.Text, "'", "''") & "';"

            Call gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSQL)
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), Session("gs_Employee_CusLabels_0"), Session("gs_Employee_CusLabels_0") & "Re-Assign updated", cmbReassignWith.Text.Trim & " for " & cmbEmpToReassign.Text.Trim & CStr(Date.Now))

        Catch ex As Exception
            Alert.Show("The " & Session("gs_Employee_CusLabels_0") & " could not be re-assigned.", "", False, "", Me.Page.Title)
            Exit Sub
        End Try

        'Display Confirmation Message after Successfull Add 
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Re_AssignEmployee), "Confirmation Message", "<script language=Javascript> " &
                                                    "gf_DisplayUpdateAddMessage('" & Session("gs_Employee_CusLabels_0") & " Re-Assigned Successfully!','MID'); " &
                                                    "</script>")

    End Sub

    ''' <summary>
    ''' Returns False under the same conditions that make fp_SetSecurityForReassignment disable the
    ''' save link. It returns True when security is off or the user is SUPERVISOR.
    ''' </summary>
    Private Function fp_CanSaveReassignment() As Boolean

        If Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If gf_GetSingleSecuritySetting(SecurityModuleID.ProjectControl, ModuleAuthority.AccessOK) = False Then
                Return False
            End If

            If gf_GetSingleSecuritySetting(SecurityModuleID.AllocationAndForecasting, ModuleAuthority.RecordUpdate) = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Employee, ModuleAuthority.AccessOK) = False Then
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub fp_ShowHideControls()

        ' CBool of an empty ViewState entry gives False, so the close link shows unless the page
        ' was opened with a true pectrl.
        If CBool(ViewState("CalledFrom_ProjEmp_Control")) = True Then

            'Hide controls that are not required.
            lnkClose.Visible = False

        Else

            lnkClose.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Called once on the first load; the help link's return false keeps the click from posting
    ''' back.
    ''' </summary>
    Public Sub control_Attributes()
        Call fp_ShowHideControls()

        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/re_assign.htm',false);return false;")
    End Sub

    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

        ' Typing a '[' clears the box before the lookup runs. GetItems then filters the Session
        ' table named by its third argument.
        cmbEmpToReassign.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedEmpToReassign',true)")
        cmbEmpToReassign.Attributes.Add("autocomplete", "off")
        cmbEmpToReassign.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbEmpToReassign')")

        '--Added this code for changes made for Reassign filter based on the Changes in For Active status filter in drop downs from FW#2480
        cmbReassignWith.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedEmpReassignWith',true)")
        ' Browser autocomplete is turned off so its suggestions don't cover the match list. On
        ' blur the lstMatch list is hidden.
        cmbReassignWith.Attributes.Add("autocomplete", "off")
        cmbReassignWith.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbReassignWith')")

    End Sub

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        Call fp_SaveOnClick()
    End Sub

    ''' <summary>
    ''' Visibility is reapplied after the save so the close link keeps its state whether the save
    ''' succeeded or exited early.
    ''' </summary>
    Private Sub fp_SaveOnClick()
        Call fp_ReassingEmp()
        Call fp_ShowHideControls()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        ' Emits a script block that calls LogoutNavigator in the browser when the page reloads
        ' after this postback.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Re_AssignEmployee), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub
End Class
