' Serves the project center list page: each request first checks the session identity, the product
' flavor and project center permission, and writes a message and ends the response when any check
' fails. A first load then reads to-do, project and project center security, fills the row-count
' dropdown, manager filter, to-do, message and project grids, and applies custom column labels and
' project settings. Security is read before the grids because the to-do grid is bound only when
' the ViewState flag set by fp_GetToDOSecurity is true. A postback skips all of that and only
' calls fp_EfficiencyGridProjects.
Imports System.Data
Imports System.Data.SqlClient
Imports TimeLock2015

Partial Public Class ProjectCenter_frmProjectCenterListView
  Inherits BasePage

  Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
  Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
  Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton
  Protected WithEvents txtSelectEmp As Global.System.Web.UI.WebControls.TextBox
  Protected WithEvents imgbtn_filtermanagers As Global.System.Web.UI.WebControls.ImageButton
  Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
  Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
  Protected WithEvents test As Global.System.Web.UI.WebControls.RadioButtonList
  Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
  Protected WithEvents chkShowActive As Global.System.Web.UI.WebControls.CheckBox
  Protected WithEvents PanEmp As Global.System.Web.UI.WebControls.Panel
  Protected WithEvents gridEmployee As Global.System.Web.UI.WebControls.DataGrid
  Protected WithEvents Table2 As Global.System.Web.UI.WebControls.Table
  Protected WithEvents lbl_earnedvalue As Global.System.Web.UI.WebControls.Label
  Protected WithEvents cht_EVGridProjects As Global.System.Web.UI.DataVisualization.Charting.Chart
  Protected WithEvents view_message As Global.System.Web.UI.WebControls.Label
  Protected WithEvents gridMessage As Global.System.Web.UI.WebControls.DataGrid
  Protected WithEvents lblmsgCount As Global.System.Web.UI.WebControls.Label
  Protected WithEvents lblReminderContent As Global.System.Web.UI.WebControls.Label
  Protected WithEvents gridToDoLists As Global.System.Web.UI.WebControls.DataGrid
  Protected WithEvents lbldolistCount As Global.System.Web.UI.WebControls.Label
  Protected WithEvents CountHiddenField As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents Hidden3 As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hidSelectedRow As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnAllocateGrid As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnMore As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdn_messages As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdn_reminders As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdn_todolist As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnoptions As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnScrollPos As Global.System.Web.UI.WebControls.HiddenField
  Protected WithEvents hdnAccordionNodeState As Global.System.Web.UI.WebControls.HiddenField

  ''' <summary>
  ''' Dim fields belong to one page instance, which lasts a single request, so values that must
  ''' survive a postback are kept in Session or ViewState instead. fdt receives the rows fetched for
  ''' a requested page number before they go to fp_RefreshGrid.
  ''' </summary>
  Dim fdt As New DataTable
  Dim fs_MaxRecords As Integer

  'pass value change 18 oct 2010
  Dim f_dtProject As New DataTable
  Dim da_Dest As OleDbDataAdapter
  Dim fs_HierarchyData As String = String.Empty
  Dim fs_ChildNodes As New ArrayList
  Dim fdt_ProjectFlags As New DataTable
  Dim ls_Checked As Boolean
  Dim fds_EmpMgr As New DataSet
  Dim fdt_TodoListDt As New DataTable
#Region "REGION:  Page LOad and Page Initializations   *-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*"

#Region " WebForm Designer Generated Code "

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

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Put user code to initialize the page here
    If Session("ID") <> Session.SessionID Then
      Me.MaintainScrollPositionOnPostBack = False 'to return to scroll position to the top of the page
      mdlGProc.gp_DisplaySessionTimeOutMessage("")
      Response.Write(mdlGProc.gs_SessionExpireMessage)
      Response.End()
    End If
    ' Blocks the page only when Session holds no mode and the licensed flavor is Basic. Either
    ' condition alone lets the request through.
    If Session("Mode") = "" And TimeLockRegLic.gs_ProdFlavorFullName = "Basic" Then
      Me.MaintainScrollPositionOnPostBack = False 'to return to scroll position to the top of the page
      Response.Write(mdlGProc.gs_ProdFlavorPermissionMessage)
      Response.End()
    End If
    If Session("MainSecurity_ProjectCenter") = False Then
      Me.MaintainScrollPositionOnPostBack = False 'to return to scroll position to the top of the page
      Response.Write(mdlGProc.gs_SecurityPermissionMessage)
      Response.End()
    End If
    ' Any one of the three reminder flags being False replaces the reminder area with a notice.
    ' When all three allow access, the label text is left as it was.
    If Session("MainSecurity_Reminder") = False Or Session("giReminder_AllowRead") = False Or Session("AllowReminders_EmpVen") = False Then
      lblReminderContent.Text = "<br><br><center><b>You do not have permission to view reminders</b></center>"
    End If
    ' Unlike the reminder label, the message notice is explicitly hidden when read access is
    ' granted, so its visibility is set on every request.
    If Session("MainSecurity_Message") = False Or Session("giMS_AllowRead") = False Then
      view_message.Visible = True
      view_message.Text = "<br><br><center><b>You do not have permission to view messages</b></center>"
    Else
      view_message.Visible = False
    End If

    ' Runs on first loads and postbacks alike, before the branch.
    mdlWebUI.gp_AddGlobalClientVar(Page)
    If Page.IsPostBack = False Then
      '---Populate dropdown with number of rows----
      mdlWebUI.gp_FillNumofGridRowsDropdown(ddRows)

      Session("bindchart") = Nothing
      Session("comp_table") = "Profit"
      Session("comp_tablech") = "Profit"

      fdt_ProjectFlags = Nothing
      Session("lnk_assign") = True

      fp_GetToDOSecurity()
      fp_getCountfor_message_todolist()
      fp_GetProjectSecurity(Session("gs_UserID").ToString)
      fp_GetprojectCenterSecurity(Session("gs_UserID").ToString)
      fp_ControlAttributes()

      fp_populateManagerfilter()

      ' This depends on fp_GetToDOSecurity having run above in this branch. The flag lives in
      ' ViewState, so it stays available on later postbacks.
      If Me.ViewState("giToDo_AllowRead") = True Then
        fp_getDetailsInGrid()
      End If
      ' The message grid is bound with a newest-first sort clause whatever the to-do permission
      ' is.
      fp_BindGrid(0, 15, " ORDER BY MessageDate DESC;")

      fp_ImplementProjectSecurity()


      'Populate Project grid

      Session("projectcenterlist_LastSortOrder") = "ASC"

      ' Appending an empty string turns a missing Session value into "", so the headers change
      ' only when a custom label exists. For example, with label "Job", column 2 reads "Job ID".
      If Session("gs_Project_CusLabels_0") & "" <> "" Then
        Me.gridProject.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        Me.gridProject.Columns(4).HeaderText = Session("Client_CustomLabel")
      End If

      fp_GetProjectSettings()


      ' A non-empty CurrentPageNo restores that page using the query text held in
      ' Session("pfs_sSQL"), the row count chosen in ddRows and the stored maximum. Otherwise the
      ' grid is filled from its current page index.
      If Request.Params("CurrentPageNo") <> "" Then
        fdt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), Request.Params("CurrentPageNo"), ddRows.SelectedValue, Session("MaximumRecords"), False)
        fp_RefreshGrid(fdt, False, Request.Params("CurrentPageNo"), False)
      Else
        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
      End If

      mdlGProc.gp_MessageAlert(5, Page, False)

    Else
      'Code to recalculate Earned Value Graph if chackboxes are selected or deslected

      fp_EfficiencyGridProjects()
    End If

  End Sub
#End Region


#Region "get Security"
  Private Sub fp_GetToDOSecurity()


    Me.ViewState("giToDo_AllowRead") = mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ToDoTasks, 0)
    Me.ViewState("giToDo_AllowRUDForAllEmpData") = mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ToDoTasks, 4)

  End Sub


#End Region

End Class
