Imports System.Web.SessionState
Imports System.Web
Imports System.Web.UI
Imports System.Web.MobileControls
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.EventArgs
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization


Partial Public Class ProjectCenter_frmProjCenterJournal
    Inherits BasePage
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Holds only the page of journal rows that fp_PopulateProjectJournalGrid fetched for this
    ''' request. Its DefaultView is what the grid binds to. Being a plain field, it starts empty on
    ''' every request and is rebuilt on each populate.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Set only on first load from the MAX_RECORDS setting, with the session's MaximumRecords as
    ''' the default. It is an ordinary field, not ViewState, so on later postbacks it starts at zero
    ''' when fp_PopulateProjectJournalGrid passes it to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Column to sort by. grdProjectJournal_SortCommand sets it just before repopulating. An empty
    ''' value keeps the default LastUpdated DESC order. It lives only for the request that set it,
    ''' so a later page change or refresh goes back to the default order.
    ''' </summary>
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' Sort direction flag, kept in ViewState so it survives postbacks. It flips every time a sort
    ''' is applied, and a single flag serves every column. With sorts on column A, then column B,
    ''' then A again, the order is A ascending, then B descending, then A ascending.
    ''' </summary>
    Private Property bToggle As Boolean
        Get
            ' If() returns False when the ViewState key has never been set, so the flag starts out
            ' False on a fresh page.
            Return CBool(If(ViewState("bToggle"), False))
        End Get
        Set(ByVal value As Boolean)
            ViewState("bToggle") = value
        End Set
    End Property
    ''' <summary>
    ''' True while the new-note panel is open for a note rather than an edit of a grid row.
    ''' lnkSave_Click uses it to choose between updating the selected grid row and saving the
    ''' panel's note.
    ''' </summary>
    Private Property fb_isNew As Boolean
        Get
            Return CBool(If(ViewState("fb_isNew"), False))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_isNew") = value
        End Set
    End Property
    ''' <summary>
    ''' True once the note shown in the new-note panel exists in the database, either loaded by
    ''' fp_open_reader or already saved once. The next save then updates that row instead of
    ''' inserting another one.
    ''' </summary>
    Private Property fb_isNewUpdate As Boolean
        Get
            Return CBool(If(ViewState("fb_isNewUpdate"), False))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_isNewUpdate") = value
        End Set
    End Property
    ''' <summary>
    ''' Start and end of the period, written by fp_SetDate and read straight afterwards by
    ''' fnGetQuery and fp_PopulateProjectJournalGrid. fp_SetDate must run before either field is
    ''' used in SQL.
    ''' </summary>
    Dim ls_tempdatefrom As String
    Dim ls_tempdateto As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '---------------------------------------------------------------------------------
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '---------------------------------------------------------------------------------

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    '---------------------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---------------------------------------------------------------------------------------

        'Redirect to Login page if Global Session is Not set
        '----------------------------------------------------
        If Session.Item("ID") <> Session.SessionID Then
            ' Reached when the session's stored ID differs from the current session ID. Scroll
            ' restore is turned off, the timeout text is written, and Response.End stops the
            ' request, so no page code below it runs.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The second gate is the module permission. A False session flag writes the permission
        ' message and ends the request the same way as the session check above.
        If Session.Item("MainSecurity_PROJECTJOURNAL") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Runs on every request, postbacks included, so the client variables and the window title
        ' are always present in the rendered page.
        gp_AddGlobalClientVar(Page)
        Me.Page.Title = Session("gs_Project_CusLabels_0") & " Notes"

        'Put user code to initialize the page here
        If Not Page.IsPostBack Then

            '-------------------- Init Code -------------------------
            txtDateFrom.Text = Date.Today
            ' The textboxes get today's date as text in the current culture. fp_SetDate later
            ' parses them back with CDate under that same culture.
            txtDateTo.Text = Date.Today

            ' Order matters in this block. fp_FillDDJournal fills the journal type list before
            ' fp_GetLastUserInfo can select in it. The security routines fill the session flags
            ' that fp_ImplementProjectJournalSecurity then reads. fp_GetProjectSecurity sets
            ' giProject_SkipEmployeeControl, which fp_FillProjectID and fnGetQuery read.
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_FillDDJournal()
            fp_GetProjectJournalSecurity(Session("gs_UserID").ToString)
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectJournalSecurity()
            ' fp_SetCustomLabels rebuilds the ddViewBy items. Every later SelectedIndex assignment
            ' on that list depends on the items existing in this order: 0 client, 1 client group,
            ' 2 employee, 3 employee group, 4 project, 5 project group, 6 and 7 vendor, 8 multiple
            ' projects.
            fp_SetCustomLabels()
            ' The page-wide record cap. The session's MaximumRecords is passed as the default, and
            ' the False argument differs from the per-user reads elsewhere, which pass True
            ' together with the user ID.
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection),
                                           "MAX_RECORDS",
                                           Session("MaximumRecords"),
                                           False,
                                           "")

            ' A project chosen elsewhere in the session is shown with the view set to the project
            ' entry, index 4. Its presence also stops fp_GetLastUserInfo below from overwriting it
            ' with saved settings.
            If Not Session("ProjectID_projcenter") Is Nothing Then
                txtProjectID.Text = Server.HtmlDecode(Session("ProjectID_projcenter"))
                ddViewBy.SelectedIndex = 4
            End If

            ' A JType in the query string means the page was opened for one note tied to another
            ' record. The list panel is hidden and the new-note panel takes its place and
            ' position, then fp_fillControls loads or prepares that note.
            If Not Request.QueryString("JType") Is Nothing Then
                pnlProjJournal1.Visible = False
                pnlNewProjJoornal.Visible = True
                pnlNewProjJoornal.Style("left") = pnlProjJournal1.Style("left")
                pnlNewProjJoornal.Style("top") = pnlProjJournal1.Style("top")
                ' Appending an empty string turns each missing query value into "" instead of
                ' Nothing. JType is still converted with CInt inside fp_fillControls, so it has to
                ' be numeric text.
                fp_fillControls(Server.HtmlDecode(Request.QueryString("jProjectID") & ""), Session("gs_UserID").ToString() & "", Request.QueryString("jLinkID") & "", Request.QueryString("JType") & "")
            Else
                If Not Request.QueryString("ViewBy") Is Nothing Then
                    ' ViewBy is taken as a raw index into ddViewBy and must fall within its nine
                    ' entries.
                    ddViewBy.SelectedIndex = CInt(Request.QueryString("ViewBy"))
                    ' The record the link names: a project, client, employee or vendor, as ViewBy says.
                    txtProjectID.Text = Request.QueryString("jProjectID") & Request.QueryString("jClientID") & Request.QueryString("jEmployeeID") & Request.QueryString("jVendorID")
                    ' fp_FillProjectID binds gridProjectList before the grid is populated, because
                    ' the multiple-project view builds its filter from that list's checkboxes.
                    ' None are checked on a first load, so that view starts with no rows.
                    fp_FillProjectID()
                    fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
                    ' Index 8 keeps the multi-select panel. Every other view shows the single ID
                    ' box and its lookup button.
                    If ddViewBy.SelectedIndex <> 8 Then
                        PanList.Visible = False
                        txtProjectID.Visible = True
                        lstProjID.Visible = True
                    End If
                    ' Marks that the page was opened from a link. fp_NavigateToHome removes the
                    ' marker and passes true to LogoutNavigator when it finds it.
                    Session("PJOpenedFrom") = "Project"
                Else
                    ' Saved per-user settings are restored only when no project came in through
                    ' the session, so a project handed over by another page wins over the last
                    ' saved view.
                    If Session("ProjectID_projcenter") Is Nothing Then
                        fp_GetLastUserInfo()
                    End If
                    fp_FillProjectID()
                    fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
                End If

            End If
            ' Delete stays disabled until a grid row is selected.
            ' grdProjectJournal_SelectedIndexChanged enables it again according to the delete
            ' permission.
            lnkDelete.Enabled = False
        End If
        ' Passes the culture's short date pattern to the client in lower case, with a four-digit
        ' year shortened to two. For example, "M/d/yyyy" becomes "m/d/yy". Lower-casing also turns
        ' the month letters into "m". This runs on every request.
        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub
    '----------------------------------------------------------------------------------
    Private Sub fp_FillDDJournal()
        '----------------------------------------------------------------------------------
        Dim dtsource As DataTable = Nothing
        Dim dtRowitem As DataRow = Nothing
        ' Each item's value is the JType number and its text is the description. fp_SaveRecord
        ' stores the value with CInt(ddJournalType.SelectedValue).
        ddJournalType.DataValueField = "JType"
        ddJournalType.DataTextField = "Description"
        ' Only active types are listed, ordered by JType. The overwrites below are positional, so
        ' the seventh to tenth rows in that order receive the session's custom labels, and the
        ' table must return at least ten rows.
        dtsource = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select Description, JType from ProjectJournaltype where isInActive=0 order by JType", 1, 10, CInt(Session("MaximumRecords")), True)

        dtsource.Rows(6).Item("Description") = Session("TECustomLabel")
        dtsource.Rows(7).Item("Description") = Session("ELCustomLabel")
        dtsource.Rows(8).Item("Description") = Session("VNDRCustonLabel") & " Bill"
        dtsource.Rows(9).Item("Description") = Session("PurchaseOrder_CustomLabel")

        ' fp_fillControls and lnkNew_Click select by position, using index = JType - 1, so they
        ' match the right item only while the active JTypes run from 1 with no gaps.
        ddJournalType.DataSource = dtsource

        ddJournalType.DataBind()
    End Sub
    '---------------------------------------------------------------------------------------
    ' Function to get and fill the Projects related to Journal Notes 
    Private Sub fp_FillProjectID()
        '---------------------------------------------------------------------------------------

        Dim dt_comboFill As DataTable
        Dim ls_SQL As String
        Dim li_SourceIndex As Integer
        Dim li_DestIndex As Integer
        Dim ls_FiltersExcluded As String

        Try

            ' Each view builds a lookup query with two columns: ProjectID, which holds the code,
            ' and ID, which holds "code |. name". It also sets the two numbers the lookup popup
            ' receives as txtBx and ReqObj.
            Select Case ddViewBy.SelectedIndex
                Case 0 '                                    By Client
                    ' With the SQL provider, text is joined with + and COALESCE, so a missing name
                    ' still yields "code |. ". The other branch joins with &, and the doubled
                    ' quotes put a literal double-quoted " |. " into the query text.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  ClientID AS ProjectID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                    Else
                        ls_SQL = "SELECT ClientID AS ProjectID, ClientID & """ & " |. " & """ & ClientFName  as ID "

                    End If
                    ls_SQL = ls_SQL & " FROM Client WHERE Status = 'Active';"

                    li_DestIndex = 5
                    li_SourceIndex = 0
                Case 1 '                                    By Client Group Name
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  CGID AS ProjectID, CGID + ' |. ' + coalesce(CGName,'')  as ID "
                    Else
                        ls_SQL = "SELECT CGID AS ProjectID, CGID & """ & " |. " & """ & CGName  as ID "

                    End If
                    ls_SQL = ls_SQL & " FROM ClientGroup WHERE IsInActive = 0;"

                    li_DestIndex = 10
                    li_SourceIndex = 0
                Case 2     'Employee
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID, EmployeeID & """ & " |. " & """ & EmpFName  as ID "

                    End If
                    ' Views 2 and 6 read the same Employee table. View 2 takes rows with IsSub = 0
                    ' and view 6 takes rows with IsSub = -1, which is why the vendor-labelled
                    ' entry lists from Employee.
                    ls_SQL = ls_SQL & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                    li_DestIndex = 1
                    li_SourceIndex = 0
                Case 3     'Employee Group 
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EGID AS ProjectID, EGID & """ & " |. " & """ & EGName  as ID "

                    End If
                    ' Views 3 and 7 differ only in the IsVendorGroup flag, 0 here and -1 for view
                    ' 7, both against EmployeeGroup.
                    ls_SQL = ls_SQL & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"

                    li_DestIndex = 6
                    li_SourceIndex = 0
                Case 4  ' By Project
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        ls_SQL = "SELECT ProjectID, ProjectID & """ & " |. " & """ & ProjectName  as ID "

                    End If

                    ls_SQL = ls_SQL & " FROM Project "
                    ' The EmployeeControl join is added only when the skip flag is False, security
                    ' is on, and the user is not SUPERVISOR. It then keeps only projects that have
                    ' a ControlType 1 row for the current user.
                    If CBool(Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                        ls_SQL = ls_SQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_EscapeSQL(Session("gs_UserID")) & "') EC "
                        ls_SQL = ls_SQL & " ON Project.ProjectID = EC.ControlID "
                    End If
                    ' Lookup lists leave out Main and Inactive projects. fnGetQuery, by contrast,
                    ' searches notes of Main or Active projects.
                    ls_SQL = ls_SQL & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                    ' The per-user PROJ_FILTERS text is inserted verbatim into IN(...), so
                    ' projects listed there are the only ones kept. A trailing comma is removed
                    ' first: "'A','B'," becomes "'A','B'". The stored text must already be a valid
                    ' SQL value list.
                    ls_FiltersExcluded = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection),
                                       "PROJ_FILTERS",
                                       "",
                                       True,
                                       UCase(Session("gs_UserID")))

                    If ls_FiltersExcluded.EndsWith(",") Then
                        ls_FiltersExcluded = ls_FiltersExcluded.Substring(0, ls_FiltersExcluded.Length - 1)
                    End If

                    If ls_FiltersExcluded <> "" Then
                        ls_SQL = ls_SQL & " AND ProjectID IN(" & ls_FiltersExcluded & ") "
                    End If

                    ls_SQL = ls_SQL & " ORDER BY ProjectID;"

                    li_DestIndex = 1
                    li_SourceIndex = 1
                Case 5 'Project Group
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  PGID AS ProjectID, PGID + ' |. ' + coalesce(PGName,'')  as ID "
                    Else
                        ls_SQL = "SELECT PGID AS ProjectID, PGID & """ & " |. " & """ & PGName  as ID "


                    End If


                    ls_SQL = ls_SQL & " FROM ProjectGroup WHERE IsInActive = 0;"

                    li_DestIndex = 9
                    li_SourceIndex = 0
                Case 6 'Employee, supervisor
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID, EmployeeID & """ & " |. " & """ & EmpFName  as ID "


                    End If


                    ls_SQL = ls_SQL & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"

                    li_DestIndex = 1
                    li_SourceIndex = 2
                Case 7   'Employee Group
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EGID AS ProjectID, EGID & """ & " |. " & """ & EGName  as ID "
                    End If
                    ls_SQL = ls_SQL & " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"

                    li_DestIndex = 26
                    li_SourceIndex = 0
                ' Same project query as view 4. In this view the lookup button is hidden, and
                ' selection happens in gridProjectList instead.
                Case 8 ' Multiple Projects 
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        ls_SQL = "SELECT ProjectID, ProjectID & """ & " |. " & """ & ProjectName  as ID "
                    End If

                    ls_SQL = ls_SQL & " FROM Project "
                    If CBool(Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                        ls_SQL = ls_SQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_EscapeSQL(Session("gs_UserID")) & "') EC "
                        ls_SQL = ls_SQL & " ON Project.ProjectID = EC.ControlID "
                    End If
                    ls_SQL = ls_SQL & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                    ls_FiltersExcluded = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection),
                                       "PROJ_FILTERS",
                                       "",
                                       True,
                                       UCase(Session("gs_UserID")))

                    If ls_FiltersExcluded.EndsWith(",") Then
                        ls_FiltersExcluded = ls_FiltersExcluded.Substring(0, ls_FiltersExcluded.Length - 1)
                    End If

                    If ls_FiltersExcluded <> "" Then
                        ls_SQL = ls_SQL & " AND ProjectID IN(" & ls_FiltersExcluded & ") "
                    End If

                    ls_SQL = ls_SQL & " ORDER BY ProjectID;"


                    li_DestIndex = 1
                    li_SourceIndex = 1
            End Select

            ' The lookup popup writes the chosen value back into txtProjectID. The URL carries the
            ' two numbers set above and the employee-control flag. The script also sets Hidden2 to
            ' 1 after opening the window.
            lstProjID.Attributes.Add("onclick",
                                     "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & li_DestIndex & "&ReqObj=" & li_SourceIndex &
                                     "&reqtextbxName=txtProjectID&flts=True&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes" & "','List_Form'," &
                                         "'status=0,top=20,left=70,toolbar=0" & "," & "width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();" &
                                         "document.getElementById('Hidden2').value=1;")

            ' The lookup rows are stored in the session under ProjectJournalTableAjax, where the
            ' client-side item lookup can read them by that key.
            dt_comboFill = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session("MaximumRecords")), True)


            Session("ProjectJournalTableAjax") = dt_comboFill


            ' SelectedValue is the item's text, since fp_SetCustomLabels adds plain strings, so
            ' the label reads, for example, "Client ID:".
            lblProjectID.Text = ddViewBy.SelectedValue & " ID:"

            ' This second query ignores the selected view. It lists every project that is not Main
            ' or Inactive, with no EmployeeControl join and no PROJ_FILTERS, and it feeds both the
            ' new-note project lookup and the multi-project checkbox grid.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                ls_SQL = "SELECT ProjectID, ProjectID & """ & " |. " & """ & ProjectName  as ID "

            End If
            ls_SQL = ls_SQL & " FROM Project "
            ls_SQL = ls_SQL & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

            ls_SQL = ls_SQL & " ORDER BY ProjectID;"

            ' Returning false keeps the click from posting back. The list opens client side in
            ' divFullList and targets txtProjID.
            lstNewProjID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=1&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes" & "','divFullList','txtProjID');document.getElementById('Hidden2').value=1;return false;")


            dt_comboFill = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session("MaximumRecords")), True)

            ' The NewProjectJournalTableAjax key is the one the onkeyup handler set in
            ' Page_PreRender passes to GetItems.
            Session("NewProjectJournalTableAjax") = dt_comboFill
            gridProjectList.DataSource = dt_comboFill
            gridProjectList.DataBind()

        Catch ex As Exception
            'Ignore Any Error
        End Try
    End Sub

    '------------------------------------------------------------------------------------
    Private Sub fp_GetLastUserInfo()
        '------------------------------------------------------------------------------------
        ' Get user last settings for certain form
        '------------------------------------------------------------------------------------
        Dim ls_UID As String
        Dim ls_Settings As String
        Dim ls_SettingsArray() As String

        Try

            ls_UID = UCase(Session("gs_UserID"))

            Try
                ' The default "0", which is also used when reading throws, splits into a single
                ' field. The length test below then skips the restore, and the form keeps its
                ' defaults.
                ls_Settings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection),
                                             "ProjectJ_Settings",
                                             "0",
                                             True,
                                             ls_UID)
            Catch ex As Exception
                ls_Settings = "0"
            End Try

            'Value	Project ID
            'Object	Journal Type
            'Object	Period 
            'Object	Rows 
            'Object	Use Date Range
            'Object	Date From
            'Object	Date To

            'Object	View BY 
            ls_SettingsArray = Split(ls_Settings, ",")


            ' At least eight fields are needed, in the order fp_SaveDisplaySettings writes them.
            ' For example, "P100,3,0,2,-1,from,to,4" restores project P100, type index 3, period
            ' 0, rows 2, active on and view 4. A comma inside the saved project ID would shift
            ' every later field.
            If UBound(ls_SettingsArray) > 6 Then
                txtProjectID.Text = ls_SettingsArray(0)
                ' The text fields are converted implicitly to the integer SelectedIndex, and an
                ' index outside the list's range throws.
                ddJournalType.SelectedIndex = ls_SettingsArray(1)
                ddPeriod.SelectedIndex = ls_SettingsArray(2)
                ddRows.SelectedIndex = ls_SettingsArray(3)
                ' The flag was saved as CInt(Checked), which is -1 or 0. CInt then CBool turns -1
                ' back into True.
                chkActiveJournals.Checked = CBool(CInt(ls_SettingsArray(4)))
                ' The saved dates are parsed with the current culture, so they are read back the
                ' same way the textboxes wrote them.
                txtDateFrom.Text = CDate(ls_SettingsArray(5))
                txtDateTo.Text = CDate(ls_SettingsArray(6))
                ddViewBy.SelectedIndex = ls_SettingsArray(7)
                lblProjectID.Text = ddViewBy.SelectedValue & " ID:"
            End If
            ' Visibility follows the restored view, whether or not the settings were applied: view
            ' 8 shows the checkbox panel and hides the single ID box and its button.
            If ddViewBy.SelectedIndex = 8 Then
                PanList.Visible = True
                txtProjectID.Visible = False
                lstProjID.Visible = False

            Else
                PanList.Visible = False
                txtProjectID.Visible = True
                lstProjID.Visible = True
            End If
        Catch ex As Exception
            'Ignore Error
        End Try
    End Sub
    '------------------------------------------------------------------------------------
    Private Sub fp_SaveDisplaySettings()
        '------------------------------------------------------------------------------------
        ' Save user seetings for this form
        '------------------------------------------------------------------------------------
        Dim ls_Settings As String
        Dim ls_UID As String

        Try

            ls_UID = Session("gs_UserID").ToUpper

            ' The field order here must stay in step with the reader in fp_GetLastUserInfo:
            ' project, type index, period index, rows index, active flag, date from, date to, view
            ' index.
            ls_Settings = txtProjectID.Text.Trim

            ls_Settings = ls_Settings & "," & ddJournalType.SelectedIndex
            ls_Settings = ls_Settings & "," & ddPeriod.SelectedIndex
            ls_Settings = ls_Settings & "," & ddRows.SelectedIndex
            ' CInt on a Boolean gives -1 for checked and 0 for unchecked, and that is how the flag
            ' is read back.
            ls_Settings = ls_Settings & "," & CInt(chkActiveJournals.Checked)
            ls_Settings = ls_Settings & "," & txtDateFrom.Text
            ls_Settings = ls_Settings & "," & txtDateTo.Text
            ls_Settings = ls_Settings & "," & ddViewBy.SelectedIndex


            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection),
                            "ProjectJ_Settings",
                            ls_Settings,
                            True,
                            ls_UID)

        Catch ex As Exception
            ' Errors go back to the caller. fp_refresh catches them, but the second call in
            ' lnkRefresh_Click does not.
            Throw ex
        End Try
    End Sub
    '--------------------------------------------------------------------------
    Private Sub fp_AllignControls()
        '--------------------------------------------------------------------------
        pnlNewProjJoornal.Width = Unit.Pixel(555)
        Panel1.Width = pnlNewProjJoornal.Width
        panel2.Width = Panel1.Width
        txtNewJournalNote.Width = panel2.Width
        chkNewJournalActive.Style.Item("left") = "490px"
    End Sub
    '--------------------------------------------------------------------------
    Private Sub fp_SetDate()
        '---------------------------------------------------------------------------------

        Dim ls_interim As String
        Dim li_LessDay As Short
        ' The custom date panel is hidden unless the Custom period is chosen further down.
        pnlFromTo.Visible = False
        ls_interim = ddPeriod.SelectedValue.Trim
        ' For This Month, the code subtracts day-1 days from now to reach the first of the month,
        ' adds a month, then subtracts a day. On the 17th that is 16 days back to the 1st, then
        ' the 1st of next month, then the last day of this month.
        If ls_interim = "This Month" Then

            ls_tempdatefrom = Now.ToString

            ls_tempdateto = Now.ToString
            li_LessDay = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom))) - 1
            ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * li_LessDay, CDate(ls_tempdatefrom))
            ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom))
            ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
        Else
            ' For Last Month, the same steps start one month back. DateAdd clamps to the end of a
            ' shorter month, so the 31st of March minus a month lands on the last day of February
            ' before being moved back to the 1st.
            If ls_interim = "Last Month" Then

                ls_tempdatefrom = DateAdd(DateInterval.Month, -1, Now).ToString

                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                li_LessDay = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom))) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * li_LessDay, CDate(ls_tempdatefrom))

                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            Else
                ' The start is a fixed early date, written in a form that depends on the provider.
                ' The end is the last day of the previous month, worked out with the same
                ' first-of-month, add-a-month, subtract-a-day steps.
                If ls_interim = "As of Last Month" Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_tempdatefrom = "Jan 01 1900"
                    Else
                        ls_tempdatefrom = "1/1/1900"

                    End If

                    ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                    li_LessDay = Val(DatePart(DateInterval.Day, CDate(ls_tempdateto))) - 1
                    ls_tempdateto = DateAdd(DateInterval.Day, -1 * li_LessDay, CDate(ls_tempdateto))
                    ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdateto))
                    ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))

                Else
                    ' For All, the period runs between two fixed bounds, written in the provider's
                    ' form.
                    If ls_interim = "All" Then

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_tempdatefrom = "Jan 01 1900"
                            ls_tempdateto = "Jan 01 2099"
                        Else
                            ls_tempdatefrom = "1/1/1900"
                            ls_tempdateto = "1/1/2099"
                        End If
                    Else
                        ' For Custom, the two textboxes are parsed with CDate under the current
                        ' culture and rebuilt through gf_ConvertDateToString from their day, month
                        ' and year.
                        If ls_interim = "Custom" Then
                            pnlFromTo.Visible = True

                            ls_tempdatefrom = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day,
                                                        CDate(txtDateFrom.Text).Month,
                                                        CDate(txtDateFrom.Text).Year)
                            ls_tempdateto = gf_ConvertDateToString(CDate(txtDateTo.Text).Day,
                                                        CDate(txtDateTo.Text).Month,
                                                        CDate(txtDateTo.Text).Year)
                        End If
                    End If
                End If
            End If
        End If
        ' Every branch ends here. The fixed strings above are parsed by CDate under the current
        ' culture at this point, and both ends are then rewritten by MakeUSDATE, with the False
        ' flag, for insertion into SQL.
        ls_tempdatefrom = MakeUSDATE(CDate(ls_tempdatefrom), False)
        ls_tempdateto = MakeUSDATE(CDate(ls_tempdateto), False)
    End Sub
    '--------------------------------------------------------------------------
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        '---------------------------------------------------------------------------------

        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year

    End Sub

    '---------------------------------------------------------------------------------
    Private Function fnGetQuery() As String
        '---------------------------------------------------------------------------------
        Dim ls_SQL As String
        Dim ls_ProjectID As String
        Dim li_rrows As Integer
        Dim li_Index As Integer
        ' The row query joins ProjectJournal to ProjectJournaltype through the WHERE clause added
        ' after the view filter. The IN( subquery opened below is closed by each view branch, and
        ' the date clause ends with "))" to close both the Between and the type-join parenthesis.
        ls_SQL = "SELECT ProjectJournal.JournalID,jDate, EmployeeID,Notes"
        ls_SQL = ls_SQL & " ,LinkID,Status,ProjectJournal.LastUpdated,ProjectJournaltype.Description FROM ProjectJournal,ProjectJournaltype WHERE ProjectID "
        ls_SQL = ls_SQL & "IN(SELECT ProjectID FROM Project "
        ' The same EmployeeControl restriction as the lookup lists. The COUNT query in
        ' fp_PopulateProjectJournalGrid does not add this join.
        If CBool(Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
            ls_SQL = ls_SQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_EscapeSQL(Session("gs_UserID")) & "') EC "
            ls_SQL = ls_SQL & " ON Project.ProjectID = EC.ControlID "
        End If
        ls_SQL = ls_SQL & "WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "

        ' ddViewBy index selects the filter. 0 matches ClientID. 1 goes through ClientGroup. 2 and
        ' 6 match EmployeeID. 3 and 7 go through EmployeeGroupDetail. 4 matches one project. 5
        ' goes through ProjectGroupDetail. 8 uses the checked list. Every typed ID passes through
        ' fp_EscapeSQL.
        If ddViewBy.SelectedIndex = 0 Then
            ls_SQL = ls_SQL & "ClientID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
        ElseIf ddViewBy.SelectedIndex = 1 Then
            ls_SQL = ls_SQL & "ClientID IN(SELECT ClientID FROM ClientGroup WHERE CGID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
        ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
            ls_SQL = ls_SQL & "EmployeeID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
        ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
            ls_SQL = ls_SQL & "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
        ElseIf ddViewBy.SelectedIndex = 4 Then
            ls_SQL = ls_SQL & "ProjectID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "'"
            'If Active check box is selected  add all sub Projects  by beginingID
            If chkShowChildProjectNotes.Checked Then
                ls_SQL = ls_SQL & " OR  ProjectID IN( "
                ls_SQL = ls_SQL & "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid "
                ls_SQL = ls_SQL & "FROM Project   WHERE project.[ParentProjectID]='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
                ls_SQL = ls_SQL & " OR  ParentProjectID IN (SELECT ProjectID  FROM Project"
                ls_SQL = ls_SQL & " WHERE project.[ParentProjectID]='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
                ls_SQL = ls_SQL & " OR  ParentProjectID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
                ls_SQL = ls_SQL & ")"
            Else
                ls_SQL = ls_SQL & ") "
            End If
        ElseIf ddViewBy.SelectedIndex = 5 Then
            ls_SQL = ls_SQL & "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail " & "WHERE PGID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
        ElseIf ddViewBy.SelectedIndex = 8 Then
            ' The checked rows of gridProjectList become a quoted list. With P1 and P2 checked,
            ' the text is "'P1', 'P2', ", which is cut at the last comma to "'P1', 'P2'". With
            ' none checked, the list is '' and matches only an empty project ID.
            ls_ProjectID = ""
            li_rrows = 0
            For li_Index = 0 To gridProjectList.Items.Count - 1
                If CType(gridProjectList.Items(li_Index).Cells(0).FindControl("chkSelect"), CheckBox).Checked Then

                    ls_ProjectID = ls_ProjectID & "'" & fp_EscapeSQL(gridProjectList.Items(li_Index).Cells(1).Text.Trim) & "', "
                    li_rrows = li_rrows + 1
                End If
            Next
            If li_rrows > 0 Then ls_ProjectID = ls_ProjectID.Substring(0, ls_ProjectID.LastIndexOf(","))

            If li_rrows = 0 Then
                ls_ProjectID = "''"
                txtMultiProjectIDS.Text = ""
            Else
                ' Side effect of building the query: the summary box shows, for example, "2
                ' Item(s) Selected", and the hidden field gets the count.
                txtMultiProjectIDS.Text = CStr(li_rrows) & " Item(s) Selected"
                HiddenMultiProjectCountField.Value = CStr(li_rrows)
            End If

            ls_SQL = ls_SQL & "ProjectID IN(" & ls_ProjectID & " )) "
        End If
        ls_SQL = ls_SQL & " AND (ProjectJournaltype.JType=ProjectJournal.jType"

        ' Recomputes the period fields on every call, so the dates always reflect the current
        ' ddPeriod and textbox values.
        fp_SetDate()
        Dim lb_linked As String
        Dim lb_linked2 As String
        lb_linked = ls_tempdatefrom
        lb_linked2 = ls_tempdateto
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' SQL Server takes quoted date strings, and the other provider takes dates between #
            ' marks. Both forms close the Between and the journal-type parenthesis.
            ls_SQL = ls_SQL & " AND (ProjectJournal.JDate Between '" & lb_linked & "' And '" & lb_linked2 & "'))  "
        Else
            ls_SQL = ls_SQL & " AND (ProjectJournal.JDate Between #" & lb_linked & "# And #" & lb_linked2 & "# )) "
        End If

        ' Status is saved as the negated CInt of the checkbox, so an active note holds 1 and an
        ' inactive one 0. This filter keeps only non-zero rows.
        If chkActiveJournals.Checked Then
            ls_SQL = ls_SQL & " AND ProjectJournal.Status<> 0"
        End If
        Return ls_SQL
    End Function
    '---------------------------------------------------------------------------------
    Private Sub fp_fillControls(ByVal ls_ProjectID As String, ByVal ls_EmployeeID As String, ByVal ls_linkID As String, ByVal Jtype As String)
        '---------------------------------------------------------------------------------
        Dim li_type As Integer
        Dim ls_strsql As String = String.Empty
        li_type = CInt(Jtype)
        ' The project is locked for a linked note. The employee is the value passed in, which
        ' Page_Load supplies as the current user.
        txtProjID.Text = ls_ProjectID
        txtProjID.Enabled = False
        lstNewProjID.Enabled = False
        txtEmployee.Text = ls_EmployeeID
        ' The journal ID is cleared before any lookup, so a key from an earlier note cannot be
        ' reused. fp_open_reader sets it again only when a matching note exists.
        Session("ls_JournalID") = ""
        ls_linkID = fp_EscapeSQL(ls_linkID)
        ' For every type except 4, the code looks for an existing note with this link ID and type
        ' number, and only the type number in the query changes. Type 4 prepares a new note for
        ' today, and values outside 1 to 9 run no query.
        Select Case li_type
            Case 1 ' time Entry
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=1"

                fp_open_reader(ls_strsql)
            Case 2 ' ExpenseLog 
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=2"

                fp_open_reader(ls_strsql)
            Case 3 ' VendorInvoice
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=3"

                fp_open_reader(ls_strsql)
            Case 4 ' New

                fb_isNewUpdate = False
                txtNewDate.Text = Date.Today

                fb_isNew = True
                fb_isNewUpdate = False

            Case 5 '  Purchase Order
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=5"

                fp_open_reader(ls_strsql)
            Case 6 ' Payable Refund
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=6"

                fp_open_reader(ls_strsql)
            Case 7 ' Vendor Refund
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=7"

                fp_open_reader(ls_strsql)
            Case 8 ' Bill Refund
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=8"

                fp_open_reader(ls_strsql)
            Case 9
                ls_strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                ls_strsql = ls_strsql + " AND jTYPE=9"

                fp_open_reader(ls_strsql)
        End Select

        ' The type list is selected by position: JType 5 selects index 4. It is then locked so the
        ' saved type matches the linked record.
        ddJournalType.SelectedIndex = li_type - 1
        ddJournalType.Enabled = False

        ' Saving a found note needs update permission, and saving a new one needs add permission.
        If fb_isNewUpdate Then
            lnkNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
        Else
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
        End If

    End Sub

    '----------------------------------------------------------------------------------------------
    Private Sub fp_open_reader(ByVal strsql As String)
        '----------------------------------------------------------------------------------------------
        'Input: strsql : query to execute
        ''----------------------------------------------------------------------------------------------
        Dim ldr_reader As IDataReader = Nothing
        Dim ldt_datevar As Date
        Try
            ' Only the first matching row is used, even if several notes share the link ID and
            ' type.
            ldr_reader = gf_ExecuteReader(strsql, Session("cnGlobal"))
            If ldr_reader.Read() Then
                ' Empty notes stay empty. Anything else is passed through CRTF2Text before it is
                ' shown.
                txtNewJournalNote.Text = IIf(ldr_reader.Item("Notes") & "" = "", "", CRTF2Text(ldr_reader.Item("Notes") & ""))
                ' The stored Status is parsed as an integer, and any non-zero value checks the
                ' box.
                chkNewJournalActive.Checked = Integer.Parse(ldr_reader.Item("Status") & "")
                ldt_datevar = CType(ldr_reader.Item("JDate") & "", Date)
                txtNewDate.Text = ldt_datevar

                ' The key is kept in two places. The session copy is what fp_SaveRecord uses in
                ' its WHERE clause when there is no link ID, and the ViewState copy is what
                ' fp_AttachFileNew passes to the attachment window.
                Session("ls_JournalID") = CType(ldr_reader.Item("JournalID").ToString, String)
                ViewState("fo_NewlyAddedUpdatedID") = CType(ldr_reader.Item("JournalID").ToString, String)
                lnkNewLinkFile.Enabled = True
                fb_isNewUpdate = True
            Else
                ' No note exists for this link yet, so the panel starts as a new note dated today
                ' and the first save inserts.
                fb_isNewUpdate = False

                txtNewDate.Text = Date.Today

                fb_isNew = True
                fb_isNewUpdate = False
            End If
            gp_CloseReader(ldr_reader)
        Catch ex As Exception
            ' Errors are reported through gp_ExceptionHandler and not rethrown, so fp_fillControls
            ' goes on to set the type list and the save button.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(ldr_reader)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    Private Sub fp_GetProjectJournalSecurity(ByVal UID As String)
        '-------------------------------------------------------------------------------------

        Dim lby_securitysettings(5) As Byte
        Dim ls_Array As String
        Dim lsi_Counter As Short
        Dim lsi_CursorManager As Short


        Try
            'Assume that the user will be able to use ALL.
            '------------------------------------------------
            Session("AllowToUse_ProjectJournal") = True
            Session("AllowUpdate_ProjectJournal") = True
            Session("AllowDelete_ProjectJournal") = True
            Session("AllowAddNew_ProjectJournal") = True
            Session("AllowPrint_ProjectJournal") = True

            For lsi_Counter = 0 To lby_securitysettings.Length - 1
                lby_securitysettings(lsi_Counter) = "1"
            Next

            If Session("gb_SecurityOn") = True And UID.ToUpper <> "SUPERVISOR" Then
                ' Module 42 returns flags separated by pipes. Each Replace fills one empty slot
                ' with 1, and three passes are needed because adjacent empty slots overlap. For
                ' example, "1|||0" becomes "1|1||0" and then "1|1|1|0".
                ls_Array = gf_GetSecuritySettings(42, UID, Session("cnGlobal"), True, False)

                'If the security string starts with a |
                'then add "1|" to the beginning of the string.
                'This is required to take care of the access controls
                'introduced in later service packs.

                ls_Array = ls_Array.Replace("||", "|1|")
                ls_Array = ls_Array.Replace("||", "|1|")
                ls_Array = ls_Array.Replace("||", "|1|")

                If Left(ls_Array, 1) = "|" Then
                    ls_Array = Mid(ls_Array, 2, ls_Array.Length - 2)
                End If

                ' Flags are single characters at even positions: "1|0|1" is read as 1, 0, 1 into
                ' slots 0, 1, 2. Writing past slot 5 throws and is swallowed, so extra flags are
                ' ignored.
                For lsi_Counter = 0 To Len(Trim(ls_Array)) - 1 Step 2
                    Try
                        lby_securitysettings(lsi_CursorManager) = "1"
                    Catch
                    End Try

                    Try
                        ' The character is converted to Byte. A character that is not a digit
                        ' throws, and the slot keeps the 1 written just before.
                        lby_securitysettings(lsi_CursorManager) = ls_Array.Substring(lsi_Counter, 1)
                    Catch
                    End Try
                    lsi_CursorManager = lsi_CursorManager + 1
                Next

                ' Slot 0 is the use right. Without it, the permission message is written and the
                ' request ends.
                If lby_securitysettings(0) = 0 Then Session("AllowToUse_ProjectJournal") = False
                If Session("AllowToUse_ProjectJournal") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                ' Slot 1 controls update, 2 delete, 4 add and 3 print. The order in the string is
                ' not the order of the checks here.
                If lby_securitysettings(1) = 0 Then Session("AllowUpdate_ProjectJournal") = False
                If lby_securitysettings(2) = 0 Then Session("AllowDelete_ProjectJournal") = False
                If lby_securitysettings(4) = 0 Then Session("AllowAddNew_ProjectJournal") = False
                If lby_securitysettings(3) = 0 Then Session("AllowPrint_ProjectJournal") = False
            End If

        Catch ex As Exception
            'Ignore Error
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    Private Sub fp_ImplementProjectJournalSecurity()
        '-------------------------------------------------------------------------------------
        Try
            ' The buttons mirror the session flags set by fp_GetProjectJournalSecurity, so that
            ' routine must run first.
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkPrint.Enabled = Session("AllowPrint_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
        Catch ex As Exception
            'Ignore Error
        End Try
    End Sub
    '-------------------------------------------------------------------------------------------
    Private Sub fp_SetCustomLabels()
        '-------------------------------------------------------------------------------------------
        Dim CnTrans As OleDbConnection
        Dim ls_columnname As String
        ' The autocomplete setting is read from the database only once per session and then
        ' reused.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then _
                    Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection),
                                                      "TURN_OFF_AUTOCOMPLETE",
                                                      "0",
                                                      True,
                                                      Session("gs_UserID").ToUpper))
        'Setting up Client/Proejct Column labels and Client Group/Project 
        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            ' Grid column 4 and the employee label use the custom employee label only when one is
            ' set; otherwise their existing text stays.
            grdProjectJournal.Columns(4).HeaderText = Session("gs_Employee_CusLabels_0") & " ID:"
            lblEmployee.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        End If

        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"

        lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID:"

        'Setting Client Group & Project Group
        ddViewBy.Items.Clear()
        ddViewBy.Items.Add(Session("Client_CustomLabel"))
        ddViewBy.Items.Add(Session("Client_CustomLabel") & " Group")
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("VNDRCustonLabel"))
        ddViewBy.Items.Add(Session("VNDRCustonLabel") & " Group")
        ddViewBy.Items.Add("Multiple " & Session("gs_Project_CusLabels_0"))
    End Sub
    '-------------------------------------------------------------------------------------------
    Sub fp_PopulateProjectJournalGrid(Optional ByVal PageNumber As Integer = Nothing, _
                                      Optional ByVal NotAllRows As Boolean = Nothing)
        '-------------------------------------------------------------------------------------------
        ' Purpose: Fill datagrid with new data from sql server
        ' Inputs: PageNumber    : the page to  display
        '         NotAllRows    : not all rows are retrieved but Num_Rows
        ''-------------------------------------------------------------------------------------------
        Dim ls_Desc As String
        Dim ls_SQL As String
        Dim dv As DataView
        Dim li_Count As Integer
        Dim lb_linked As String
        Dim lb_linked2 As String
        Dim ls_lastadded As String

        Try
            ' PageNumber's default of Nothing is 0 for an Integer, so this test only asks whether
            ' page 0 was requested. Both branches end up on the same page.
            If PageNumber = Nothing Then
                grdProjectJournal.CurrentPageIndex = 0
            Else
                grdProjectJournal.CurrentPageIndex = PageNumber
            End If

            ' The grid pages by the row count chosen in ddRows.
            grdProjectJournal.PageSize = CInt(ddRows.SelectedValue)

            ' Every refresh first deletes all journal rows whose LinkID ends with "{}".
            ls_SQL = "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'"

            gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

            ' The COUNT query repeats fnGetQuery's view and date filters but has no journal-type
            ' join and no EmployeeControl join. Its result becomes VirtualItemCount, from which
            ' the grid's pager works out the number of pages.
            ls_SQL = "SELECT COUNT(*) FROM ProjectJournal Where ProjectID "
            ls_SQL = ls_SQL & "IN(SELECT ProjectID FROM Project WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "

            If ddViewBy.SelectedIndex = 0 Then
                ls_SQL = ls_SQL & "ClientID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
            ElseIf ddViewBy.SelectedIndex = 1 Then
                ls_SQL = ls_SQL & "ClientID IN(SELECT ClientID FROM ClientGroup WHERE CGID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
            ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
                ls_SQL = ls_SQL & "EmployeeID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
            ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
                ls_SQL = ls_SQL & "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
            ElseIf ddViewBy.SelectedIndex = 4 Then
                ls_SQL = ls_SQL & "ProjectID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "' "
                'If Active check box is selected  add all sub Projects  by beginingID
                If chkShowChildProjectNotes.Checked Then
                    ls_SQL = ls_SQL & " OR  ProjectID IN( "
                    ls_SQL = ls_SQL & "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid "
                    ls_SQL = ls_SQL & "FROM Project   WHERE project.[ParentProjectID]='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
                    ls_SQL = ls_SQL & " OR  ParentProjectID IN (SELECT ProjectID  FROM Project"
                    ls_SQL = ls_SQL & " WHERE project.[ParentProjectID]='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
                    ls_SQL = ls_SQL & " OR  ParentProjectID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "') "
                    ls_SQL = ls_SQL & ")"
                Else
                    ls_SQL = ls_SQL & ") "
                End If
            ElseIf ddViewBy.SelectedIndex = 5 Then
                ls_SQL = ls_SQL & "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail " & "WHERE PGID='" & fp_EscapeSQL(txtProjectID.Text.Trim) & "')) "
            ElseIf ddViewBy.SelectedIndex = 8 Then
                ' The same checked-list building as in fnGetQuery, but without updating the
                ' summary box.
                Dim ls_projectID = ""
                Dim li_rrows As Integer = 0
                Dim li_Index As Integer
                For li_Index = 0 To gridProjectList.Items.Count - 1
                    If CType(gridProjectList.Items(li_Index).Cells(0).FindControl("chkSelect"), CheckBox).Checked Then

                        ls_projectID = ls_projectID & "'" & fp_EscapeSQL(gridProjectList.Items(li_Index).Cells(1).Text.Trim) & "', "
                        li_rrows = li_rrows + 1
                    End If
                Next
                If li_rrows > 0 Then ls_projectID = ls_projectID.Substring(0, ls_projectID.LastIndexOf(","))

                If li_rrows = 0 Then
                    ls_projectID = "''"
                End If

                ls_SQL = ls_SQL & "ProjectID IN(" & ls_projectID & " )) "
            End If

            '-----------------------------------------------
            fp_SetDate()


            lb_linked = ls_tempdatefrom
            lb_linked2 = ls_tempdateto
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = ls_SQL & " AND (ProjectJournal.JDate Between '" & lb_linked & "' And '" & lb_linked2 & "') "
            Else
                ls_SQL = ls_SQL & " AND (ProjectJournal.JDate Between #" & lb_linked & "# And #" & lb_linked2 & "# ) "
            End If
            If chkActiveJournals.Checked Then ls_SQL = ls_SQL & " AND ProjectJournal.Status<>0"

            ls_SQL = ls_SQL & ";"

            ' The scalar is asked for as Double and narrowed into an Integer for the virtual
            ' count.
            li_Count = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"), "Double")
            grdProjectJournal.VirtualItemCount = li_Count

            ' The edit area is reset, and Save and Delete stay off until a row is selected again.
            grdProjectJournal.Visible = True
            txtJournalNotes.Visible = True
            lblJournalNotes.Visible = True
            txtJournalNotes.Text = ""
            lnkDelete.Enabled = False
            lnkSave.Enabled = False

            ' fnGetQuery recomputes the period and rebuilds the full row query, including the type
            ' join and the employee restriction.
            ls_lastadded = fnGetQuery()

            If Not Page.IsPostBack Then
                ' The first load and postbacks differ only in the last argument to
                ' gf_GetDataTable. Both pass the page index and the row count from ddRows.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection),
                                     ls_lastadded,
                                     CShort(PageNumber),
                                     CShort(ddRows.SelectedValue),
                                     fs_MaxRecords, True)
            Else
                'The PageSize should not be > 999
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection),
                                     ls_lastadded,
                                     CShort(PageNumber),
                                     CShort(ddRows.SelectedValue),
                                     fs_MaxRecords, False)
            End If
            dv = dt.DefaultView
            ' Rows are shown newest-updated first unless a column sort was requested in this
            ' request.
            dv.Sort = "LastUpdated DESC"

            ' Each sort clears the default and applies the direction from bToggle, then flips it.
            ' The first sort is ascending, the next one descending.
            If sortField <> "" Then
                dv.Sort = ""
                If bToggle Then
                    dv.Sort = sortField & " DESC "
                Else
                    dv.Sort = sortField & " ASC "
                End If
                bToggle = Not bToggle
            End If

            grdProjectJournal.DataSource = dv
            grdProjectJournal.DataBind()
        Catch ex As Exception
            'Ignore if error

        Finally
            ls_lastadded = Nothing
            ls_Desc = Nothing
            li_Count = Nothing
        End Try
    End Sub
    '---------------------------------------------------------------------------------------
    Protected Sub gridProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound
        '---------------------------------------------------------------------------------------

    End Sub
    '---------------------------------------------------------------------------------------
    Private Sub grdProjectJournal_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectJournal.PageIndexChanged
        '---------------------------------------------------------------------------------------
        Try
            ' The new page index is stored before repopulating, because
            ' fp_PopulateProjectJournalGrid reads the page number it is given and fetches only
            ' that page.
            grdProjectJournal.CurrentPageIndex = e.NewPageIndex
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            ' The selection is cleared so the edit box and the Save and Delete buttons do not
            ' refer to a row from the previous page.
            grdProjectJournal.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub
    '---------------------------------------------------------------------------------------------------------
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        '---------------------------------------------------------------------------------------------------------
        Try
            ' Passing the control's ID makes fp_refresh save the display settings as well.
            fp_refresh(CType(sender, DropDownList).ID.ToString())
        Catch ex As Exception

        End Try
    End Sub
    '---------------------------------------------------------------------------------------
    Private Sub grdProjectJournal_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectJournal.SortCommand
        '---------------------------------------------------------------------------------------
        Try
            ' The sort field lasts only for this request. The direction comes from bToggle in
            ' ViewState.
            sortField = e.SortExpression
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)

            grdProjectJournal.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub
    '----------------------------------------------------------------------------------------------------------------
    Private Sub grdProjectJournal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdProjectJournal.SelectedIndexChanged
        '----------------------------------------------------------------------------------------------------------------
        Dim ls_Val As String
        Try
            ' The buttons are enabled according to the permissions read at first load, now that a
            ' row is selected.
            lnkDelete.Enabled = Session("AllowDelete_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            ' DataGrid renders an empty cell as "&nbsp;", which is treated as no note. The code
            ' expects cell 2 to hold the notes, cell 1 the JournalID, and a chkActive checkbox in
            ' each row.
            txtJournalNotes.Text = IIf(grdProjectJournal.SelectedItem.Cells(2).Text.Trim = "&nbsp;", "", CRTF2Text(grdProjectJournal.SelectedItem.Cells(2).Text.Trim))
            chkEditJournalActive.Checked = CType(grdProjectJournal.SelectedItem.FindControl("chkActive"), CheckBox).Checked

            ' The count of files linked to the selected journal ID is shown as the link button's
            ' tooltip.
            ls_Val = gf_GetLinkFilesCount(FileAttachmentEntryType.ProjectJournal,
                                                 grdProjectJournal.SelectedItem.Cells(1).Text,
                                                 0)
            lnkLinkFile.ToolTip = ls_Val


            txtJournalNotes.Focus()
            ' Both flags are cleared, so lnkSave_Click takes the branch that updates the selected
            ' grid row.
            fb_isNew = False
            fb_isNewUpdate = False

        Catch ex As Exception


        End Try
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------
    Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        '---------------------------------------------------------------------------------------------------------------------------------

        For li_rrows As Integer = 0 To grdpagesize - 1
            ' Returns the first row on the page whose cell 1 equals the ID. When none match, the
            ' function ends without a Return and yields 0, the same as a match on the first row.
            If CliID = grdProjectJournal.Items.Item(li_rrows).Cells(1).Text Then Return li_rrows
        Next
    End Function
    '-------------------------------------------------------------------------------------------------
    Private Sub fp_ClickNew()
        '-------------------------------------------------------------------------------------------------

        Try
            ' The list panel and the grid are swapped for the new-note panel at a fixed position.
            pnlNewProjJoornal.Visible = True
            grdProjectJournal.Visible = False
            pnlProjJournal1.Visible = False
            pnlNewProjJoornal.Style.Item("left") = "8px"
            pnlNewProjJoornal.Style.Item("top") = "5px"
            lnkNewLinkFile.Enabled = False
            lnkSave.Enabled = Session("AllowAddNew_ProjectJournal")
            ' SelectedValue is the label text, so the project ID carries over only when the
            ' project label reads "Project" in any case.
            If ddViewBy.SelectedValue.ToUpper = "PROJECT" Then

                txtProjID.Text = txtProjectID.Text.Trim
            End If
            txtNewJournalNote.Text = ""
            txtProjID.Focus()
            txtEmployee.Text = Session("gs_UserID").ToString
            txtNewDate.Text = Date.Today
            ' The first save from this panel inserts a row, and after that it updates the same
            ' row.
            fb_isNew = True
            fb_isNewUpdate = False
        Catch ex As Exception

        End Try
    End Sub
    '-------------------------------------------------------------------------------------------------
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        '-------------------------------------------------------------------------------------------------

        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub fp_NavigateToHome()
        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        If Session("PJOpenedFrom") IsNot Nothing Then
            Session.Remove("PJOpenedFrom")
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub

    '-------------------------------------------------------------------------------------------------
    Private Sub fp_DeleteCP()
        '-------------------------------------------------------------------------------------------------
        Dim li_result As Short = 0
        Try

            ' The row is deleted by the JournalID in cell 1 of the selected row. A result of 0
            ' counts as success.
            li_result = gf_DeleteRecord(grdProjectJournal.SelectedItem.Cells(1).Text, "JournalID", "ProjectJournal", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))

            If li_result = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                ' Called without a page number, so the grid goes back to page 0.
                fp_PopulateProjectJournalGrid()
                grdProjectJournal.SelectedIndex = -1
            End If
            ' The log entry is written even when the delete result was not 0. It records the ID in
            ' the view box, not the note's own project.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Delete", txtProjectID.Text)

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to delete  data';</script>")
        End Try
    End Sub
    '-------------------------------------------------------------------------------------------------
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        '-------------------------------------------------------------------------------------------------
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub

    '-------------------------------------------------------------------------------------------------
    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        '-------------------------------------------------------------------------------------------------
        fp_PrintReport("\Project\Project Journal by Employee.rpt")
    End Sub

    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        ' Nothing is printed when the ID box is empty, except in the multiple-project view, which
        ' does not use that box.
        If txtProjectID.Text.Trim = "" And ddViewBy.SelectedIndex <> 8 Then Exit Sub
        Session("ProjJourProjectID") = txtProjectID.Text.Trim
        ' The formula flag is set only for the single-project view, index 4, and both values are
        ' left in the session for gp_OpenReport.
        If ddViewBy.SelectedIndex = 4 Then
            Session("ProjJour_AppendFormula") = True
        Else
            Session("ProjJour_AppendFormula") = False
        End If
        gp_OpenReport(ls_report, Session, Me.Page, True, False)
    End Sub

    '-----------------------------------------------------------------------------------------------------
    Private Sub lnkProjJournalEmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjJournalEmp.Click
        '-----------------------------------------------------------------------------------------------------

        fp_PrintReport("\Project\Project Journal By Employee.rpt")
    End Sub

    '-----------------------------------------------------------------------------------------------------
    Private Sub lnkProjJournalProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjJournalProject.Click
        '-----------------------------------------------------------------------------------------------------

        fp_PrintReport("\Project\Project Journal By Project.rpt")
    End Sub

    '-----------------------------------------------------------------------------------------------------
    Private Sub lnkProjJournalType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjJournalType.Click
        '-----------------------------------------------------------------------------------------------------
        fp_PrintReport("\Project\Project Journal By Type.rpt")

    End Sub

    '--------------------------------------------------------------------------------------------
    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        '---------------------------------------------------------------------------------------------
    End Sub
    '---------------------------------------------------------------------------------------------------------
    Private Sub fp_refresh(Optional ByVal target As String = "")
        '--------------------------------------------------------------------------------------------------------
        Try
            ' Every refresh goes back to page 0 and drops the selection and the new-note panel.
            fp_PopulateProjectJournalGrid()
            grdProjectJournal.SelectedIndex = -1
            pnlNewProjJoornal.Visible = False
            txtJournalNotes.Text = ""
            ' Panel and grid positions are restored from the initial-top attributes only when
            ' those attributes are present.
            If Not String.IsNullOrEmpty(pnlBottom.Attributes.Item("pnlInitialTop")) Then
                pnlBottom.Style.Item("top") = pnlBottom.Attributes.Item("pnlInitialTop")
            End If
            If Not String.IsNullOrEmpty(grdProjectJournal.Attributes.Item("grdInitialTop")) Then
                grdProjectJournal.Style.Item("top") = grdProjectJournal.Attributes.Item("grdInitialTop")
            End If

            fb_isNew = False
            fb_isNewUpdate = False
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkDelete.Enabled = False
            lnkSave.Enabled = False
            If ddPeriod.SelectedValue.Trim = "Custom" Then
                pnlFromTo.Visible = True
            Else
                pnlFromTo.Visible = False
            End If
            ' Settings are saved only when a caller passes its control ID. That happens for
            ' ddRows, chkActiveJournals and lnkRefresh, while ID, period and child-note changes
            ' refresh without saving.
            If target <> "" Then fp_SaveDisplaySettings()
            lnkLinkFile.ToolTip = ""
        Catch ex As Exception
            ' Errors, including those from fp_SaveDisplaySettings, end up only as a message in the
            ' browser's status bar.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred!';</script>")

        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        '---------------------------------------------------------------------------------------

        Try
            ' A blank edit box stops the save with an alert, before any flag is checked.
            If txtJournalNotes.Text.Trim = "" Then
                Alert.Show("Note is required field", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            ' When fb_isNew is off, a selected grid row is being edited. fp_SaveRecord(True) with
            ' fb_isNewUpdate off updates that row's notes and status, and the grid is then
            ' reloaded.
            If Not fb_isNew Then 'this is the required clause 
                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)

                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()
                End If
            Else
                ' In the new-note panel, an already saved or loaded note is updated and a fresh
                ' one is inserted.
                If fb_isNewUpdate Then
                    lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    fp_SaveRecord(True)
                Else

                    fp_SaveRecord()
                End If
            End If

            ' The success message is shown even when no branch saved anything, because
            ' fp_SaveRecord reports its own errors without rethrowing.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    '-------------------------------------------------------------------------------------
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender

        ' PreRender runs after the event handlers, so the confirmation and the Visible settings
        ' below follow the final Enabled states of this request.
        If Session("AllowDelete_ProjectJournal") Then
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
        End If
        ' Typing "[" clears the box. Every other key sends a lookup against the
        ' NewProjectJournalTableAjax table that fp_FillProjectID stored in the session.
        txtProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'NewProjectJournalTableAjax',true)")
        txtProjID.Attributes.Add("autocomplete", "off")
        txtProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjID')")
        ' Project/ProjectJournal.aspx is this page too: its categories are Project/ProjectJournalCategory.aspx.
        lnkAddJournalCategory.Attributes.Add("href", "Javascript:window.location='" & If(Request.Path.ToLower().Contains("/project/"), "ProjectJournalCategory.aspx", "frmProjCenterProjectJournalCategory.aspx") & "';")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_journal_tab.htm',false)")
        lnkNewJournalHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_project_journal.htm',false)")
        txtJournalNotes.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtJournalNotes.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtNewJournalNote.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtNewJournalNote.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' Buttons disabled for this request are also hidden.
        If lnkSave.Enabled = False Then
            lnkSave.Visible = False
        Else
            lnkSave.Visible = True
        End If
        If lnkDelete.Enabled = False Then
            lnkDelete.Visible = False
        Else
            lnkDelete.Visible = True
        End If

    End Sub

    Protected Sub grdProjectJournal_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound
        ' Inactive notes, whose chkActive box is unchecked, are shown in grey.
        If CType(e.Item.FindControl("chkActive"), CheckBox) IsNot Nothing AndAlso Not CType(e.Item.FindControl("chkActive"), CheckBox).Checked Then
            e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        Dim jTypeDescription As String
        ' Cell 5 holds the type description. The stored English names are swapped for the same
        ' session labels fp_FillDDJournal applies to the type list, and other descriptions are
        ' left as they are.
        jTypeDescription = e.Item.Cells(5).Text.ToUpper
        Select Case jTypeDescription
            Case "TIME ENTRY"
                e.Item.Cells(5).Text = Session("TECustomLabel")
            Case "EXPENSE LOG"
                e.Item.Cells(5).Text = Session("ELCustomLabel")
            Case "VENDOR BILL"
                e.Item.Cells(5).Text = Session("VNDRCustonLabel") & " Bill"
            Case "PURCHASE ORDER"
                e.Item.Cells(5).Text = Session("PurchaseOrder_CustomLabel")
        End Select

    End Sub


    Protected Sub lnkNewJournalClose_Click(sender As Object, e As EventArgs) Handles lnkNewJournalClose.Click
        ' A page opened for one linked note has no list to return to, so closing runs
        ' LogoutNavigator(true) on the client instead.
        If Not Request.QueryString("JType") Is Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            pnlNewProjJoornal.Visible = False
            grdProjectJournal.Visible = True
            pnlProjJournal1.Visible = True
            pnlProjJournal1.Style.Item("left") = "8px"
            pnlProjJournal1.Style.Item("top") = "5px"
            ' On return to the list, the grid is reloaded at page 0 so a note just saved shows up.
            fp_PopulateProjectJournalGrid()
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
        End If
    End Sub
    '---------------------------------------------------------------------------------
    Private Sub fp_SaveRecord(Optional ByVal lb_update As Boolean = False)
        '---------------------------------------------------------------------------------
        Dim ls_query As String = ""
        Dim ls_Date As String
        Dim ls_keyvalue As String = String.Empty
        ' The link ID is read from the query string and escaped. It is empty when the page was not
        ' opened for a linked note, and that changes which rows an update targets below.
        Dim ls_LinkID As String = fp_EscapeSQL("" & Request.QueryString("jLinkID"))
        Dim reader As IDataReader = Nothing
        If txtNewDate.Text = "" Then
            txtNewDate.Text = Date.Today
        End If
        Try
            Try
                ' The entered date is parsed and rebuilt from its day, month and year. If parsing
                ' fails, today's short date is used instead.
                ls_Date = gf_ConvertDateToString(CDate(txtNewDate.Text).Day,
                                                CDate(txtNewDate.Text).Month,
                                                CDate(txtNewDate.Text).Year)

            Catch ex As Exception
                ls_Date = (Now).ToShortDateString
            End Try


            If lb_update Then
                ' With fb_isNewUpdate off, the row being updated is the one selected in the grid.
                ' Its cell 1 must parse as a GUID, or the update is abandoned through the
                ' exception handler.
                If Not fb_isNewUpdate Then
                    ls_keyvalue = Guid.Parse("" & grdProjectJournal.SelectedItem.Cells(1).Text).ToString()

                    ls_query = "UPDATE ProjectJournal SET Notes='" & gf_CleanString(txtJournalNotes.Text) & "',"

                    ' Status is the negated CInt of the checkbox, so checked stores 1 and
                    ' unchecked stores 0.
                    ls_query = ls_query & "Status=" & CStr(-CInt(chkEditJournalActive.Checked))

                    ' Here the provider test is for JET, which gets GUID and # date literals.
                    ' Other providers get quoted braces and quoted dates. LastUpdated is stored as
                    ' UTC.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_query = ls_query & ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                        ls_query = ls_query & " WHERE (JournalID = {guid {" & ls_keyvalue & "}})"

                    Else
                        ls_query = ls_query & ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ls_query = ls_query & " WHERE (JournalID = '{" & ls_keyvalue & "}')"


                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), ls_query)
                    ' The updated key is kept so the attach button works on this note.
                    ViewState("fo_NewlyAddedUpdatedID") = ls_keyvalue
                Else
                    ' The new-panel note is updated in full: note text, project, type, status and
                    ' date, plus LastUpdated in UTC. MakeUSDATE gets True for the timestamp and
                    ' False for the note date.
                    ls_query = "UPDATE ProjectJournal Set Notes='" & gf_CleanString(txtNewJournalNote.Text) & "',"
                    ls_query = ls_query & " ProjectID='" & fp_EscapeSQL(txtProjID.Text.Trim) & "', "
                    ls_query = ls_query & " JType=" & CInt(ddJournalType.SelectedValue) & ", "
                    ls_query = ls_query & "Status = " & -CInt(chkNewJournalActive.Checked)
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_query = ls_query & ",JDate='" & MakeUSDATE(CDate(ls_Date), False) & "'"
                        ls_query = ls_query & ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"


                    Else
                        ls_query = ls_query & ",JDate=#" & MakeUSDATE(CDate(ls_Date), False) & "#"
                        ls_query = ls_query & ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"

                    End If

                    ' Without a link ID, the row is found by the journal ID kept in the session.
                    ' If that session entry is missing, nothing is written.
                    If ls_LinkID.Trim = "" Then
                        If Not Session("ls_JournalID") Is Nothing Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_query = ls_query & " WHERE JournalID = {guid {" & Session("ls_JournalID").ToString & "}}"
                            Else
                                ls_query = ls_query & " WHERE JournalID = '{" & Session("ls_JournalID").ToString & "}'"

                            End If
                        Else
                            Exit Sub
                        End If
                    Else
                        ' With a link ID, every note that shares that link ID and the selected
                        ' type is updated.
                        ls_query = ls_query & " WHERE  LinkID='" & ls_LinkID & "' AND JType="
                        ls_query = ls_query & CInt(ddJournalType.SelectedValue)
                    End If

                    gf_ExecuteQuery(Session("cnGlobal"), ls_query)

                    ViewState("fo_NewlyAddedUpdatedID") = Session("ls_JournalID").ToString
                End If
                ' Both update paths log a Modify entry with the ID from the view box.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Modify", txtProjectID.Text)
            Else
                ' An insert needs a project ID. A modal alert using the custom project label is
                ' shown, and the method exits before the update flag is set.
                If txtProjID.Text.Trim = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & " Center','Please enter a " & Session("gs_Project_CusLabels_0") & " ID.'); </script>")
                    Exit Sub
                Else

                    ' The special ID "JOINT INV" is replaced by the ProjectID of the first
                    ' TransactionTable row whose invoice number equals the link ID and whose PAYID
                    ' is null. If no such row exists, nothing is inserted.
                    If txtProjID.Text.Trim.ToUpper = "JOINT INV" Then

                        ls_query = "SELECT ProjectID FROM TransactionTable WHERE TransactionInvNum='"
                        ls_query = ls_query & ls_LinkID
                        ls_query = ls_query & "' AND (PAYID IS NULL)"

                        reader = gf_ExecuteReader(ls_query, Session("cnGlobal"))

                        If reader.Read Then

                            Dim ls_lastadded As String = Guid.NewGuid().ToString()
                            txtProjID.Text = "" & reader.Item("ProjectID")


                            ' The column list and the VALUES order must match: JournalID,
                            ' ProjectID, JDate, EmployeeID, Notes, Status, JType, LinkID,
                            ' LastUpdated.
                            ls_query = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                            ls_query = ls_query & "LinkID,LastUpdated) VALUES("

                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_query = ls_query + " {guid {" & ls_lastadded & "}},'"
                            Else
                                ls_query = ls_query + " '{" & ls_lastadded & "}','"


                            End If

                            ls_query = ls_query & fp_EscapeSQL(txtProjID.Text.Trim) & "',"
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                ls_query = ls_query & "'" & MakeUSDATE(CDate(ls_Date), False) & "','"
                            Else

                                ls_query = ls_query & "#" & MakeUSDATE(CDate(ls_Date), False) & "#,'"

                            End If
                            ls_query = ls_query & fp_EscapeSQL(txtEmployee.Text.Trim()) & "','"
                            ls_query = ls_query & gf_CleanString(txtNewJournalNote.Text) & "',"
                            ls_query = ls_query & CStr(-CInt(chkNewJournalActive.Checked)) & ","

                            ls_query = ls_query & CInt(ddJournalType.SelectedValue) & ",'"
                            ls_query = ls_query & ls_LinkID & "',"
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                ls_query = ls_query & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                            Else

                                ls_query = ls_query & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"

                            End If

                            '*******************************************************************************

                            gf_ExecuteQuery(Session("cnGlobal"), ls_query)

                        End If
                        gp_CloseReader(reader)

                        ' This path clears the session key and writes no log entry or attachment
                        ' key, so a later no-link update in this panel has no row to target.
                        Session("ls_JournalID") = ""
                    Else
                        ' A normal insert generates a new GUID for the key, using the same column
                        ' layout and provider-specific literals as the path above.
                        Dim ls_lastadded As String = Guid.NewGuid().ToString()
                        ls_query = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_query = ls_query & "LinkID,LastUpdated) VALUES("

                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_query = ls_query + " {guid {" & ls_lastadded & "}},'"
                        Else
                            ls_query = ls_query + " '{" & ls_lastadded & "}','"


                        End If
                        ls_query = ls_query & fp_EscapeSQL(txtProjID.Text.Trim) & "',"
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_query = ls_query & "'" & MakeUSDATE(CDate(ls_Date), False) & "','"
                        Else

                            ls_query = ls_query & "#" & MakeUSDATE(CDate(ls_Date), False) & "#,'"

                        End If

                        ls_query = ls_query & fp_EscapeSQL(txtEmployee.Text.Trim()) & "','"
                        ls_query = ls_query & gf_CleanString(txtNewJournalNote.Text) & "',"
                        ls_query = ls_query & CStr(-CInt(chkNewJournalActive.Checked)) & ","

                        ls_query = ls_query & CInt(ddJournalType.SelectedValue) & ",'"
                        ls_query = ls_query & ls_LinkID & "',"
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_query = ls_query & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                        Else

                            ls_query = ls_query & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"

                        End If

                        '*******************************************************************************

                        gf_ExecuteQuery(Session("cnGlobal"), ls_query)

                        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", txtProjectID.Text)

                        ' The new key goes into ViewState for attachments and into the session, so
                        ' the next save, now an update, targets this same row.
                        ViewState("fo_NewlyAddedUpdatedID") = ls_lastadded
                        Session("ls_JournalID") = ls_lastadded

                    End If

                End If
            End If
            ' Any path that reaches here, including one where nothing was inserted, marks the note
            ' as existing, so the next save runs as an update.
            fb_isNewUpdate = True

        Catch ex As Exception
            ' Errors are reported here and not rethrown, so the calling handlers still show their
            ' success message.
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(reader)
        End Try
    End Sub

    Protected Sub chkActiveJournals_CheckedChanged(sender As Object, e As EventArgs) Handles chkActiveJournals.CheckedChanged
        ' Passing the checkbox ID makes fp_refresh save the display settings.
        fp_refresh(CType(sender, CheckBox).ID.ToString())
    End Sub


    Protected Sub lnkNewJournalSave_Click(sender As Object, e As EventArgs) Handles lnkNewJournalSave.Click
        Try

            ' The panel needs both a project ID and a note before fp_SaveRecord is called.
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            If txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Note is required field", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            ' The first save inserts and sets fb_isNewUpdate, so later saves from the panel update
            ' the same note.
            If fb_isNewUpdate Then
                fp_SaveRecord(True)
            Else
                fp_SaveRecord()
            End If
            ' Attaching files becomes possible once the note has a saved key.
            lnkNewLinkFile.Enabled = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")

        Catch ex As Exception

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    Protected Sub chkNewJournalActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkNewJournalActive.CheckedChanged

    End Sub

    Protected Sub txtProjectID_TextChanged(sender As Object, e As EventArgs) Handles txtProjectID.TextChanged
        ' Changing the ID reloads the grid without saving the display settings.
        fp_refresh()
        txtProjectID.Focus()
    End Sub

    Protected Sub ddJournalType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddJournalType.SelectedIndexChanged

    End Sub

    '---------------------------------------------------------------------------------------------------------
    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddPeriod.SelectedIndexChanged
        '----------------------------------------------------------------------------------------------------------
        fp_refresh()
        ddPeriod.Focus()
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        ' fp_refresh already saves the settings because it receives an ID, so this click writes
        ' them twice. This second call is outside any try block.
        fp_refresh(CType(sender, LinkButton).ID.ToString())
        fp_SaveDisplaySettings()
    End Sub
    '----------------------------------------------------------------------------------------------------------
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        '-----------------------------------------------------------------------------------------------------------
        'Purpose:  Check to see if use has security for Project Filters      
        '-----------------------------------------------------------------------------------------------------------
        Session("giProject_SkipEmployeeControl") = True
        Try
            If CBool(Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR") Then
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    ' Otherwise the value comes from setting 14 of the Project security module.
                    ' fp_FillProjectID and fnGetQuery read it, and it is also passed in the lookup
                    ' URLs.
                    Session("giProject_SkipEmployeeControl") = gf_GetSingleSecuritySetting(SecurityModuleID.Project,
                                                                                           14)
                End If
            End If

        Catch Ex As Exception

        End Try
    End Sub

    Protected Sub lnkLinkFile_Click(sender As Object, e As EventArgs) Handles lnkLinkFile.Click
        fp_AttachFile()
    End Sub
    Private Sub fp_AttachFile()
        ' A grid row must be selected. Its JournalID from cell 1 is URL-escaped into the
        ' attachment window's address together with the entry type.
        If grdProjectJournal.SelectedIndex <> -1 Then
            Dim lscript As String = ""
            lscript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(CStr(grdProjectJournal.SelectedItem.Cells(1).Text))
            lscript = lscript & "&Type=" & CStr(FileAttachmentEntryType.ProjectJournal) & "'"
            ' The test reads the page's own ID property, not the journal ID. The window options
            ' come from the session.
            If ID <> "" Then Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "MyWin", lscript & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        End If
    End Sub

    Protected Sub ddViewBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddViewBy.SelectedIndexChanged
        ' Switching views clears the typed ID, swaps between the single ID box and the checkbox
        ' panel, and rebuilds the lookups. The grid is not reloaded until a later refresh.
        txtProjectID.Text = ""
        If ddViewBy.SelectedIndex = 8 Then
            PanList.Visible = True
            txtProjectID.Visible = False
            lstProjID.Visible = False
            txtMultiProjectIDS.Text = ""
            txtMultiProjectIDS.Focus()
        Else
            PanList.Visible = False
            txtProjectID.Visible = True
            lstProjID.Visible = True
            txtProjectID.Focus()
        End If
        fp_FillProjectID()
    End Sub

    Protected Sub chkShowChildProjectNotes_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowChildProjectNotes.CheckedChanged
        fp_refresh()
    End Sub

    Private Sub fp_AttachFileNew()
        ' The key is set by fp_open_reader or by a save. Under VB comparison an empty string also
        ' counts as Nothing, so an empty key asks the user to save first.
        If ViewState("fo_NewlyAddedUpdatedID") <> Nothing Then
            Dim lscript As String = ""
            lscript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(CStr(ViewState("fo_NewlyAddedUpdatedID") & ""))
            lscript = lscript & "&Type=" & CStr(FileAttachmentEntryType.ProjectJournal) & "'"
            If ID <> "" Then Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectCenter_frmProjCenterJournal), "MyWin", lscript & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        Else
            Alert.Show("Please save the note prior to linking files", "", False, "", Me.Page.Title)
            Exit Sub
        End If
    End Sub
    Protected Sub lnkNewLinkFile_Click(sender As Object, e As EventArgs) Handles lnkNewLinkFile.Click
        fp_AttachFileNew()
    End Sub

    Protected Sub txtProjID_TextChanged(sender As Object, e As EventArgs) Handles txtProjID.TextChanged
        txtProjID.Focus()
    End Sub

    '---------------------------------------------------------------------------------
    Private Function fp_EscapeSQL(ByVal value As String) As String
        '---------------------------------------------------------------------------------
        Return (value & "").Replace("'", "''")
    End Function
End Class
