' Shows list pages backed by DataGrids. frmList pages and sorts gridlist, either from a DataTable
' cached in Session("ListTble") or by re-running the SQL text stored in Session("lstsSQL"). Each
' sort direction is kept in Session("TLIST_LastSortOrder") so that repeated clicks alternate.
' LastTen fills two grids with the current employee's most recently updated projects and entries.
' Its source is ExpenseLog or TimeEntry, depending on Session("ReturnURL"). Both classes read the
' shared connection from Session("cnGlobal") and fetch rows through gf_GetDataTable.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb

Partial Public Class frmList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page size applied to gridlist before every rebind. It is also passed to gf_GetDataTable, so
    ''' the grid and the fetch agree on page length.
    ''' </summary>
    Dim PageSize As Int32
    Protected WithEvents gridlist As System.Web.UI.WebControls.DataGrid

    Private Sub gridlist_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)

        Try
            ' for gridlist (JOBLISTING.ASPX)
            If Request.QueryString("txtBx") IsNot Nothing AndAlso ((Request.QueryString("txtBx") = "23") Or (Request.QueryString("txtBx") = "24") Or (Request.QueryString("txtBx") = "25")) Then

                ' For txtBx 23, 24 or 25 the grid pages through the cached Session("ListTble")
                ' table instead of querying again. A bound DataTable shows its DefaultView, so a
                ' sort set by gridlist_SortCommand carries over here.
                gridlist.CurrentPageIndex = e.NewPageIndex
                gridlist.DataSource = Nothing
                gridlist.PageSize = PageSize
                gridlist.DataSource = Session("ListTble")
                gridlist.DataBind()
                ' The pager is shown only when there are at least two pages. For example, 30 rows
                ' at page size 25 give 2 pages, so the pager shows.
                gridlist.PagerStyle.Visible = (gridlist.PageCount >= 2)


            Else
                gridlist.CurrentPageIndex = e.NewPageIndex
                gridlist.DataSource = Nothing
                gridlist.PageSize = PageSize
                ' The other lists re-run Session("lstsSQL"), passing the new page index and
                ' PageSize so the helper receives the page being requested.
                gridlist.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("lstsSQL")), gridlist.CurrentPageIndex, PageSize, Session("MaximumRecords"), True)
                gridlist.DataBind()
                gridlist.PagerStyle.Visible = (gridlist.PageCount >= 2)


            End If
        Catch ex As Exception
            ' Rethrow keeps the original stack trace for the page's error handling.
            Throw

        End Try

    End Sub

    Protected Sub gridlist_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)



    End Sub
    ''' <summary>
    ''' Sorts the cached session table on the clicked column, alternating direction on each click.
    ''' It also saves the resulting expression as the user's FrmList_GRID_SORTFLD setting.
    ''' </summary>
    Private Sub gridlist_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridlist.SortCommand

        Dim tmpView As DataView = New DataView

        'get the datatable from the session of that list
        tmpView = CType(Session("ListTble"), DataTable).DefaultView

        Dim SortExp As String

        ' Only a stored "ASC" flips to descending. A missing value compares as an empty string
        ' under Option Strict Off, so the first click gives "Name ASC" and the next gives "Name
        ' DESC".
        If Session("TLIST_LastSortOrder") = "ASC" Then
            SortExp = e.SortExpression.ToString() & " DESC"
            Session("TLIST_LastSortOrder") = "DESC"
        Else
            SortExp = e.SortExpression.ToString() & " ASC"
            Session("TLIST_LastSortOrder") = "ASC"
        End If

        'preserve the sort field
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FrmList_GRID_SORTFLD", SortExp, True, Session("gs_UserID").ToUpper)

        ' The view is the table's own DefaultView, so this sort stays on the session table for
        ' later page changes.
        tmpView.Sort = SortExp

        'data source it to the datagrid
        gridlist.DataSource = tmpView
        gridlist.DataBind()
        ' Clears any selection, because row positions change after re-sorting.
        gridlist.SelectedIndex = -1
        gridlist.PagerStyle.Visible = (gridlist.PageCount >= 2)


    End Sub
End Class

''' <summary>
''' Page listing the employee's latest projects in one grid and latest expense or time entries in
''' another, each with its own refresh controls.
''' </summary>
Public Class LastTen
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "


    'This member is required by the Web Form Designer
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents gridActivityList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents gridProjectList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdRefresh2 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblActivity As System.Web.UI.WebControls.Label

#End Region


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Shortcut Code "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored ID does not match the current SessionID gets the timeout message.
        ' Response.End then stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        Label1.Text = "Latest " & Session("gs_Project_CusLabels_0") & " List"
        ' Grids are filled only on first load; postbacks keep their contents unless a refresh
        ' control is clicked.
        If Not Page.IsPostBack Then
            fp_RefreshProjects()
            fp_RefreshActivities()
        End If
    End Sub

    Private Sub fp_RefreshProjects()
        'refresh the first part of the table
        Dim lo_DataTable As DataTable = New DataTable
        Dim lo_SQLStr As String

        ' The ReturnURL comparison is case-insensitive through UCase. The expense page reads
        ' ExpenseLog joined to Project, and anything else reads TimeEntry.
        If UCase(Session("ReturnURL")) = "TIMEEXPENSE/EL1.ASPX" Then
            lo_SQLStr = "SELECT ExpenseLog.ProjectID, Max(Project.ProjectName) AS ProjectName "
            lo_SQLStr = lo_SQLStr & "FROM ExpenseLog, Project "
            ' Single quotes in the employee ID are doubled, so a value such as AB'C becomes
            ' 'AB''C' inside the literal.
            lo_SQLStr += "WHERE ((ExpenseLog.ProjectID = Project.ProjectID) AND ((ExpenseLog.EmployeeID)='" & Replace(CStr(Session("ItemID")), "'", "''") & "'))"
            lo_SQLStr += "GROUP BY ExpenseLog.ProjectID "
            ' Grouping per project and ordering by the newest LastUpdated puts the most recently
            ' touched project first. Max() lets a name column appear alongside the GROUP BY.
            lo_SQLStr += "ORDER BY Max(ExpenseLog.LastUpdated) DESC;"
            lblActivity.Text = "Latest " & Session("EC_CustomLabel") & " List:"
        Else
            lo_SQLStr = "SELECT TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS ProjectName "
            lo_SQLStr = lo_SQLStr & "FROM TimeEntry "
            lo_SQLStr += "WHERE (((TimeEntry.EmployeeID)='" & Replace(CStr(Session("ItemID")), "'", "''") & "'))"
            lo_SQLStr += "GROUP BY TimeEntry.ProjectID "
            lo_SQLStr += "ORDER BY Max(TimeEntry.LastUpdated) DESC;"
            lblActivity.Text = "Latest " & Session("Activity_CustomLabel") & " List:"
        End If

        ' Requests page 0 with 50 rows, capped by Session("MaximumRecords").
        lo_DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lo_SQLStr, 0, 50, Session("MaximumRecords"), False)
        ' The grid is hidden both when no table comes back and when the table is empty, so an
        ' empty grid is never shown.
        If Not lo_DataTable Is Nothing Then
            If lo_DataTable.Rows.Count > 0 Then
                gridProjectList.Visible = True
                gridProjectList.DataSource = lo_DataTable
                gridProjectList.DataBind()
            Else
                gridProjectList.Visible = False
            End If
        Else
            gridProjectList.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Both refresh controls reload only the projects grid, which also resets the activity label.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_RefreshProjects()
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_RefreshProjects()
    End Sub

    Private Sub fp_RefreshActivities()
        'refresh the second part of the table
        Dim lo_DataTable As DataTable = New DataTable
        Dim lo_SQLStr As String

        If UCase(Session("ReturnURL")) = "TIMEEXPENSE/EL1.ASPX" Then
            ' Both branches alias their columns as ID and Description, so gridActivityList binds
            ' the same column names whichever table is read.
            lo_SQLStr = "SELECT ExpenseLog.ExpID as ID, Max(ExpenseLog.ELDescription) AS Description "
            lo_SQLStr = lo_SQLStr & "FROM ExpenseLog "
            lo_SQLStr += "WHERE (((ExpenseLog.EmployeeID)='" & Replace(CStr(Session("ItemID")), "'", "''") & "'))"
            lo_SQLStr += "GROUP BY ExpenseLog.ExpID "
            lo_SQLStr += "ORDER BY Max(ExpenseLog.LastUpdated) DESC;"
        Else
            lo_SQLStr = "SELECT TimeEntry.ActivityID as ID, Max(TimeEntry.TEDescription) AS Description "
            lo_SQLStr = lo_SQLStr & "FROM TimeEntry "
            lo_SQLStr += "WHERE (((TimeEntry.EmployeeID)='" & Replace(CStr(Session("ItemID")), "'", "''") & "'))"
            lo_SQLStr += "GROUP BY TimeEntry.ActivityID "
            ' As with projects, the entry with the latest LastUpdated comes first.
            lo_SQLStr += "ORDER BY Max(TimeEntry.LastUpdated) DESC;"
        End If

        lo_DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lo_SQLStr, 0, 50, Session("MaximumRecords"), False)
        If Not lo_DataTable Is Nothing Then

            If lo_DataTable.Rows.Count > 0 Then
                gridActivityList.Visible = True
                gridActivityList.DataSource = lo_DataTable
                gridActivityList.DataBind()
            Else
                gridActivityList.Visible = False
            End If
        Else
            gridActivityList.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Both second-panel refresh controls reload only the activity grid and leave lblActivity
    ''' unchanged.
    ''' </summary>
    Private Sub lnkRefresh2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh2.Click
        fp_RefreshActivities()
    End Sub

    Private Sub cmdRefresh2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh2.Click
        fp_RefreshActivities()
    End Sub
#End Region


End Class
