#Region " Imports "
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
#End Region

''' <summary>
''' Copies an existing project record into a new one from a popup form, keyed by a code and phase
''' the user types, and can also copy its phase tree and related rows. On first load Page_Load wires
''' the client handlers, caches the projects the user may pick as a source in
''' Session("ProjCloneData") and presets the option checkboxes. lnkSave_Click then runs
''' fp_CreateClone, which inserts the top row itself and, when the source has phases, hands off to
''' fp_CloneProjects_Recursion; that method walks the phase children depth first and inserts each
''' one through fp_ClonePhase. Positions in chklistProjectCloneSetting act as switches read
''' throughout: 0 phase copy and copy mode, 1 group links, 2 time and expense settings, 3 to-dos, 4
''' project control, 5 allocations, 6 memo, 7 file paths, 8 account IDs, 9 class.
''' Session("ProjectID") holds the source ID during a clone, and fp_ClonePhase reads it again.
''' </summary>
Public Class ProjectClone
    Inherits System.Web.UI.Page
    'Storing the Datatable in a Private variable to be used across the form.
    Private f_dtProject As DataTable
    ''' <summary>
    ''' Used only by fp_PopulateProjectDataTable, which replaces its select text before each fill.
    ''' </summary>
    Dim OleDbDataAdapter1 As New OleDbDataAdapter

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


#Region " Page Load "
    ''' <summary>
    ''' Runs on every request. The session check comes first, so an expired session never reaches
    ''' the form setup or the click handlers.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                                Handles MyBase.Load

        ' Session("ID") must match the current SessionID. On a mismatch, such as a fresh session
        ' where the key is empty, the timeout message is written and Response.End stops the
        ' request, so no later events run.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Form setup runs only on the first request. On postbacks the controls keep their posted
        ' state, including the user's checkbox choices, which fp_SetCustomLabelsSetting would
        ' otherwise reset.
        If Not Page.IsPostBack Then
            fp_ControlAttributes()

            ' CType turns a missing session value into False, so without the AllowAddNew_Proj flag
            ' the entry boxes and the save link are disabled.
            txtCloneCode.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            txtClonePhase.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            txtCloneDescrpt.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)


            lnkSave.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)

            fp_MacSettings()

            fp_DisplayCustomLabels()

            ' The autocomplete and fp_CloneProjects_Recursion both read the table this stores in
            ' session, so it must run before either is used.
            fp_PopulateCloneCombo()

            ' The source box starts with the current Session("ProjectID"). fp_CreateClone later
            ' reads the source from this box, not from session.
            txtProjClone.Text = Session("ProjectID")
            txtCloneCode.Focus()

            ' Presets the option ticks after the labels are set up. Because this runs only on
            ' first load, a user's unticking survives postbacks.
            fp_SetCustomLabelsSetting()


        End If
    End Sub
#End Region 'ok

#Region " Data Fill And Display "

#Region "Custom Labels"
    Private Sub fp_DisplayCustomLabels()
        Try

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

#End Region 'ok

#Region " Mac Settings "
    Private Sub fp_MacSettings()

    End Sub
#End Region 'ok

#Region " Control Attributes "

    Private Sub fp_ControlAttributes()


        txtCloneCode.Attributes.Add("onchange", "javascript:getValue();")
        txtClonePhase.Attributes.Add("onchange", "javascript:getValue2();")
        ' Each of the three entry boxes calls the client CleanString on blur, before its text is
        ' posted.
        txtCloneCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClonePhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCloneDescrpt.Attributes.Add("onblur", "javascript:CleanString(this)")

    End Sub

#End Region 'ok

#Region " Populate Clone Combo "

    ''' <summary>
    ''' Builds the list of projects the user may pick as a clone source and stores it as a DataTable
    ''' in Session("ProjCloneData"). Nothing is bound here; Page_PreRender passes this session key
    ''' to the lookup page, and the phase-ID search reads the same table.
    ''' </summary>
    Private Sub fp_PopulateCloneCombo()

        Dim sql As String
        Dim dt As DataTable

        ' The display column joins ID, name, client and employee with the ' |. ' separator that
        ' Page_PreRender also hands to gf_HideListBox. The SQL provider branch uses + with
        ' coalesce on ProjectName; the other branch uses & concatenation.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sql = "SELECT ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'') + ' |. ' +  ClientID + ' |. ' + EmployeeID as ID "
        Else
            sql = "SELECT ProjectID, ProjectID & ' |. ' & ProjectName & ' |. ' &  ClientID & ' |. ' & EmployeeID as ID "
        End If

        sql &= " FROM Project  "

        ' Employee control filtering applies only when security is on, the project skip flag is
        ' off and the upper-cased user ID is not SUPERVISOR. The inner join then keeps only
        ' projects listed for the user in EmployeeControl with ControlType 1.
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            ' Single quotes in the user ID are doubled so the value stays inside the SQL literal,
            ' e.g. ab'c becomes ab''c.
            sql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
            sql = sql & " ON Project.ProjectID = EC.ControlID "

        End If
        sql = sql & " ORDER BY ProjectID;"


        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sql, 0, 10, CType(Session("MaximumRecords"), Integer), True)

        Session("ProjCloneData") = dt

    End Sub
#End Region 'ok

#End Region

#Region " Create Clone "
    ''' <summary>
    ''' Saves the clone in steps: the top row, then the phase tree, then the related copies. Any
    ''' exception lands in the outer Catch, which shows a generic error alert and leaves the window
    ''' open. Each step writes straight through the session connection, so rows saved before a
    ''' failure remain.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim ldsProject As DataTable
        Dim objSqlAdapter As OleDbDataAdapter
        Dim objSqlBuilder As OleDbCommandBuilder
        Dim drNewItem As DataRow
        Dim lsSQL As String
        Dim lstrErrMsg As String = String.Empty

        Try


            Dim lsCloneToVal As String


            ' A blank code stops the save with a client alert. Because Exit Sub leaves from inside
            ' Try, the Finally block still clears the entry boxes.
            If Trim(txtCloneCode.Text) = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Project code cannot be left blank.') </script>")
                Exit Sub
            End If
            ' The new key is the code and phase joined by a colon, e.g. code ABC and phase 02 give
            ' ABC:02, and a blank phase gives ABC:. The recursion later splits keys on this colon.
            txtCloneID.Text = txtCloneCode.Text & ":" & txtClonePhase.Text

            lsCloneToVal = txtProjClone.Text
            ' From here on, Session("ProjectID") names the source project. fp_ClonePhase reads it
            ' again to refresh the group tables after each phase insert.
            Session("ProjectID") = lsCloneToVal

            ''------------------------------
            'If the item is duplicating an existing record, abort the item save
            '------------------------------
            If ff_IsDuplicateProjectID(txtCloneID.Text.Trim) = True Then
                Exit Sub
            End If
            ' Loads only the source row. The new row is added to this same table, so its schema
            ' drives the insert.
            lsSQL = "SELECT * FROM Project WHERE ProjectID='" & Replace(Trim(Session("ProjectID")), "'", "''") & "' "

            objSqlAdapter = New OleDbDataAdapter(lsSQL, CType(Session("CnGlobal"), OleDbConnection))


            ldsProject = New DataTable
            ' The command builder derives the INSERT from this SELECT on the adapter. Update needs
            ' that INSERT to save the added row.
            objSqlBuilder = New OleDbCommandBuilder(objSqlAdapter)
            objSqlAdapter.Fill(ldsProject)

            ' With option 0 ticked, the copy keeps the source's status and dates, and its phases
            ' are cloned afterwards. Otherwise the else branch builds a fresh Active project with
            ' no phase copy. A source that returns no row also falls to the else branch.
            If chklistProjectCloneSetting.Items(0).Selected = True And ldsProject.Rows.Count > 0 Then
                Dim lsItemID As String
                'Get a new row for the curr table
                drNewItem = ldsProject.NewRow()

                'Fill the new row with the old values
                drNewItem.ItemArray = ldsProject.Rows(0).ItemArray

                'Switch the IDs so that you have a fresh row
                drNewItem.Item("ProjectID") = txtCloneID.Text.Trim

                'updating the passed row's data
                lsItemID = txtCloneCode.Text
                ' ProjectCode is stored trimmed, while ProjectPhase keeps the text as typed.
                drNewItem.Item("ProjectCode") = txtCloneCode.Text.Trim
                drNewItem("ProjectPhase") = txtClonePhase.Text

                drNewItem("ProjectStatus") = ldsProject.Rows(0).Item("ProjectStatus")

                If chklistProjectCloneSetting.Items(8).Selected = True Then
                    ' Appending an empty string turns DBNull into "", so each account ID is
                    ' assigned only when the source has a non-empty value; otherwise the copied
                    ' value stays as it is.
                    If ldsProject.Rows(0).Item("IncomeAccountID") & "" <> "" Then
                        drNewItem("IncomeAccountID") = ldsProject.Rows(0).Item("IncomeAccountID")
                    End If

                    If ldsProject.Rows(0).Item("ExpenseAccountID") & "" <> "" Then
                        drNewItem("ExpenseAccountID") = ldsProject.Rows(0).Item("ExpenseAccountID")
                    End If

                    If ldsProject.Rows(0).Item("ARAccountID") & "" <> "" Then
                        drNewItem("ARAccountID") = ldsProject.Rows(0).Item("ARAccountID")
                    End If

                    If ldsProject.Rows(0).Item("LiabilityAccountID") & "" <> "" Then
                        drNewItem("LiabilityAccountID") = ldsProject.Rows(0).Item("LiabilityAccountID")
                    End If

                End If

                If chklistProjectCloneSetting.Items(9).Selected = True Then
                    ' The class is taken from the source when it is a non-empty GUID. Otherwise
                    ' the GENERAL_PROJECT_CLASS setting is used, and a blank setting leaves
                    ' ClassID null. A setting that is not a valid GUID makes Guid.Parse throw,
                    ' which ends in the error alert.
                    If IsDBNull(ldsProject.Rows(0).Item("ClassID")) = False AndAlso CType(ldsProject.Rows(0).Item("ClassID"), Guid) <> Guid.Empty Then
                        drNewItem("ClassID") = ldsProject.Rows(0).Item("ClassID")
                    Else
                        Dim ls_ClassID As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", "", False, "")
                        If ls_ClassID <> "" Then
                            drNewItem("ClassID") = Guid.Parse(ls_ClassID)
                        Else
                            drNewItem("ClassID") = DBNull.Value
                        End If
                    End If
                End If


                ' A blank description keeps the source's ProjectName from the copied values.
                If txtCloneDescrpt.Text.Trim <> "" Then
                    drNewItem("ProjectName") = txtCloneDescrpt.Text.Trim()
                End If

                ' Unticked option 6 empties the memo. This branch stores an empty string; the else
                ' branch stores null.
                If chklistProjectCloneSetting.Items(6).Selected = False Then
                    drNewItem("ProjectMemo") = ""
                End If

                'Time and Expense Defaults
                If chklistProjectCloneSetting.Items(2).Selected = False Then
                    ' With option 2 unticked, each time and expense switch is reset from
                    ' gf_GetSettings. The value comes back as text, with the third argument as its
                    ' default (e.g. -1 for ShowACTSummary), and CInt converts it. All the
                    ' remaining flags below are cleared to 0.
                    drNewItem("SkipTEEVal") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))
                    drNewItem("SkipELEval") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
                    drNewItem("TEMemoRequired") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, ""))
                    drNewItem("ELMemoRequired") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, ""))
                    drNewItem("ShowACTSummary") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, ""))
                    drNewItem("ShowGST") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "0", False, ""))
                    drNewItem("ACRateSwitch") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))
                    drNewItem("StopatLimit") = 0
                    drNewItem("Use_EmpfromBudgetOnly") = 0
                    drNewItem("ProjectControlOff") = 0
                    drNewItem("Use_ACfromBudgetOnly") = 0
                    drNewItem("Use_ECfromBudgetOnly") = 0
                    drNewItem("PreventTEEL") = 0
                    drNewItem("StopatCtrlHrs") = 0
                    drNewItem("StopatCtrlExp") = 0
                    drNewItem("AutoApproveTE") = 0
                    drNewItem("AutoApproveEL") = 0
                    drNewItem("UseProjectMemoOnInv") = 0
                    drNewItem("AlwaysInBR") = 0
                    drNewItem("NoTax") = 0
                    drNewItem("ExpPartofContract") = 0
                    drNewItem("PreventEL") = 0
                    drNewItem("MSTNoItemTax") = 0
                    drNewItem("METNoItemTax") = 0
                End If

                'File Paths
                If chklistProjectCloneSetting.Items(7).Selected = False Then
                    drNewItem("ProjectInvoiceFile") = ""
                    drNewItem("ProjectMIFile") = ""
                    drNewItem("ProjectStatementFile") = ""
                    drNewItem("ProjectJointInvFile") = ""
                End If


                ' In this branch the copy is a top-level project: the phase flag and parent link
                ' are cleared, along with the external link IDs.
                drNewItem("ProjectIsPhase") = 0
                drNewItem("ParentProjectID") = DBNull.Value

                drNewItem("SBALinkID") = DBNull.Value
                drNewItem("PTLinkID") = DBNull.Value
                drNewItem("MYOBLinkID") = DBNull.Value
                drNewItem("QBLinkID") = DBNull.Value
                drNewItem("QBClassID") = DBNull.Value

                ' Fill leaves the source row unchanged, so Update sends only the added row, as one
                ' INSERT.
                ldsProject.Rows.Add(drNewItem)
                'Update the DB and the Dataset
                objSqlAdapter.Update(ldsProject)



                ''---Clone DAT

                Dim strNewPhaseID As String = Trim(Session("ProjectID").ToString)
                Dim strLastPhaseChar As String = ""
                Dim iPhaseNumber As Integer = 0
                Dim strNewCode As String = txtProjClone.Text.Trim ' Source Clone ID
                Dim strNewPhase As String
                Dim newProjCode As String
                Dim newProjPhase As String
                Dim strDBQuery As String

                ' Counts the source's phases: rows whose ParentProjectID is the source ID and
                ' whose ProjectIsPhase is -1. The scalar is compared as text, so both an empty
                ' result and "0" skip the phase copy.
                strDBQuery = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Replace(strNewCode, "'", "''") & "' AND ProjectIsPhase = -1;"

                strLastPhaseChar = gf_ExecuteQueryScalar(strDBQuery, CType(Session("cnGlobal"), OleDbConnection))

                If strLastPhaseChar <> "" And strLastPhaseChar <> "0" Then

                    If chklistProjectCloneSetting.Items(0).Selected = True Then


                        newProjCode = txtCloneCode.Text.Trim
                        newProjPhase = txtClonePhase.Text.Trim
                        ' The top call passes no parent ID, so the recursion inserts only the
                        ' phase children. The top row was saved above, and its related data is
                        ' copied below.
                        fp_CloneProjects_Recursion(strNewCode, newProjCode, newProjPhase, "", "", False, "")
                    End If
                End If
            Else

                ' Reached when option 0 is unticked or no source row was found. With no row,
                ' Rows(0) throws and the outer Catch shows the error alert.
                ldsProject.Clear()
                lsSQL = "SELECT Project.* FROM Project WHERE ProjectID='" & Replace(Trim(Session("ProjectID")), "'", "''") & "'"
                objSqlAdapter.SelectCommand.CommandText = lsSQL
                objSqlBuilder = New OleDbCommandBuilder(objSqlAdapter)
                objSqlAdapter.Fill(ldsProject)
                '-----------------------------------------------------------------------'
                'Get a new row for the curr table
                drNewItem = ldsProject.NewRow()
                'Fill the new row with the old values
                drNewItem.ItemArray = ldsProject.Rows(0).ItemArray

                'Switch the IDs so that you have a fresh row
                drNewItem.Item("ProjectID") = txtCloneID.Text
                'updating the passed row's data
                drNewItem("ProjectCode") = txtCloneCode.Text.Trim
                'fix for task 1113 to avoid inserting "" when cloning
                If txtClonePhase.Text.Trim <> "" Then
                    ' A blank phase is stored as null rather than an empty string, while the new
                    ' ID still ends in a colon.
                    drNewItem("ProjectPhase") = txtClonePhase.Text.Trim
                Else
                    drNewItem("ProjectPhase") = DBNull.Value
                End If
                ' Unlike the option 0 branch, this copy restarts as an Active project starting
                ' now, with no due date, no parent and no QBLinkID. The other link IDs keep the
                ' source's values.
                drNewItem("ProjectStatus") = "Active"
                drNewItem("ProjectStartDate") = Now
                drNewItem("DueDate") = DBNull.Value
                drNewItem("ProjectIsPhase") = 0
                drNewItem("ParentProjectID") = DBNull.Value
                drNewItem("QBLinkID") = DBNull.Value

                If chklistProjectCloneSetting.Items(8).Selected = True Then
                    'PRPC 110 Add Account ID to fields linked on the Project Copy page
                    If ldsProject.Rows(0).Item("IncomeAccountID") & "" <> "" Then
                        drNewItem("IncomeAccountID") = ldsProject.Rows(0).Item("IncomeAccountID")
                    End If

                    If ldsProject.Rows(0).Item("ExpenseAccountID") & "" <> "" Then
                        drNewItem("ExpenseAccountID") = ldsProject.Rows(0).Item("ExpenseAccountID")
                    End If

                    If ldsProject.Rows(0).Item("ARAccountID") & "" <> "" Then
                        drNewItem("ARAccountID") = ldsProject.Rows(0).Item("ARAccountID")
                    End If

                    If ldsProject.Rows(0).Item("LiabilityAccountID") & "" <> "" Then
                        drNewItem("LiabilityAccountID") = ldsProject.Rows(0).Item("LiabilityAccountID")
                    End If

                End If
                If chklistProjectCloneSetting.Items(9).Selected = True Then
                    If IsDBNull(ldsProject.Rows(0).Item("ClassID")) = False AndAlso CType(ldsProject.Rows(0).Item("ClassID"), Guid) <> Guid.Empty Then
                        drNewItem("ClassID") = ldsProject.Rows(0).Item("ClassID")
                    Else
                        Dim ls_ClassID As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_PROJECT_CLASS", "", False, "")
                        If ls_ClassID <> "" Then
                            drNewItem("ClassID") = Guid.Parse(ls_ClassID)
                        Else
                            drNewItem("ClassID") = DBNull.Value
                        End If
                    End If
                End If

                ' LastUpdated is stamped in UTC here; the option 0 branch keeps the source's
                ' value.
                drNewItem("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If txtCloneDescrpt.Text.Trim <> "" Then
                    drNewItem("ProjectName") = txtCloneDescrpt.Text.Trim()
                End If

                If chklistProjectCloneSetting.Items(6).Selected = False Then
                    drNewItem("ProjectMemo") = DBNull.Value
                End If

                'Time and Expense Defaults
                If chklistProjectCloneSetting.Items(2).Selected = False Then
                    drNewItem("SkipTEEVal") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))
                    drNewItem("SkipELEval") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
                    drNewItem("TEMemoRequired") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, ""))
                    drNewItem("ELMemoRequired") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, ""))
                    drNewItem("ShowACTSummary") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, ""))
                    drNewItem("ShowGST") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "0", False, ""))
                    drNewItem("ACRateSwitch") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))
                    drNewItem("StopatLimit") = 0
                    drNewItem("Use_EmpfromBudgetOnly") = 0
                    drNewItem("ProjectControlOff") = 0
                    drNewItem("Use_ACfromBudgetOnly") = 0
                    drNewItem("Use_ECfromBudgetOnly") = 0
                    drNewItem("PreventTEEL") = 0
                    drNewItem("StopatCtrlHrs") = 0
                    drNewItem("StopatCtrlExp") = 0
                    drNewItem("AutoApproveTE") = 0
                    drNewItem("AutoApproveEL") = 0
                    drNewItem("UseProjectMemoOnInv") = 0
                    drNewItem("AlwaysInBR") = 0
                    drNewItem("NoTax") = 0
                    drNewItem("ExpPartofContract") = 0
                    drNewItem("PreventEL") = 0
                    drNewItem("MSTNoItemTax") = 0
                    drNewItem("METNoItemTax") = 0

                End If

                'File Paths
                If chklistProjectCloneSetting.Items(7).Selected = False Then
                    drNewItem("ProjectInvoiceFile") = ""
                    drNewItem("ProjectMIFile") = ""
                    drNewItem("ProjectStatementFile") = ""
                    drNewItem("ProjectJointInvFile") = ""
                End If

                'Add the row to the table
                ldsProject.Rows.Add(drNewItem)
                'Update the DB and the Dataset
                objSqlAdapter.Update(ldsProject)


            End If

            ' Set only after the row is saved, so it stays unset when validation or the insert
            ' fails.
            Session("NewPCloneID") = txtCloneID.Text.Trim


            ''########################################################################
            Try

                'Copy control
                If chklistProjectCloneSetting.Items(4).Selected = True Then
                    ' Related data is copied from lsCloneToVal, the source, to the trimmed new ID.
                    ' Each step runs only when its option is ticked, in this order: control,
                    ' groups, to-dos, allocations.
                    Call fp_CloneProjectControl(lsCloneToVal, txtCloneID.Text.Trim)
                End If

                'Copy group association
                If chklistProjectCloneSetting.Items(1).Selected = True Then
                    'Ensure new item is added to the group tables before attempting to create actual links
                    gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text.Trim, "Project", CType(Session("gs_DataProvider"), String), "")
                    fp_CloneProjectGroupAssociations(lsCloneToVal, txtCloneID.Text.Trim)
                End If

                'Copy to-dos
                If chklistProjectCloneSetting.Items(3).Selected = True Then
                    fp_CloneProjectToDo(lsCloneToVal, txtCloneID.Text.Trim)
                End If

                'Copy Resource Allocations
                If chklistProjectCloneSetting.Items(5).Selected = True Then
                    fp_CloneProjectAllocations(lsCloneToVal, txtCloneID.Text.Trim)
                End If


            Catch ex As Exception
                ' Rethrowing sends any failure in the related copies to the outer Catch. The
                ' window then stays open with an error alert, while the new project row stays
                ' saved.
                Throw
            End Try

            ' On success the popup closes itself and asks its opener to refresh. The client try
            ' still closes the window if the opener call fails.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

            'milestone 3 modificaiton for write to the EventLog file
            Try
                ' Logging failures are swallowed, so they cannot turn a finished clone into an
                ' error alert.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Clone", CStr(drNewItem("ProjectID")))
            Catch ex As Exception
            End Try


        Catch ex As Exception


            ' Every failure above ends here with the same message; the exception text is not
            ' shown.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Status: Error occurred while cloning') </script>")
            Exit Sub


        Finally
            'Clear the custom fields.
            txtCloneID.Text = ""
            ' Runs on every exit, including after the blank-code and duplicate checks, so the user
            ' must retype code, phase and description after any alert.
            txtCloneCode.Text = ""
            txtClonePhase.Text = ""

            txtCloneCode.Text = ""
            txtCloneDescrpt.Text = ""


        End Try
    End Sub
    ''26 Oct 2006
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        ' Counts Project rows with the trimmed ID. A count above zero registers a client alert and
        ' returns True, so the caller stops before any insert.
        Dim strDBQuery As String
        Dim cnt As Integer
        strDBQuery = "SELECT Count(*) FROM Project WHERE ProjectID='" & Replace(Trim(ProjID), "'", "''") & "';"
        ' The scalar is requested as Double and narrowed to Integer on assignment.
        cnt = gf_ExecuteQueryScalar(strDBQuery, CType(Session("cnGlobal"), OleDbConnection), "Double")
        If cnt > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','You have entered a duplicate Project ID. Code and Phase combination must be unique.'); </script>")
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Fills f_dtProject with the Session("ProjectID") row when the table is empty or FillTable is
    ''' True. The select text is replaced first, so the row follows the current session ID.
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        'This Subroutine is used to populate the datatable f_dtProject with data from the parameter passed.
        If f_dtProject.Rows.Count < 1 Or FillTable = True Then
            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT Project.* FROM Project WHERE ProjectID='" & Replace(CStr(Session("ProjectID")), "'", "''") & "'"
            OleDbDataAdapter1.Fill(f_dtProject)
        End If

    End Sub

    ''' <summary>
    ''' Clears Session("ProjectMode") after the clone attempt. fp_CreateClone handles its own
    ''' failures, so this happens even after a validation alert or an error.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
        Session("ProjectMode") = ""

    End Sub

#End Region

#Region "PreRender"

    ''' <summary>
    ''' Client handlers are attached on every request, including postbacks, after the click handlers
    ''' have run.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Tells the full-list popup which text box to fill and passes the same
        ' skip-employee-control flag that fp_PopulateCloneCombo uses.
        imgList.Attributes.Add("onClick", "javascript:GetFullList('txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProjClone&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','divFullList','txtProjClone');")
        ' Typing clears the box if it contains '[', then asks Proj_Engine.aspx for matches, naming
        ' the ProjCloneData session table.
        txtProjClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ProjCloneData',false);")
        txtProjClone.Attributes.Add("autocomplete", "off")
        ' On blur the match list is hidden, and the ' |. ' separator used in the combo's display
        ' column is passed along.
        txtProjClone.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch',this.id,'ProjectClone.aspx',' |. ')")
        ' The save link gets its client message only for users allowed to add projects.
        If Session("AllowAddNew_Proj") = True Then
            lnkSave.Attributes.Add("onclick", "javascript:displayPCMessage();")
        End If
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

    End Sub

#End Region

#Region "Child Node"
    ''' <summary>
    ''' Returns every descendant of the given project, found breadth first through ParentProjectID,
    ''' as a quoted comma list suited to an SQL IN clause. ql serves as the queue and DepthCount as
    ''' the 1-based read position in it, so the loop ends once every queued ID has been queried.
    ''' </summary>
    Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String

        Dim strQuery As String = String.Empty
        Dim drChildNode As IDataReader = Nothing
        Dim drChildNode2 As IDataReader = Nothing
        Dim SelectedAccountID As String = pSelectedAccID.Trim
        Dim strBuilder As New StringBuilder

        Dim DepthCount As Integer = 1
        Dim ql As New ArrayList

        ql.Add(SelectedAccountID)

        Try
            ' Example: R has children R:1 and R:2, and R:1 has child R:1a. ql grows to R, R:1,
            ' R:2, R:1a, and the result is 'R:1','R:2','R:1a'. A project with no children gives an
            ' empty string.
            While ql.Count >= DepthCount

                strQuery = "SELECT ProjectID from Project WHERE ParentProjectID = '" & Replace(ql(DepthCount - 1) & "", "'", "''") & "';"
                drChildNode = gf_ExecuteReader(strQuery, CType(Session("cnGlobal"), OleDbConnection))

                While drChildNode.Read

                    ql.Add(drChildNode("ProjectID"))
                    strBuilder.Append("'" & drChildNode("ProjectID") & "',")

                End While

                DepthCount += 1

                gp_CloseReader(drChildNode)

            End While

            If strBuilder.Length = 0 Then

            Else
                ' Drops the trailing comma left by the last append.
                strBuilder = strBuilder.Remove(strBuilder.Length - 1, 1)

            End If


            Return strBuilder.ToString

        Catch ex As Exception
            ' After the handler the function ends without a Return, so callers get Nothing on
            ' failure.
            gp_ExceptionHandler(ex, False, "") 'ok

        Finally
            gp_CloseReader(drChildNode)
            gp_CloseReader(drChildNode2)

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Only moves focus back to the code box once the source text changes.
    ''' </summary>
    Protected Sub txtProjClone_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtProjClone.TextChanged
        txtCloneCode.Focus()
    End Sub

    ''' <summary>
    ''' Clones the phase tree under strProjectID depth first. Each phase child gets a free new ID,
    ''' its own children are cloned by a recursive call, and only then is the child inserted by
    ''' fp_ClonePhase with its related data. strParentProjID holds the new ID of the parent; it is
    ''' empty only on the top call, where the current row is not inserted again.
    ''' </summary>
    Private Sub fp_CloneProjects_Recursion(ByVal strProjectID As String,
                                            ByVal strNewCode As String,
                                            ByVal strNewPhase As String,
                                            ByVal Desc As String,
                                            ByVal strParentProjID As String,
                                            ByVal pcopyProjectControl As Boolean,
                                            Optional ByVal pParentPhase As String = "")

        ' In nested calls the parent's new phase is appended to the code, e.g. code NEW with
        ' parent phase 01 becomes NEW-01, cut to 54 characters. The top call keeps the code as
        ' given.
        If strParentProjID <> "" AndAlso pParentPhase <> "" Then
            strNewCode = strNewCode & "-" & pParentPhase
            If strNewCode.Length > 54 Then
                strNewCode = strNewCode.Substring(0, 54)
            End If
        End If

        ' Only rows flagged ProjectIsPhase = -1 count as phases, the same filter as the count in
        ' fp_CreateClone.
        Dim sqlStr As String = "SELECT ProjectID, ProjectPhase FROM Project WHERE ParentProjectID = '" & Replace(strProjectID, "'", "''") & "' AND ProjectIsPhase = -1;"

        Dim da As New OleDbDataAdapter(sqlStr, CType(Session("cnGlobal"), OleDbConnection))
        Dim dt As New DataTable

        da.Fill(dt)

        Dim cnt As Short = dt.Rows.Count
        Dim i, also As Short
        Dim strNewID As String
        Dim phaseStr As String

        If cnt > 0 Then 'project has children
            For i = 0 To cnt - 1
                'recursion to get all children, get ready on the recursion call
                If dt.Rows(i)("ProjectPhase") IsNot System.DBNull.Value Then
                    phaseStr = dt.Rows(i)("ProjectPhase")
                Else
                    phaseStr = dt.Rows(i)("ProjectID").ToString.Substring(0, dt.Rows(i)("ProjectID").ToString.LastIndexOf(":"))
                    If phaseStr.Length > 10 Then
                        phaseStr = phaseStr.Substring(0, 10)
                    End If
                End If
                ' The first candidate is code:phase, e.g. NEW:Design.
                strNewID = strNewCode.Trim & ":" & phaseStr
                also = 1
                'Clone project children
                Do
                    ' A candidate is accepted only when it appears neither in the Project table
                    ' nor in the cached ProjCloneData list. Accepting it registers it in the group
                    ' tables at once.
                    If CInt(gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ProjectID='" & Replace(strNewID, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))) <= 0 Then
                        If CType(Session("ProjCloneData"), DataTable).Select("ProjectID='" & Replace(strNewID, "'", "''") & "'").Length <= 0 Then
                            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), strNewID, "Project", CType(Session("gs_DataProvider"), String), "")
                            Exit Do
                        End If
                    End If

                    ' When the candidate is taken, everything from the last hyphen on is stripped
                    ' and the phase is cut to 8 characters before a counter is added. So
                    ' NEW:Design is followed by NEW:Design-1, NEW:Design-2 and so on, and a phase
                    ' A-B retries as NEW:A-1.
                    If phaseStr <> Nothing Then
                        If phaseStr.LastIndexOf("-") >= 0 Then
                            phaseStr = phaseStr.Remove(phaseStr.LastIndexOf("-"))
                        End If
                    End If

                    If phaseStr.Length > 8 Then
                        phaseStr = phaseStr.Substring(0, 8)
                    End If

                    strNewID = strNewCode.Trim & ":" & phaseStr & "-" & also.ToString

                    also = also + 1
                Loop While (also < 32767)

                ' Recurses on the child with its source ID and the phase part of the accepted ID;
                ' the current node's new ID (code:phase) becomes the parent. Passing strNewPhase
                ' makes the next level append it to the code.
                fp_CloneProjects_Recursion(dt.Rows(i)("ProjectID"),
                                           strNewCode,
                                           strNewID.Substring(strNewID.IndexOf(":") + 1),
                                           Desc,
                                           strNewCode & ":" & strNewPhase,
                                           pcopyProjectControl,
                                           strNewPhase
                                           )
            Next
        End If

        'Clone parent project
        If strParentProjID <> "" Then
            ' Nested calls insert the current phase under its new parent. A False result is turned
            ' into an exception that unwinds to fp_CreateClone's error alert.
            If Not fp_ClonePhase(strProjectID, strNewCode, strNewPhase, Desc, -1, strParentProjID) Then Throw New Exception("Unable to clone phase " & strNewCode & ":" & strNewPhase)
            Try

                'Copy control
                If chklistProjectCloneSetting.Items(4).Selected = True Then
                    ' Related data for each phase follows the same options and order as for the
                    ' top project.
                    Call fp_CloneProjectControl(strProjectID, strNewCode & ":" & strNewPhase)
                End If

                'Copy group association
                If chklistProjectCloneSetting.Items(1).Selected = True Then
                    'Ensure new item is added to the group tables before attempting to create actual links
                    gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), strNewCode & ":" & strNewPhase, "Project", CType(Session("gs_DataProvider"), String), "")
                    fp_CloneProjectGroupAssociations(strProjectID, strNewCode & ":" & strNewPhase)
                End If

                'Copy to-dos
                If chklistProjectCloneSetting.Items(3).Selected = True Then
                    fp_CloneProjectToDo(strProjectID, strNewCode & ":" & strNewPhase)
                End If

                'Copy Resource Allocations
                If chklistProjectCloneSetting.Items(5).Selected = True Then
                    fp_CloneProjectAllocations(strProjectID, strNewCode & ":" & strNewPhase)
                End If

            Catch ex As Exception
                Throw
            End Try
        End If

        dt.Dispose()
        da.Dispose()

    End Sub

#Region "Clone Phase"
    ''' <summary>
    ''' Inserts a copy of cloneFrom as cloneToCode:cloneToPhase and returns True. Any exception ends
    ''' in the empty Catch, so the function returns the default False. If the source row is not
    ''' found, nothing is inserted and True is still returned.
    ''' </summary>
    Public Function fp_ClonePhase(ByVal cloneFrom As String, ByVal cloneToCode As String, ByVal cloneToPhase As String, ByVal newDesc As String, Optional ByVal li_ProjectIsPhase As Integer = 0, Optional ByVal ls_ParentProjectID As String = "") As Boolean

        Try


            Dim ls_ClientID As String = ""

            Dim cmdBuilder As OleDbCommandBuilder = Nothing
            Dim daChild As New OleDbDataAdapter
            Dim ls_NewProjectID As String = cloneToCode & ":" & cloneToPhase
            Dim strDBQuery As String
            Dim dsChild As New DataSet()


            strDBQuery = "SELECT Project.*  FROM Project WHERE ProjectID = '" & Replace(cloneFrom, "'", "''") & "';"


            daChild = New OleDbDataAdapter(strDBQuery, CType(Session("cnGlobal"), OleDbConnection))
            ' The builder supplies the INSERT that daChild.Update uses for the added row.
            cmdBuilder = New OleDbCommandBuilder(daChild)

            If Not dsChild.Tables("TempClone") Is Nothing Then
                dsChild.Tables("TempClone").Clear()
            End If

            daChild.Fill(dsChild, "TempClone")

            If dsChild.Tables("TempClone").Rows.Count > 0 Then

                ' Looks the row up again by ID in the filled table; the copy starts from all of
                ' its values.
                Dim dr() = dsChild.Tables("TempClone").Select("ProjectID='" & Replace(cloneFrom, "'", "''") & "'")
                If dr.Length > 0 Then
                    Dim drCopy As DataRow

                    drCopy = dsChild.Tables("TempClone").NewRow
                    drCopy.ItemArray = dr(0).ItemArray
                    If ls_ParentProjectID = "" Then

                    Else
                        ' When a parent is given, the copy is linked to it and takes the parent's
                        ' ClientID if the lookup returns one, so a phase follows its parent's
                        ' client rather than the source's.
                        drCopy("ParentProjectID") = ls_ParentProjectID

                        'look up ClientID from ParentProjectID
                        strDBQuery = "SELECT ClientID FROM PROJECT WHERE ProjectID = '" & gf_CleanString(ls_ParentProjectID) & "';"

                        ls_ClientID = gf_ExecuteQueryScalar(strDBQuery, CType(Session("cnGlobal"), OleDbConnection))

                        If ls_ClientID <> "" Then

                            drCopy("ClientID") = ls_ClientID

                        End If
                    End If
                    ' The recursion passes -1, marking the row as a phase, the same flag the phase
                    ' queries filter on.
                    drCopy("ProjectIsPhase") = li_ProjectIsPhase

                    drCopy("ProjectCode") = cloneToCode
                    drCopy("ProjectPhase") = cloneToPhase

                    drCopy("ProjectID") = ls_NewProjectID

                    If newDesc <> "" Then
                        drCopy("ProjectName") = newDesc
                    End If


                    ' Calculated totals, cost and hours start at zero so the copy carries none of
                    ' the source's activity, and the external link IDs are cleared.
                    drCopy("calc_TotLaborCostWOExtra") = 0
                    drCopy("calc_TotLaborCostExtra") = 0
                    drCopy("calc_TotalLaborCostAmt") = 0
                    drCopy("calc_TotalLaborBillAmtWOExtra") = 0
                    drCopy("calc_TotalExtraLaborBillAmt") = 0
                    drCopy("calc_TotalLaborBillAmt") = 0
                    drCopy("calc_TotNonReimbExpCost") = 0
                    drCopy("calc_TotReimbExpCost") = 0
                    drCopy("calc_TotalExpCostAmt") = 0
                    drCopy("ProjectCost") = 0
                    drCopy("calc_TotalExpBillAmt") = 0
                    drCopy("calc_TotalAmtBillable") = 0
                    drCopy("calc_TotalAmtBilled") = 0
                    drCopy("calc_TotalAmtPaid") = 0
                    drCopy("calc_TotalAmtOwed") = 0
                    drCopy("calc_RetainerPaid") = 0
                    drCopy("calc_Total_bHours") = 0
                    drCopy("calc_Total_aHours") = 0
                    drCopy("QBLinkID") = DBNull.Value
                    drCopy("SBALinkID") = DBNull.Value
                    drCopy("PTLinkID") = DBNull.Value
                    drCopy("MYOBLinkID") = DBNull.Value

                    ' The status becomes Active unless the source status is Main.
                    If drCopy("ProjectStatus") <> "Main" Then
                        drCopy("ProjectStatus") = "Active"
                    End If

                    If chklistProjectCloneSetting.Items(6).Selected = False Then
                        drCopy("ProjectMemo") = ""
                    End If
                    If chklistProjectCloneSetting.Items(2).Selected = False Then
                        'Time and Expense Defaults
                        drCopy("SkipTEEVal") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))
                        drCopy("SkipELEval") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
                        drCopy("TEMemoRequired") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, ""))
                        drCopy("ELMemoRequired") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, ""))
                        drCopy("ShowACTSummary") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, ""))
                        drCopy("ShowGST") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "0", False, ""))
                        drCopy("ACRateSwitch") = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))
                        drCopy("StopatLimit") = 0
                        drCopy("Use_EmpfromBudgetOnly") = 0
                        drCopy("ProjectControlOff") = 0
                        drCopy("Use_ACfromBudgetOnly") = 0
                        drCopy("Use_ECfromBudgetOnly") = 0
                        drCopy("PreventTEEL") = 0
                        drCopy("StopatCtrlHrs") = 0
                        drCopy("StopatCtrlExp") = 0
                        drCopy("AutoApproveTE") = 0
                        drCopy("AutoApproveEL") = 0
                        drCopy("UseProjectMemoOnInv") = 0
                        drCopy("AlwaysInBR") = 0
                        drCopy("NoTax") = 0
                        drCopy("ExpPartofContract") = 0
                        drCopy("PreventEL") = 0
                        drCopy("MSTNoItemTax") = 0
                        drCopy("METNoItemTax") = 0
                    End If
                    If chklistProjectCloneSetting.Items(7).Selected = False Then
                        'Mailing Paths
                        drCopy("ProjectInvoiceFile") = ""
                        drCopy("ProjectMIFile") = ""
                        drCopy("ProjectStatementFile") = ""
                        drCopy("ProjectJointInvFile") = ""
                    End If


                    dsChild.Tables("TempClone").Rows.Add(drCopy)
                    ' The New event is logged when the row is added to the table, before Update
                    ' saves it.
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "New", CStr(ls_NewProjectID & " "))

                End If


            End If
            ' Update runs only when no row in the set has errors; otherwise nothing is written and
            ' True is still returned.
            If dsChild.HasErrors = False Then
                daChild.Update(dsChild, "TempClone")
            End If

            dsChild.Tables("TempClone").Dispose()

            Try
                ' Group tables are refreshed for Session("ProjectID"), which fp_CreateClone set to
                ' the source project. Failures here are ignored.
                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Session("ProjectID").ToString, "Project", CType(Session("gs_DataProvider"), String), "")

            Catch ex As Exception

            End Try

            Return True

        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "Clone Project Controls/Associations"
    ''' <summary>
    ''' Copies every ProjectControl row of pProjectFrom to pProjectTo with one INSERT per row, each
    ''' with a new ProjectControlID and a UTC LastUpdated. Any failure is rethrown, so the caller
    ''' shows its error alert.
    ''' </summary>
    Private Sub fp_CloneProjectControl(ByVal pProjectFrom As String, ByVal pProjectTo As String)

        Dim strCTRL_Table As String
        Dim dtTblCTRL As DataTable
        Dim i As Integer
        strCTRL_Table = ""


        strCTRL_Table = "SELECT ControlType, ControlID, Classification, Billable FROM ProjectControl CONTROL WHERE ProjectID = '" & gf_CleanString(pProjectFrom) & "';"
        dtTblCTRL = Nothing

        Try
            dtTblCTRL = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strCTRL_Table, True)

            If Not dtTblCTRL Is Nothing Then
                If dtTblCTRL.Rows.Count > 0 Then
                    For i = 0 To dtTblCTRL.Rows.Count - 1
                        'We need to insert this data into the ProjectControl; create a SQL
                        strCTRL_Table = "INSERT INTO ProjectControl(ProjectControlID, ProjectID, ControlType,ControlID,LastUpdated,Classification,Billable) "
                        strCTRL_Table = strCTRL_Table & "VALUES ("

                        'need new GUID here
                        strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(Guid.NewGuid().ToString(), "GUID", CType(Session("gs_DataProvider"), String)) & ","

                        ' Text values are formatted in the JET style, while the GUID and the date
                        ' use the session's provider.
                        strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(pProjectTo, "String", "JET") & ","


                        ' A null ControlType or Billable is passed as "NULL" with no type; other
                        ' values go in as numbers.
                        If IsDBNull(dtTblCTRL.Rows(i).Item("ControlType")) Then
                            strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString("NULL", "", "JET") & ","
                        Else

                            strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(dtTblCTRL.Rows(i).Item("ControlType"), "Number", "JET") & ","
                        End If

                        strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(dtTblCTRL.Rows(i).Item("ControlID") & "", "String", "JET") & ","

                        strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "Date", CType(Session("gs_DataProvider"), String)) & ","

                        'Classification
                        strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(dtTblCTRL.Rows(i).Item("Classification") & "", "String", "JET") & ","

                        'Billable column
                        If IsDBNull(dtTblCTRL.Rows(i).Item("Billable")) Then
                            strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString("NULL", "", "JET") & ""
                        Else

                            strCTRL_Table = strCTRL_Table & gf_AppendSQLInsertString(dtTblCTRL.Rows(i).Item("Billable"), "Number", "JET") & ""
                        End If

                        strCTRL_Table = strCTRL_Table & ");"

                        ' A negative result from gf_ExecuteQuery counts as failure and stops the
                        ' loop with an exception.
                        If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strCTRL_Table) < 0 Then Throw New Exception("A project control could not be copied.")

                    Next
                End If
            End If

        Catch ex As Exception
            'Pass the error on so that the caller can display it
            Throw
        Finally
            dtTblCTRL = Nothing
            strCTRL_Table = ""
        End Try

    End Sub

    Private Sub fp_CloneProjectToDo(ByVal pSourceProjectID As String, ByVal pNewID As String)

        Dim strSQL As String
        Dim oDS As New DataSet
        Dim oDT As New DataTable
        Dim da As OleDbDataAdapter
        Dim cmdBuilder As OleDbCommandBuilder
        Dim newRow As DataRow
        Dim curRow As DataRow
        Try
            strSQL = "SELECT * FROM ToDoTable WHERE LinkedRecordID='" & Replace(pSourceProjectID, "'", "''") & "' AND EntryType=3;"

            oDT = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQL, True)

            If Not oDT Is Nothing Then
                If oDT.Rows.Count > 0 Then
                    ' WHERE 1=2 returns no rows but gives the table's schema, so the builder can
                    ' generate the INSERT and the new rows have the real columns.
                    da = New OleDbDataAdapter("SELECT * FROM ToDoTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                    cmdBuilder = New OleDbCommandBuilder(da)
                    ' OverwriteChanges makes any generated update or delete match on the primary
                    ' key only; this method only inserts.
                    cmdBuilder.ConflictOption = ConflictOption.OverwriteChanges
                    da.Fill(oDS, "ToDo")

                    For Each curRow In oDT.Rows
                        newRow = oDS.Tables(0).NewRow
                        newRow.ItemArray = curRow.ItemArray
                        newRow("ToDoID") = Guid.NewGuid
                        newRow("LinkedRecordID") = pNewID
                        newRow("OwnerID") = Session("gs_UserID")
                        newRow("LastUpdated") = gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        oDS.Tables(0).Rows.Add(newRow)
                    Next

                    ' One Update call inserts all the added rows.
                    da.Update(oDS.Tables("ToDo"))

                End If
            End If

        Catch ex As Exception
            Throw
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Ticks options 0, 1, 2, 4, 7, 8 and 9 by default, leaving to-dos, allocations and the memo
    ''' unticked. When a custom label is set, it then replaces the word Project in each option text.
    ''' </summary>
    Private Sub fp_SetCustomLabelsSetting()
        chklistProjectCloneSetting.Items(0).Selected = True
        chklistProjectCloneSetting.Items(1).Selected = True
        chklistProjectCloneSetting.Items(2).Selected = True
        chklistProjectCloneSetting.Items(4).Selected = True
        chklistProjectCloneSetting.Items(7).Selected = True
        chklistProjectCloneSetting.Items(8).Selected = True
        chklistProjectCloneSetting.Items(9).Selected = True

        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            For i As Integer = 0 To chklistProjectCloneSetting.Items.Count - 1
                ' Contains and Replace are case-sensitive, so only the exact word Project changes,
                ' e.g. with label Job, Copy Project becomes Copy Job.
                If Me.chklistProjectCloneSetting.Items(i).Text.Contains("Project") Then
                    Me.chklistProjectCloneSetting.Items(i).Text = Me.chklistProjectCloneSetting.Items(i).Text.Replace("Project", Session("gs_Project_CusLabels_0").ToString)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds the cloned project to every group the source belongs to, with one ProjectGroupDetail
    ''' insert per group, a new braced GUID and a UTC date.
    ''' </summary>
    Private Sub fp_CloneProjectGroupAssociations(ByVal pID As String, ByVal clonedPid As String)
        Dim strSQL As String
        Dim dt As DataTable
        Dim i As Integer

        strSQL = "SELECT * FROM ProjectGroup WHERE PGID IN (Select PGID from ProjectGroupDetail where ProjectID='" & Replace(pID, "'", "''") & "');"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 0, 0, True)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                For i = 0 To dt.Rows.Count - 1

                    strSQL = "INSERT INTO ProjectGroupDetail(PGDetailID, ProjectID, PGID, LastUpdated)"
                    ' The date literal is quoted for the SQL provider and wrapped in # for the
                    ' other provider, as JET date syntax requires.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        strSQL += " VALUES ('{" & Guid.NewGuid().ToString & "}','" & Replace(clonedPid, "'", "''") & "','" & Replace(dt.Rows(i).Item("PGID") & "", "'", "''") & "','" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                    Else
                        strSQL += " VALUES ('{" & Guid.NewGuid().ToString & "}','" & Replace(clonedPid, "'", "''") & "','" & Replace(dt.Rows(i).Item("PGID") & "", "'", "''") & "',#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"

                    End If
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the source's EmployeeProjectData rows onto pNewID with a new LineID, reset schedule
    ''' fields (no start, end or predecessor, zero progress and delay) and fresh UTC stamps.
    ''' Exceptions are caught here and not rethrown, so a failed copy does not reach
    ''' fp_CreateClone's error alert.
    ''' </summary>
    Private Sub fp_CloneProjectAllocations(ByVal pSourceProjectID As String, ByVal pNewID As String)

        Dim strSQL As String
        Dim oDS As New DataSet
        Dim oDT As New DataTable
        Dim Dtableadap As OleDbDataAdapter
        Dim cmdBuilder As OleDbCommandBuilder
        Dim newRow As DataRow
        Dim curRow As DataRow
        Try
            strSQL = "SELECT * FROM EmployeeProjectData WHERE ProjectID='" & Replace(pSourceProjectID, "'", "''") & "';"

            oDT = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQL, True)

            If Not oDT Is Nothing Then
                If oDT.Rows.Count > 0 Then
                    ' Uses the same empty-schema query as fp_CloneProjectToDo, so the builder can
                    ' produce the INSERT for the copied rows.
                    Dtableadap = New OleDbDataAdapter("SELECT * FROM EmployeeProjectData WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                    cmdBuilder = New OleDbCommandBuilder(Dtableadap)
                    cmdBuilder.ConflictOption = ConflictOption.OverwriteChanges
                    Dtableadap.Fill(oDS, "EmployeeProjectData")

                    For Each curRow In oDT.Rows
                        newRow = oDS.Tables(0).NewRow
                        newRow.ItemArray = curRow.ItemArray
                        ' Only the key, the project link and the schedule fields change; every
                        ' other column keeps the source row's value.
                        newRow("LineID") = Guid.NewGuid
                        newRow("ProjectID") = pNewID
                        newRow("StartDate") = DBNull.Value
                        newRow("EndDate") = DBNull.Value
                        newRow("PercentComplete") = 0
                        newRow("PredecessorTask") = DBNull.Value
                        newRow("Delay") = 0
                        newRow("CreatedOn") = gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        newRow("HasNotification") = 0
                        newRow("LastUpdated") = gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))

                        oDS.Tables(0).Rows.Add(newRow)
                    Next

                    Dtableadap.Update(oDS.Tables("EmployeeProjectData"))

                End If
            End If

        Catch ex As Exception
            If Dtableadap IsNot Nothing Then Dtableadap.Dispose()
            oDS.Dispose()
            oDT.Dispose()
        Finally
            If Dtableadap IsNot Nothing Then Dtableadap.Dispose()
            oDS.Dispose()
            If oDT IsNot Nothing Then oDT.Dispose()
        End Try

    End Sub
#End Region


End Class
