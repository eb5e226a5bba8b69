' Handles a change in the SelectIDtoChange list by loading the candidate IDs of the chosen kind
' into the page's shared DataSet f_dsCommon and preparing the old-ID and new-ID inputs. It first
' sets the merge controls from the selected value, then branches on the selected index. Each
' branch confirms the value agrees with the index, builds a query in the class field fs_SQL, fills
' a named table, publishes that table in Session("SelectedDataDatable") and caps txtNewID at the
' key column's width. An empty result shows an alert, clears Session("SelectedID") and leaves
' early; a non-empty one goes on to fp_FillSelectedID. Several branches narrow rows to records the
' user controls through EmployeeControl, and several add group rows flagged IsGroup = -1 beside
' ordinary rows flagged 0.
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' All of its output goes to control state, ViewState keys, Session entries and the tables of
    ''' f_dsCommon. fp_FillSelectedID is only reached after one of those tables has been filled with
    ''' rows.
    ''' </summary>
    Protected Sub SelectIDtoChange_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectIDtoChange.SelectedIndexChanged

        'If COA show Merge
        If SelectIDtoChange.SelectedItem.Value.ToString.ToUpper = "COA" Then
            chkMerge.Visible = True
            chkMerge.Enabled = True
        Else
            ' Any other choice returns the page to plain rename mode. The free-text new-ID box is
            ' shown, the merge picker and its list image are hidden, and merge is switched off.
            txtNewID.Visible = True
            CmbMergeID.Visible = False
            imglistNew.Visible = False
            chkMerge.Visible = False
            chkMerge.Enabled = False
        End If

        ' Branching is on the position, not the text, so each case also checks SelectedValue. If
        ' the list order changes so that index 1 holds "Employee", case 1 sees a value other than
        ' "Activity" and leaves with nothing loaded.
        Select Case SelectIDtoChange.SelectedIndex
            Case 0 'ClientID
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                ' Merge is reset before the value check, so even a mismatched selection leaves the
                ' checkbox cleared and disabled.
                chkMerge.Checked = False
                chkMerge.Enabled = False
                ' This exit sits before the Try, so unlike the other cases the Finally block does
                ' not run and txtOldID keeps its text. The Label3 update at the end is skipped as
                ' well.
                If SelectIDtoChange.SelectedValue <> "Client" Then
                    Exit Sub
                End If
                Try
                    'check to see if the user is using BL-Lite or BL-Basic
                    If TimeLockRegLic.gs_ProdFlavor = "BAS" Or TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                        Me.ViewState("giClient_SkipEmployeeControl") = True
                    Else
                        'Set the records security
                        Me.ViewState("giClient_SkipEmployeeControl") = gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Client, 15)
                        ' Normalizes whatever the security lookup returned to a strict Boolean. A
                        ' value that compares equal to True stays True and anything else is stored
                        ' as False, so the test below only sees True or False.
                        If Me.ViewState("giClient_SkipEmployeeControl") = True Then
                            Me.ViewState("giClient_SkipEmployeeControl") = True
                        Else
                            Me.ViewState("giClient_SkipEmployeeControl") = False
                        End If
                    End If
                    ' The restricted query is used only when all three conditions hold: control is
                    ' not skipped, Session security is on, and the user is not SUPERVISOR in any
                    ' letter case. And does not short-circuit, so all three operands are evaluated
                    ' each time.
                    If Me.ViewState("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ' Clients are reached indirectly. EmployeeControl rows of ControlType 1
                        ' name projects, and the ClientID of those projects decides which clients
                        ' the user sees. A client with two controlled projects appears once
                        ' because of DISTINCT.
                        fs_SQL = "SELECT Client.ClientID, ClientCompany, ClientLName, ClientFName, 0 as IsGroup "
                        fs_SQL &= "FROM Client "
                        fs_SQL &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                        fs_SQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        ' Doubling single quotes keeps the user ID inside the SQL literal; for
                        ' example, a user ID of O'Neil is written as 'O''Neil'.
                        fs_SQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                        fs_SQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                        fs_SQL &= "ON Client.ClientID = EC.ClientID "
                    Else
                        fs_SQL = "SELECT ClientID, ClientCompany, ClientLName, ClientFName,0 as IsGroup FROM Client "
                    End If
                    ' Client groups are appended as rows shaped like clients: the group ID goes in
                    ' ClientID, the group name in ClientFName, blanks elsewhere, and IsGroup -1
                    ' against 0 for real clients. UNION also drops rows repeated across both
                    ' halves, and the ORDER BY sorts the combined result.
                    fs_SQL &= " UNION "
                    fs_SQL &= " SELECT CGID as ClientID, '' as ClientCompany, '' as ClientLName, CGName as ClientFName, -1 as IsGroup FROM ClientGroup WHERE CGID <> 'ALL'"
                    fs_SQL &= " ORDER BY ClientID;"

                    ' Runs on the session-wide connection held in Session("cnGlobal"); if that
                    ' connection is closed, the adapter opens it for Fill and closes it
                    ' afterwards.
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                    ' f_dsCommon keeps this table between selections, so it must be cleared first;
                    ' otherwise Fill would add the new rows to those from an earlier pick.
                    If Not f_dsCommon.Tables("Client") Is Nothing Then f_dsCommon.Tables("Client").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "Client")
                    ' FillSchema after Fill brings in column metadata such as MaxLength, which the
                    ' txtNewID sizing below reads.
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "Client")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    ' The filled table is stored in Session so it outlives this request. Every
                    ' case writes the same key, so it holds the list of the most recent case that
                    ' got this far.
                    Session("SelectedDataDatable") = f_dsCommon.Tables("Client")

                    ' An empty list ends the handler. The alert names the customized client label,
                    ' the selected ID is cleared, and imgListOld loses its client-side click
                    ' handler. Because Exit Sub is inside the Try, the Finally block still runs.
                    If Not f_dsCommon.Tables("Client") Is Nothing _
                            AndAlso f_dsCommon.Tables("Client").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session("Client_CustomLabel") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("Client") Is Nothing Then
                        ' The new ID cannot be longer than the ClientID column as reported by the
                        ' schema; a column width of 10 limits typing to 10 characters.
                        txtNewID.MaxLength = f_dsCommon.Tables("Client").Columns("ClientID").MaxLength
                    End If
                    CmbMergeID.Text = ""


                Catch ex As Exception
                    ' Errors go to the shared handler and are not rethrown, so the code after End
                    ' Try still runs.
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    ' On success the adapter was already disposed inside the Try. This Dispose
                    ' covers the paths where the query, Fill or FillSchema threw before that
                    ' point.
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    ' Runs on every path out of the Try, including the empty-list exit, and leaves
                    ' the old-ID box blank and focused.
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                ' Only a table holding rows reaches fp_FillSelectedID. The call sits outside the
                ' Try, so an exception from it is not caught by the handler above.
                If Not f_dsCommon.Tables("Client") Is Nothing _
                    AndAlso f_dsCommon.Tables("Client").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 1 'ActivityID
                ' Activity enables merge instead of clearing it. chkMerge.Checked is left
                ' unchanged, and that state feeds the Label3 choice at the end.
                chkMerge.Enabled = True
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    ' Here the value check sits inside the Try, so a mismatch still runs the
                    ' Finally block and clears txtOldID.
                    If SelectIDtoChange.SelectedValue <> "Activity" Then
                        Exit Sub
                    End If
                    'check to see if the user is using BL-Lite or BL-Basic
                    If TimeLockRegLic.gs_ProdFlavor = "BAS" Or TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                        Me.ViewState("giActivity_SkipEmployeeControl") = True
                    Else
                        'Set the records security
                        Me.ViewState("giActivity_SkipEmployeeControl") = gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Activity, 11)
                        If Me.ViewState("giActivity_SkipEmployeeControl") = True Then
                            Me.ViewState("giActivity_SkipEmployeeControl") = True
                        Else
                            Me.ViewState("giActivity_SkipEmployeeControl") = False
                        End If
                    End If
                    ' When restricted, activities come straight from EmployeeControl rows of
                    ' ControlType 2 for this user, with no detour through projects.
                    If Me.ViewState("giActivity_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        fs_SQL = "SELECT Activity.ActivityID, Activity.ActivityDescription, 0 as IsGroup "
                        fs_SQL &= " FROM Activity "
                        fs_SQL &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 2 AND EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                        fs_SQL &= " ON Activity.ActivityID = EC.ControlID "
                    Else
                        fs_SQL = "SELECT ActivityID, ActivityDescription, 0 as IsGroup FROM Activity"
                    End If
                    ' Activity groups join as IsGroup -1 rows, with the group description filling
                    ' ActivityDescription; the 'ALL' group is left out.
                    fs_SQL &= " UNION "
                    fs_SQL &= " SELECT AGID as ActivityID, AGDesc as ActivityDescription, -1 as IsGroup FROM ActivityGroup WHERE AGID <> 'ALL'"

                    fs_SQL &= "ORDER BY ActivityID;"

                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                    ' Cleared for the same reason as the Client table, so an earlier activity load
                    ' does not mix with this one.
                    If Not f_dsCommon.Tables("Activity") Is Nothing Then f_dsCommon.Tables("Activity").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "Activity")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "Activity")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("Activity")

                    If Not f_dsCommon.Tables("Activity") Is Nothing _
                            AndAlso f_dsCommon.Tables("Activity").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session("Activity_CustomLabel") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("Activity") Is Nothing Then
                        ' Caps the new ID at the ActivityID column width taken from the schema.
                        txtNewID.MaxLength = f_dsCommon.Tables("Activity").Columns("ActivityID").MaxLength
                    End If
                    CmbMergeID.Text = ""

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                ' Same gate as in the client case: the follow-up fill runs only for a non-empty
                ' Activity table.
                If Not f_dsCommon.Tables("Activity") Is Nothing _
                    AndAlso f_dsCommon.Tables("Activity").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 2 'EmpID
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    ' Employees cannot be merged, so the checkbox is cleared and disabled before
                    ' anything else.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "Employee" Then
                        Exit Sub
                    End If

                    ' The base filter leaves out rows marked as subs (IsSub null or 0). Rows with
                    ' IsSub = -1 are loaded by the vendor case instead.
                    fs_SQL = "SELECT EmployeeID, EmpLName, EmpFName, IsSub, 0 as IsGroup FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"
                    ' Setting 4 of the Employee module decides whether the list is limited to the
                    ' user's own record; a False result appends an equality test on EmployeeID.
                    ' Unlike the other secured cases, neither the product flavour nor the
                    ' SUPERVISOR name changes this.
                    Me.ViewState("giEmployee_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.Employee, 4)
                    If Me.ViewState("giEmployee_SkipEmployeeControl") = False Then
                        fs_SQL = fs_SQL & " AND EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
                    End If
                    ' The same ViewState key is overwritten with setting 12. When that setting is
                    ' not False, employees whose EmpManager is the user are added with OR.
                    Me.ViewState("giEmployee_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.Employee, 12)
                    If Me.ViewState("giEmployee_SkipEmployeeControl") <> False Then
                        ' AND binds tighter than OR in SQL, so this clause repeats the non-sub
                        ' test itself. With setting 4 False and setting 12 True, the result is the
                        ' user's own row plus the non-sub employees they manage.
                        fs_SQL = fs_SQL & " OR (EmpManager = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND (IsSub IS NULL OR IsSub = 0))"
                    End If
                    fs_SQL &= " UNION "
                    ' Only non-vendor groups (IsVendorGroup = 0) are added. IsVendorGroup fills
                    ' the IsSub column so both halves of the UNION have matching columns, and
                    ' 'ALL' is excluded.
                    fs_SQL &= " SELECT EGID as EmployeeID, '' as EmpLName, EGName as EmpFName, IsVendorGroup as IsSub, -1 as IsGroup FROM EmployeeGroup WHERE EGID <> 'ALL' AND IsVendorGroup = 0 "

                    fs_SQL &= " ORDER BY EmployeeID;"

                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    ' The Emp table is shared with the vendor case, so clearing it also discards
                    ' any vendor list loaded earlier.
                    If Not f_dsCommon.Tables("Emp") Is Nothing Then f_dsCommon.Tables("Emp").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "Emp")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "Emp")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    ' Session now points at the Emp table. A later vendor load reuses that same
                    ' table object and key.
                    Session("SelectedDataDatable") = f_dsCommon.Tables("Emp")

                    If Not f_dsCommon.Tables("Emp") Is Nothing _
                            AndAlso f_dsCommon.Tables("Emp").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session("gs_Employee_CusLabels_0") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If
                    If Not f_dsCommon.Tables("Emp") Is Nothing Then
                        ' The new-ID limit comes from EmployeeID, the same column the vendor case
                        ' sizes from.
                        txtNewID.MaxLength = f_dsCommon.Tables("Emp").Columns("EmployeeID").MaxLength
                    End If
                    CmbMergeID.Text = ""

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("Emp") Is Nothing _
                    AndAlso f_dsCommon.Tables("Emp").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 3 'SFS
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    ' Service fee schedules have no merge, no record-level security and no group
                    ' rows.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "SFS" Then
                        Exit Sub
                    End If

                    ' Lists every schedule by FSID with its name, without the IsGroup column that
                    ' the secured cases add.
                    fs_SQL = "SELECT FSID, FSName FROM FeeSchedule ORDER BY FSID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("SFS") Is Nothing Then f_dsCommon.Tables("SFS").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "SFS")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "SFS")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("SFS")

                    If Not f_dsCommon.Tables("SFS") Is Nothing AndAlso f_dsCommon.Tables("SFS").Rows.Count <= 0 Then
                        ' The message text is fixed here instead of being built from a custom
                        ' session label.
                        Alert.Show("There is no Service Fee Schedule on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("SFS") Is Nothing Then
                        ' Limits the new ID to the FSID column width. Unlike most cases, this one
                        ' leaves CmbMergeID.Text as it was.
                        txtNewID.MaxLength = f_dsCommon.Tables("SFS").Columns("FSID").MaxLength
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("SFS") Is Nothing _
                    AndAlso f_dsCommon.Tables("SFS").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 4 'Budget TM
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    ' Budgets and estimates share the Budget table. This case takes the IsEstimate
                    ' = 0 rows into the BUDGET table, and case 9 takes the IsEstimate = -1 rows
                    ' into ESTIMATE.
                    If SelectIDtoChange.SelectedValue <> "Budget" Then
                        Exit Sub
                    End If

                    ' No security setting or group rows apply to budgets; every non-estimate
                    ' budget is listed by BudgetID.
                    fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget WHERE IsEstimate=0 ORDER BY BudgetID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("BUDGET") Is Nothing Then f_dsCommon.Tables("BUDGET").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "BUDGET")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "BUDGET")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("BUDGET")

                    If Not f_dsCommon.Tables("BUDGET") Is Nothing _
                        AndAlso f_dsCommon.Tables("BUDGET").Rows.Count <= 0 Then
                        ' On the empty path, the budget case also blanks txtNewID before showing
                        ' the alert.
                        txtNewID.Text = ""
                        Alert.Show("There are no " & Session("Budget_CustomLabel") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If
                    If Not f_dsCommon.Tables("BUDGET") Is Nothing Then
                        txtNewID.MaxLength = f_dsCommon.Tables("BUDGET").Columns("BudgetID").MaxLength
                    End If
                    ' Focus goes to txtNewID here, and the Finally block then calls Focus on
                    ' txtOldID.
                    txtNewID.Focus()
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("BUDGET") Is Nothing _
                    AndAlso f_dsCommon.Tables("BUDGET").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If

                ' Runs after the gate above whether or not the load raised an error. It does not
                ' run after the empty-list Exit Sub, which leaves the whole handler.
                lp_BudgetEstimateCommonData()
            Case 5 'Project
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "Project" Then
                        Exit Sub
                    End If
                    'check to see if the user is using BL-Lite or BL-Basic
                    If TimeLockRegLic.gs_ProdFlavor = "BAS" Or TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                        Me.ViewState("giProject_SkipEmployeeControl") = True
                    Else
                        'Set the records security
                        Me.ViewState("giProject_SkipEmployeeControl") = gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Project, 14)
                        If Me.ViewState("giProject_SkipEmployeeControl") = True Then
                            Me.ViewState("giProject_SkipEmployeeControl") = True
                        Else
                            Me.ViewState("giProject_SkipEmployeeControl") = False
                        End If
                    End If
                    If Me.ViewState("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ' Restricted users see only projects joined to their EmployeeControl rows
                        ' of ControlType 1, the same control type the client query uses to reach
                        ' clients.
                        fs_SQL = "SELECT ProjectID, ProjectName, 0 as IsGroup  FROM Project "
                        fs_SQL &= " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
                        fs_SQL &= " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
                    Else
                        fs_SQL = "SELECT ProjectID, ProjectName, 0 as IsGroup FROM Project"
                    End If
                    fs_SQL &= " UNION "
                    ' Project groups are appended as IsGroup -1 rows with PGID as the ID,
                    ' excluding 'ALL'.
                    fs_SQL &= " SELECT PGID as ProjectID, PGName as ProjectName, -1 as IsGroup FROM ProjectGroup WHERE PGID <> 'ALL'"
                    fs_SQL &= " ORDER BY ProjectID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("Project") Is Nothing Then f_dsCommon.Tables("Project").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "Project")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "Project")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    ' The Project table replaces whatever list Session held from the previous
                    ' selection.
                    Session("SelectedDataDatable") = f_dsCommon.Tables("Project")

                    If Not f_dsCommon.Tables("Project") Is Nothing _
                            AndAlso f_dsCommon.Tables("Project").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session("gs_Project_CusLabels_0") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("Project") Is Nothing Then
                        txtNewID.MaxLength = f_dsCommon.Tables("Project").Columns("ProjectID").MaxLength
                    End If
                    CmbMergeID.Text = ""

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("Project") Is Nothing _
                    AndAlso f_dsCommon.Tables("Project").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 6 'Expenses
                ' Like activities, expenses enable merge without resetting its checked state.
                chkMerge.Enabled = True
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    If SelectIDtoChange.SelectedValue <> "Expense" Then
                        Exit Sub
                    End If
                    'check to see if the user is using BL-Lite or BL-Basic
                    If TimeLockRegLic.gs_ProdFlavor = "BAS" Or TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                        Me.ViewState("giExpense_SkipEmployeeControl") = True
                    Else
                        'Set the records security
                        Me.ViewState("giExpense_SkipEmployeeControl") = gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Expense, 11)
                        If Me.ViewState("giExpense_SkipEmployeeControl") = True Then
                            Me.ViewState("giExpense_SkipEmployeeControl") = True
                        Else
                            Me.ViewState("giExpense_SkipEmployeeControl") = False
                        End If
                    End If
                    ' Restricted expense rows come from EmployeeControl with ControlType 3. Across
                    ' these queries, type 1 joins to projects, type 2 to activities and type 3 to
                    ' expenses.
                    If Me.ViewState("giExpense_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        fs_SQL = "SELECT Expense.ExpID, Expense.ExpDescription, 0 as IsGroup "
                        fs_SQL &= " FROM Expense INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        fs_SQL &= " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3) "
                    Else
                        fs_SQL = "SELECT ExpID, ExpDescription, 0 as IsGroup FROM Expense"
                    End If
                    fs_SQL &= " UNION "
                    ' Expense groups from ExpenseGroup are added as IsGroup -1 rows with XGID as
                    ' the ID; 'ALL' is excluded.
                    fs_SQL &= " SELECT XGID as ExpID, XGName as ExpDescription, -1 as IsGroup FROM ExpenseGroup WHERE XGID <> 'ALL'"
                    fs_SQL &= " ORDER BY ExpID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("Expense") Is Nothing Then f_dsCommon.Tables("Expense").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "Expense")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "Expense")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("Expense")

                    If Not f_dsCommon.Tables("Expense") Is Nothing _
                            AndAlso f_dsCommon.Tables("Expense").Rows.Count <= 0 Then
                        ' The alert builds its text from the EC_CustomLabel session entry.
                        Alert.Show("There are no " & Session("EC_CustomLabel") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("Expense") Is Nothing Then
                        txtNewID.MaxLength = f_dsCommon.Tables("Expense").Columns("ExpID").MaxLength
                    End If
                    CmbMergeID.Text = ""

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("Expense") Is Nothing _
                    AndAlso f_dsCommon.Tables("Expense").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 7 'VendorID
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "Vendor" Then
                        Exit Sub
                    End If

                    ' Vendors are Employee rows flagged IsSub = -1, the complement of the employee
                    ' case's filter. No security setting narrows this list.
                    fs_SQL = "SELECT EmployeeID, EmpLName, EmpFName, IsSub, 0 as IsGroup FROM Employee WHERE IsSub = -1"
                    fs_SQL &= " UNION "
                    ' Vendor groups are those with IsVendorGroup = -1. The catch-all excluded here
                    ' is named 'All Vendors' rather than 'ALL'.
                    fs_SQL &= " SELECT EGID as EmployeeID, '' as EmpLName, EGName as EmpFName, IsVendorGroup as IsSub, -1 as IsGroup FROM EmployeeGroup WHERE EGID <> 'All Vendors' AND IsVendorGroup = -1 "
                    fs_SQL &= " ORDER BY EmployeeID;"

                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    ' Writes into the same Emp table as case 2, replacing any employee list held
                    ' there.
                    If Not f_dsCommon.Tables("Emp") Is Nothing Then f_dsCommon.Tables("Emp").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "Emp")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "Emp")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("Emp")

                    If Not f_dsCommon.Tables("Emp") Is Nothing _
                            AndAlso f_dsCommon.Tables("Emp").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session("VNDRCustonLabel") & " records on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If
                    If Not f_dsCommon.Tables("Emp") Is Nothing Then
                        txtNewID.MaxLength = f_dsCommon.Tables("Emp").Columns("EmployeeID").MaxLength
                    End If
                    CmbMergeID.Text = ""

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("Emp") Is Nothing _
                    AndAlso f_dsCommon.Tables("Emp").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 8 'Expense Fee Schedule
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "EFS" Then
                        Exit Sub
                    End If

                    ' Expense fee schedules come from FeeScheduleExp with no security or group
                    ' rows, mirroring the service fee schedule case.
                    fs_SQL = "SELECT FSExpID, FSName FROM FeeScheduleExp ORDER BY  FSExpID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("EFS") Is Nothing Then f_dsCommon.Tables("EFS").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "EFS")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "EFS")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("EFS")

                    If Not f_dsCommon.Tables("EFS") Is Nothing AndAlso f_dsCommon.Tables("EFS").Rows.Count <= 0 Then
                        Alert.Show("There is no Expense Fee Schedule on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("EFS") Is Nothing Then
                        ' Caps the new ID at the FSExpID column width.
                        txtNewID.MaxLength = f_dsCommon.Tables("EFS").Columns("FSExpID").MaxLength
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("EFS") Is Nothing _
                    AndAlso f_dsCommon.Tables("EFS").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
            Case 9 'Budget EX 
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "Estimate" Then
                        Exit Sub
                    End If

                    ' Estimates are the IsEstimate = -1 half of the Budget table. Loading them
                    ' under the name ESTIMATE keeps them from overwriting the BUDGET table.
                    fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget WHERE IsEstimate=-1 ORDER BY BudgetID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("ESTIMATE") Is Nothing Then f_dsCommon.Tables("ESTIMATE").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "ESTIMATE")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "ESTIMATE")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("ESTIMATE")

                    If Not f_dsCommon.Tables("ESTIMATE") Is Nothing _
                                AndAlso f_dsCommon.Tables("ESTIMATE").Rows.Count <= 0 Then
                        ' As in the budget case, the empty path also blanks txtNewID.
                        txtNewID.Text = ""
                        Alert.Show("There is no Expense Fee Schedule on file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")
                        Exit Sub
                    End If
                    If Not f_dsCommon.Tables("ESTIMATE") Is Nothing Then
                        txtNewID.MaxLength = f_dsCommon.Tables("ESTIMATE").Columns("BudgetID").MaxLength
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("ESTIMATE") Is Nothing _
                    AndAlso f_dsCommon.Tables("ESTIMATE").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If

                ' The same follow-up as the budget case runs after an estimate load.
                lp_BudgetEstimateCommonData()
            Case 10 'Chart Of Accounts
                Dim fileOleDbDataAdapter As OleDbDataAdapter = Nothing
                Try
                    ' This is the only case that leaves chkMerge as the first block set it, so
                    ' merge stays available and its checked state is kept.
                    If SelectIDtoChange.SelectedValue <> "COA" Then
                        Exit Sub
                    End If
                    ' Account type names come in through the join. The bracketed aliases give
                    ' display names with spaces, and accounts of a system type are excluded, with
                    ' a null IsSystemType counted as non-system.
                    fs_SQL = "SELECT AccountID , AccountName AS [Account Name],AccountTypeName As [Account Type] "
                    fs_SQL &= "FROM AccountList "
                    fs_SQL &= "INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID "
                    fs_SQL &= " WHERE ( IsSystemType IS NULL OR IsSystemType  = 0 ) "
                    fs_SQL &= " ORDER BY AccountID;"
                    fileOleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("COA") Is Nothing Then f_dsCommon.Tables("COA").Clear()
                    fileOleDbDataAdapter.Fill(f_dsCommon, "COA")
                    fileOleDbDataAdapter.FillSchema(f_dsCommon, SchemaType.Mapped, "COA")
                    'Release resources
                    fileOleDbDataAdapter.Dispose()

                    Session("SelectedDataDatable") = f_dsCommon.Tables("COA")

                    If Not f_dsCommon.Tables("COA") Is Nothing AndAlso f_dsCommon.Tables("COA").Rows.Count <= 0 Then
                        Alert.Show("There is no Account defined on the file", "", False, "", Me.Page.Title)
                        Session("SelectedID") = Nothing
                        imgListOld.Attributes.Remove("onclick")

                        Exit Sub
                    End If

                    If Not f_dsCommon.Tables("COA") Is Nothing Then
                        ' The new account ID is capped at the AccountID column width.
                        txtNewID.MaxLength = f_dsCommon.Tables("COA").Columns("AccountID").MaxLength
                    End If

                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    If fileOleDbDataAdapter IsNot Nothing Then
                        fileOleDbDataAdapter.Dispose()
                        fileOleDbDataAdapter = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                If Not f_dsCommon.Tables("COA") Is Nothing _
                    AndAlso f_dsCommon.Tables("COA").Rows.Count > 0 Then
                    fp_FillSelectedID()
                End If
        End Select
        ' Picks the caption for the second input from the merge state left by the case above. COA
        ' with merge already ticked gives "Merge To:"; a case that cleared Checked, such as
        ' Employee, gives "New ID:". Any early Exit Sub skips this step and keeps the old caption.
        If chkMerge.Enabled = True And chkMerge.Checked = True Then
            Label3.Text = "Merge To:"
        Else
            Label3.Text = "New ID:"
        End If

    End Sub
End Class
