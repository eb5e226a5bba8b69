Imports System.Data
Imports System.Data.OleDB
Imports System.Threading
''' <summary>
''' Page that edits one group of items at a time for the view named by the VWBY query-string value
''' (Client, Employee, Vendor, Project, Activity or Expense). Each request, Page_Load resets the
''' page fields for that view, and the grids show which items the group holds and which it does not.
''' Its fields are rebuilt on every request because ASP.NET makes a new page instance for each one;
''' only controls and Session values carry state between postbacks.
''' </summary>
Public Class GroupingMain
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Last table loaded by BindCombo, which holds the group list for the current view; the same
    ''' object is also stored in Session("ProjGroupData").
    ''' </summary>
    Private f_dt As DataTable = New DataTable
    ''' <summary>
    ''' Rows behind gridAssignedItems, with the five text columns Col1..Col5 added in
    ''' InitializeComponent; fp_GetDetails clears it and refills it from fs_groupedSQL.
    ''' </summary>
    Private f_dTableGrouped As DataTable = New DataTable
    ''' <summary>
    ''' Rows behind gridAvailableItems, with the same Col1..Col5 layout; fp_GetDetails clears it and
    ''' refills it from fs_ungroupedSQL.
    ''' </summary>
    Private f_dTableUnGrouped As DataTable = New DataTable
    Public fs_LastID As String = String.Empty
    ''' <summary>
    ''' Query for the items linked to the current group, rebuilt by fp_CheckPageTitle from the table
    ''' and column names and the current txtGrpID text.
    ''' </summary>
    Private fs_groupedSQL As String = String.Empty
    ''' <summary>
    ''' Query for the items not linked to the current group, with optional search, active-only and
    ''' Employee/Vendor filters appended by fp_CheckPageTitle.
    ''' </summary>
    Private fs_ungroupedSQL As String = String.Empty
    ''' <summary>
    ''' Name of the GUID key column in the detail table; cmdAdd and cmdAddAll fill it with
    ''' Guid.NewGuid for each new link row.
    ''' </summary>
    Private fs_guidID As String = String.Empty
    Private fi_cmdCancel As Integer
    ''' <summary>
    ''' fs_DetailTable links groups to items, fs_Table holds the items, fs_ID is the item key column
    ''' and fs_GID is the group key column; fp_ChangeColumnHeaders sets all four per view, and they
    ''' stay empty for an unknown view.
    ''' </summary>
    Private fs_DetailTable As String = String.Empty
    Private fs_Table As String = String.Empty
    Private fs_ID As String = String.Empty
    Private fs_GID As String = String.Empty
    ''' <summary>
    ''' Item columns read into grid columns Col1..Col5; cmdRemove filters the detail table on
    ''' fs_field1, so in every view fs_field1 is set to the same column name as fs_ID.
    ''' </summary>
    Private fs_field1 As String = String.Empty
    Private fs_field2 As String = String.Empty
    Private fs_field3 As String = String.Empty
    Private fs_field4 As String = String.Empty
    Private fs_field5 As String = String.Empty
    Private fs_Header1 As String = String.Empty
    Private fs_Header2 As String = String.Empty
    Private fs_Header3 As String = String.Empty
    Private fs_Header4 As String = String.Empty
    Private fs_Header5 As String = String.Empty
    ''' <summary>
    ''' Table holding the group rows themselves, which fp_SetGroupStatus reads and lnkDelete_Click
    ''' deletes from.
    ''' </summary>
    Private fs_GrpTbl As String = String.Empty
    Private fs_Desc As String = String.Empty
    ''' <summary>
    ''' Adapter and command builder shared by cmdAdd, cmdAddAll and cmdRemove; each handler creates
    ''' new ones before use.
    ''' </summary>
    Dim f_dAdapter As OleDbDataAdapter
    Dim f_cmdBldr As OleDbCommandBuilder

    ''' <summary>
    ''' Report path opened by lnkPrint_Click, set per view in fp_ChangeColumnHeaders.
    ''' </summary>
    Private fs_ReportName As String = String.Empty

    ''' <summary>
    ''' Default views of the two grid tables, saved by fp_GetDetails so the Sorting handlers can set
    ''' a sort order and rebind.
    ''' </summary>
    Private f_DV As DataView
    Private f_DV1 As DataView

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        f_dTableGrouped.Columns.Add("Col1")
        f_dTableGrouped.Columns.Add("Col2")
        f_dTableGrouped.Columns.Add("Col3")
        f_dTableGrouped.Columns.Add("Col4")
        f_dTableGrouped.Columns.Add("Col5")


        gridAssignedItems.DataSource = f_dTableGrouped 'Assigned


        f_dTableUnGrouped.Columns.Add("Col1")
        f_dTableUnGrouped.Columns.Add("Col2")
        f_dTableUnGrouped.Columns.Add("Col3")
        f_dTableUnGrouped.Columns.Add("Col4")
        f_dTableUnGrouped.Columns.Add("Col5")

        'gridAvailableItems

        gridAvailableItems.DataSource = f_dTableUnGrouped 'Available


    End Sub

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs before Page_Load on every request, so both grid tables have their five columns before
    ''' fp_GetDetails adds rows to them.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Order matters: the session check and fp_CheckPageTitle come first because every later step
    ''' reads the table names and SQL strings that fp_CheckPageTitle sets, and the security flags
    ''' must be computed before the controls are enabled or disabled.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When Session("ID") does not match the current session ID, the timeout message is written
        ' and Response.End stops the rest of the request.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' On a postback, txtGrpID already holds the posted value at this point, so the SQL built
        ' here reflects the group the user just typed or picked.
        fp_CheckPageTitle()

        ' lstGpID's onclick sets Hidden2 to 1 and opens the full list, so focus returning to
        ' txtGrpID after a pick posts back as a txtGrpID change.
        txtGrpID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtGrpID','');")

        ' Handoff of a group held in session: its ID, name and in-active flag are copied into the
        ' form, then txtGrpID_TextChanged clears the flag so this block runs only once.
        If Session("New GrpCreated") = "True" Then
            txtGrpID.Text = Session("CGID").ToString
            txtGrpName.Text = Session("CGNAME").ToString
            chkInActive.Checked = CBool(Session("CGIsInActive"))

            ' Rebuilt because the SQL from the earlier call used the text that txtGrpID had before
            ' the session values were copied in.
            fp_CheckPageTitle()
            ' Passing Nothing as sender skips the name lookup inside the handler, so the name from
            ' Session("CGNAME") stays in place.
            txtGrpID_TextChanged(Nothing, Nothing)
            fp_GetInfo()
        End If

        ' fp_getUserSecurity sets all five Groups_Allow flags to True and then clears some of
        ' them; fp_ImlementSecurities applies the flags and ends the response when read access is
        ' denied.
        Call fp_getUserSecurity(Session("gs_UserID"))
        Call fp_ImlementSecurities()

        ' First load only: clears the navigation keys, loads the group list into session, blanks
        ' the form and sets up the client-side link behaviour.
        If Page.IsPostBack = False Then
            Session("FrmGroups") = Nothing
            Session("ParentPageGroups") = Nothing
            fp_GetInfo()

            Session("Grps_LastSortOrder") = "ASC"
            fp_NewGroups()

            fp_setControlAttributes()
            fp_CheckPageTitle()

        End If 'If Page.IsPostBack = False Then

        ' Removes the pop-up for a new group from lnkNew for users without add rights; UCase makes
        ' the SUPERVISOR exemption case-insensitive.
        If Session("Groups_AllowAddNew") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            lnkNew.Attributes.Remove("onclick")
        End If
    End Sub
    ''' <summary>
    ''' Reads the IsInActive value of the group whose ID is in txtGrpID and sets the checkbox from
    ''' it, so a stored -1 shows as checked and 0 as unchecked; any error is swallowed and the
    ''' checkbox keeps its value.
    ''' </summary>
    Private Sub fp_SetGroupStatus()
        Dim lsSQL As String
        Dim lsStat As Short
        Try
            ' Quotes in the ID are doubled for the SQL literal, for example O'B becomes 'O''B'.
            lsSQL = "SELECT " & fs_GrpTbl & ".IsInActive FROM " & fs_GrpTbl _
            & " WHERE " & fs_GrpTbl & "." & fs_GID & "='" & txtGrpID.Text.Trim().Replace("'", "''") & "';"
            lsStat = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
            chkInActive.Checked = CBool(lsStat)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds fs_groupedSQL and fs_ungroupedSQL for the current view and group after
    ''' fp_ChangeColumnHeaders has set the table and column names they use. SearchMode is True only
    ''' from cmdFind. Errors are swallowed, leaving the strings as far as they were built.
    ''' </summary>
    Sub fp_CheckPageTitle(Optional ByVal SearchMode As Boolean = False)
        Try
            ' Default length for the group name; the Activity branch of fp_ChangeColumnHeaders,
            ' called next, raises it to 50.
            txtGrpName.MaxLength = 35
            fp_ChangeColumnHeaders(Request.QueryString("VWBY"))

            ' For Client and group G1 this produces: SELECT ClientGroupDetail.CGID, Client.* FROM
            ' Client LEFT JOIN ClientGroupDetail ON Client.ClientID = ClientGroupDetail.ClientID
            ' WHERE (((ClientGroupDetail.CGID) = 'G1')) ORDER BY Client.ClientID; the WHERE on the
            ' detail column keeps only the items linked to G1.
            fs_groupedSQL = "SELECT " & "" & fs_DetailTable & "." & Me.fs_GID & ", " & "" & fs_Table & ".*"
            fs_groupedSQL &= " FROM " & "" & fs_Table & " LEFT JOIN " & "" & fs_DetailTable
            fs_groupedSQL &= " ON " & "" & fs_Table & "." & "" & fs_ID & " = " & "" & fs_DetailTable & "." & "" & fs_ID _
                            & " WHERE (((" & "" & fs_DetailTable & "." & "" & Me.fs_GID & ") = '" & txtGrpID.Text.Trim().Replace("'", "''") & "'))" _
                            & " ORDER BY " & "" & fs_Table & "." & "" & fs_ID & ";"

            ' Items whose ID is not among the IDs linked to the group; the closing parentheses end
            ' both the subquery and the NOT IN, so later AND clauses filter the outer item table.
            fs_ungroupedSQL = "SELECT " & "" & fs_Table & ".*"
            fs_ungroupedSQL &= " FROM " & "" & fs_Table _
                             & " WHERE " & "" & fs_Table & "." & "" & fs_ID & " NOT IN" _
                            & "(SELECT " & "" & fs_Table & "." & "" & fs_ID
            fs_ungroupedSQL &= " FROM " & "" & fs_Table & " INNER JOIN " & "" & fs_DetailTable _
                            & " ON " & "" & fs_Table & "." & "" & fs_ID & "= " & "" & fs_DetailTable & "." & "" & fs_ID _
                            & " WHERE (((" & "" & fs_DetailTable & "." & "" & Me.fs_GID & ")='" & txtGrpID.Text.Trim().Replace("'", "''") & "')))"
            ' The search filter matches the text anywhere in the item ID, for example find text 10
            ' matches A100 and 1050.
            If SearchMode = True Then
                If txtFind.Text <> "" Then
                    fs_ungroupedSQL = fs_ungroupedSQL.Trim() & " AND (" & fs_Table & "." & fs_ID & " Like '%" & Me.txtFind.Text.Trim.Replace("'", "''") & "%')"
                End If
            End If 'If SearchMode = True Then
            ' With chkShowActive checked, only active items are offered, with each table's own
            ' active test; other table names get no filter.
            If chkShowActive.Checked Then
                Select Case fs_Table
                    Case "Activity"
                        fs_ungroupedSQL += " AND Activity.IsInactive<>-1"
                    Case "Expense"
                        fs_ungroupedSQL += " AND Expense.IsInactive<>-1"
                    Case "Employee"
                        fs_ungroupedSQL += " AND Employee.Status='Active'"
                    Case "Project"
                        fs_ungroupedSQL += " AND (Project.ProjectStatus='Active' OR Project.ProjectStatus='Main')"
                    Case "Client"
                        fs_ungroupedSQL += " AND Client.Status='Active'"
                End Select
            End If 'If chkShowActive.Checked = True Then
            ' Employee and Vendor views share the Employee table, and IsSub separates them: the
            ' Employee view excludes IsSub -1 and the Vendor view keeps only those rows. Other
            ' views end without a semicolon. Unlike fp_ChangeColumnHeaders, this comparison
            ' ignores case.
            Select Case Request.QueryString("VWBY").ToUpper
                Case "EMPLOYEE"
                    If Request.QueryString("VWBY").ToUpper = "EMPLOYEE" Then
                        fs_ungroupedSQL += " AND (Employee.IsSub <>-1);"
                    Else
                        fs_ungroupedSQL += ";"
                    End If
                Case "VENDOR"
                    If Request.QueryString("VWBY").ToUpper = "VENDOR" Then
                        fs_ungroupedSQL += " AND (Employee.IsSub = -1);"
                    Else
                        fs_ungroupedSQL += ";"
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets everything that differs between views: the lookup script, report path, title, table and
    ''' column names, and the header text of grid columns 2 to 6. The match is case-sensitive, so a
    ''' VWBY value of client sets nothing and leaves every name empty. gridAssignedItems_DataBound
    ''' calls this again after each bind of the assigned grid.
    ''' </summary>
    Private Sub fp_ChangeColumnHeaders(ByVal pViewBy As String)
        Select Case pViewBy
            Case "Client"
                ' Opens the full group list into divFullList with txtGrpID as the target, and sets
                ' Hidden2 to 1 so the onfocus handler from Page_Load posts back once the pick
                ' returns focus.
                lstGpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=10&ReqObj=0&flts=True&showInactive=true','divFullList','txtGrpID',true);" _
                        & "document.getElementById('Hidden2').value=1;")

                fs_ReportName = "\Client\Client Groups.rpt"
                Page.Title = Session("Client_CustomLabel") & " Groups"
                lblTitle.Text = Session("Client_CustomLabel") & " Group"

                fs_guidID = "CGDetailID"

                fs_DetailTable = "ClientGroupDetail"
                fs_Table = "Client"
                fs_GrpTbl = "ClientGroup"
                fs_ID = "ClientID"


                ' fp_GetDetails copies fs_ID and fields 2 to 5 into Col1..Col5, which grid columns
                ' 2 to 6 display, so each header here must match the field in the same position.
                fs_field1 = "ClientID"
                fs_field2 = "ClientCompany"
                fs_field3 = "ClientLName"
                fs_field4 = "ClientFName"
                fs_field5 = "ClientMI"
                ' Grid columns 2 to 6 show Col1..Col5; column 0 holds the row checkbox, and cmdAdd
                ' and cmdRemove read the item ID from column 2.
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"

                gridAssignedItems.Columns(3).HeaderText = "Company"
                gridAvailableItems.Columns(3).HeaderText = "Company"

                gridAssignedItems.Columns(4).HeaderText = "Last"
                gridAvailableItems.Columns(4).HeaderText = "Last"
                gridAssignedItems.Columns(5).HeaderText = "First"
                gridAvailableItems.Columns(5).HeaderText = "First"
                gridAssignedItems.Columns(6).HeaderText = "MI"
                gridAvailableItems.Columns(6).HeaderText = "MI"
                fs_GID = "CGID"
                fs_Desc = "CGName"
            ' The Employee and Vendor views use the same tables; the group rows are told apart by
            ' IsVendorGroup and the items by IsSub.
            Case "Employee"
                lstGpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=6&ReqObj=0&flts=True&showInactive=true','divFullList','txtGrpID',true);" _
                       & "document.getElementById('Hidden2').value=1;")
                fs_ReportName = "\Employee\Employee Master File By Groups.rpt"
                Page.Title = Session("gs_Employee_CusLabels_0") & " Groups"
                lblTitle.Text = Session("gs_Employee_CusLabels_0") & " Group"

                fs_guidID = "EGDetailID"

                fs_DetailTable = "EmployeeGroupDetail"
                fs_Table = "Employee"
                fs_GrpTbl = "EmployeeGroup"
                fs_ID = "EmployeeID"
                fs_field1 = "EmployeeID"
                fs_field2 = "EmpLName"
                fs_field3 = "EmpFName"
                fs_field4 = "EmpMI"
                fs_field5 = "EmpTitle"
                fs_GID = "EGID"
                fs_Desc = "EGName"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Last"
                gridAvailableItems.Columns(3).HeaderText = "Last"
                gridAssignedItems.Columns(4).HeaderText = "First"
                gridAvailableItems.Columns(4).HeaderText = "First"
                gridAssignedItems.Columns(5).HeaderText = "MI"
                gridAvailableItems.Columns(5).HeaderText = "MI"
                gridAssignedItems.Columns(6).HeaderText = "Title"
                gridAvailableItems.Columns(6).HeaderText = "Title"

            Case "Vendor"
                lstGpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=26&ReqObj=0&flts=True&showInactive=true','divFullList','txtGrpID',true);" _
                      & "document.getElementById('Hidden2').value=1;")

                fs_ReportName = "\Employee\Employee Master File By Groups.rpt"
                Page.Title = Session("VNDRCustonLabel") & " Groups"
                lblTitle.Text = Session("VNDRCustonLabel") & " Group"

                fs_guidID = "EGDetailID"

                fs_DetailTable = "EmployeeGroupDetail"
                fs_Table = "Employee"
                fs_GrpTbl = "EmployeeGroup"
                fs_ID = "EmployeeID"
                fs_field1 = "EmployeeID"
                fs_field2 = "EmpCompany"
                fs_field3 = "EmpLName"
                fs_field4 = "EmpFName"
                fs_field5 = "EmpMI"
                fs_GID = "EGID"
                fs_Desc = "EGName"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Company"
                gridAvailableItems.Columns(3).HeaderText = "Company"
                gridAssignedItems.Columns(4).HeaderText = "Last"
                gridAvailableItems.Columns(4).HeaderText = "Last"
                gridAssignedItems.Columns(5).HeaderText = "First"
                gridAvailableItems.Columns(5).HeaderText = "First"
                gridAssignedItems.Columns(6).HeaderText = "MI"
                gridAvailableItems.Columns(6).HeaderText = "MI"

            Case "Project"
                lstGpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=9&ReqObj=0&flts=True&showInactive=true','divFullList','txtGrpID',true);" _
                  & "document.getElementById('Hidden2').value=1;")
                fs_ReportName = "\Project\Project Master File By Group.rpt"
                Page.Title = Session("gs_Project_CusLabels_0") & " Groups"
                lblTitle.Text = Session("gs_Project_CusLabels_0") & " Group"



                fs_guidID = "PGDetailID"

                fs_DetailTable = "ProjectGroupDetail"
                fs_Table = "Project"
                fs_GrpTbl = "ProjectGroup"
                fs_ID = "ProjectID"
                fs_field1 = "ProjectID"
                ' The fields are assigned out of order, but by number they give Name, Manager
                ' (EmployeeID), Client (ClientID) and Contact (CliConID), matching the headers
                ' below.
                fs_field4 = "ClientID"
                fs_field2 = "ProjectName"
                fs_field5 = "CliConID"
                fs_field3 = "EmployeeID"


                fs_GID = "PGID"
                fs_Desc = "PGName"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Name"
                gridAvailableItems.Columns(3).HeaderText = "Name"
                gridAssignedItems.Columns(4).HeaderText = "Manager"
                gridAvailableItems.Columns(4).HeaderText = "Manager"
                gridAssignedItems.Columns(5).HeaderText = "Client"
                gridAvailableItems.Columns(5).HeaderText = "Client"
                gridAssignedItems.Columns(6).HeaderText = "Contact"
                gridAvailableItems.Columns(6).HeaderText = "Contact"
            Case "Activity"
                lstGpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=7&ReqObj=0&flts=True&showInactive=true','divFullList','txtGrpID',true);" _
                   & "document.getElementById('Hidden2').value=1;")
                fs_ReportName = "\Activity\Activity Code Groups.rpt"
                ' Activity group names may be up to 50 characters instead of the 35 set in
                ' fp_CheckPageTitle.
                txtGrpName.MaxLength = 50
                Page.Title = Session("Activity_CustomLabel") & " Groups"
                lblTitle.Text = Session("Activity_CustomLabel") & " Group"

                fs_guidID = "AGDetailID"

                fs_DetailTable = "ActivityGroupDetail"
                fs_Table = "Activity"
                fs_GrpTbl = "ActivityGroup"
                fs_ID = "ActivityID"
                fs_field1 = "ActivityID"
                fs_field2 = "ActivityDescription"
                fs_field3 = "AC_CostRate"
                fs_field4 = "AC_BillRate"
                fs_field5 = "ActivityBillable"
                fs_GID = "AGID"
                fs_Desc = "AGDesc"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Description"
                gridAvailableItems.Columns(3).HeaderText = "Description"
                gridAssignedItems.Columns(4).HeaderText = "Cost Rate"
                gridAvailableItems.Columns(4).HeaderText = "Cost Rate"
                gridAssignedItems.Columns(5).HeaderText = "Bill Rate"
                gridAvailableItems.Columns(5).HeaderText = "Bill Rate"
                gridAssignedItems.Columns(6).HeaderText = "Billable"
                gridAvailableItems.Columns(6).HeaderText = "Billable"

                ' The Billable column is hidden for Activity and, below, for Expense; nothing in
                ' this class sets it visible again.
                gridAssignedItems.Columns(6).Visible = False
                gridAvailableItems.Columns(6).Visible = False

            Case "Expense"
                lstGpID.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=8&ReqObj=0&flts=True&showInactive=true','divFullList','txtGrpID',true);" _
                     & "document.getElementById('Hidden2').value=1;")
                fs_ReportName = "\Expense\Expense Code Groups.rpt"
                Page.Title = Session("EC_CustomLabel") & " Groups"
                lblTitle.Text = Session("EC_CustomLabel") & " Group"

                fs_guidID = "XGDetailID"

                fs_DetailTable = "ExpenseGroupDetail"
                fs_Table = "Expense"
                fs_GrpTbl = "ExpenseGroup"
                fs_ID = "ExpID"
                fs_field1 = "ExpID"
                fs_field2 = "ExpDescription"
                fs_field3 = "ExpCost"
                fs_field4 = "ExpMarkup"
                fs_field5 = "ExpBillable"

                fs_GID = "XGID"
                fs_Desc = "XGName"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Description"
                gridAvailableItems.Columns(3).HeaderText = "Description"
                gridAssignedItems.Columns(4).HeaderText = "Cost"
                gridAvailableItems.Columns(4).HeaderText = "Cost"
                gridAssignedItems.Columns(5).HeaderText = "Markup"
                gridAvailableItems.Columns(5).HeaderText = "Markup"
                gridAssignedItems.Columns(6).HeaderText = "Billable"
                gridAvailableItems.Columns(6).HeaderText = "Billable"
                gridAssignedItems.Columns(6).Visible = False
                gridAvailableItems.Columns(6).Visible = False


        End Select
    End Sub
    ''' <summary>
    ''' Builds the group-list query for the view into Session("GSQLQ") and loads it through
    ''' BindCombo into Session("ProjGroupData"), which the client-side GetItems lookup and
    ''' txtGrpID_TextChanged read. Its ID column joins ID, name and in-active flag with " |. ", for
    ''' example G1 |. West |. -1.
    ''' </summary>
    Sub fp_GetInfo()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"

                    ' The SQL provider joins text with + and coalesces a null name to an empty
                    ' string, with the flag written as '-1' or '0'; the other branch joins with &
                    ' and writes IsInActive as stored.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT " & _
                                " CGID + ' |. ' + coalesce(CGNAME,'') + ' |. ' + (CASE WHEN " & _
                                "ClientGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, " & _
                                "CGNAME AS NAME " & _
                                "from ClientGroup;"
                    Else
                        Session("GSQLQ") = "SELECT " & _
                                " CGID & "" |. ""  & CGNAME & "" |. ""  & IsInActive AS ID, " & _
                                "CGNAME AS NAME " & _
                                "from ClientGroup;"
                    End If


                    BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    ' Path of the group page for this view; Page_Load clears the key on first
                    ' load, before this call sets it again.
                    Session("ParentPageGroups") = "Client/ClientGroup.aspx"

                Case "Employee"

                    ' Employee and Vendor groups share EmployeeGroup; IsVendorGroup 0 selects
                    ' employee groups and -1 selects vendor groups.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT " & _
                                " EGID + ' |. ' + coalesce(EGNAME,'') + ' |. ' + (CASE WHEN " & _
                                "EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGNAME AS NAME " & _
                                "from EmployeeGroup where IsVendorGroup=0;"
                    Else
                        Session("GSQLQ") = "SELECT " & _
                                " EGID & "" |. ""  & EGNAME& "" |. ""  & IsInActive AS ID, EGNAME AS NAME " & _
                                "from EmployeeGroup where IsVendorGroup=0;"
                    End If

                    BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    Session("ParentPageGroups") = "Employee/EmployeeGroup.aspx"

                Case "Vendor"

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT " & _
                                " EGID + ' |. ' + coalesce(EGNAME,'') + ' |. ' + (CASE WHEN " & _
                                "EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGNAME AS NAME " & _
                                "from EmployeeGroup where IsVendorGroup=-1;"
                    Else
                        Session("GSQLQ") = "SELECT " & _
                                " EGID & "" |. ""  & EGNAME& "" |. ""  & IsInActive AS ID, EGNAME AS NAME " & _
                                "from EmployeeGroup where IsVendorGroup=-1;"
                    End If

                    BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    Session("ParentPageGroups") = "Vendor/VendorGroup.aspx"

                Case "Project"

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT " & _
                                " PGID + ' |. ' + coalesce(PGNAME,'') + ' |. ' + (CASE WHEN " & _
                                "ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME " & _
                                "from ProjectGroup ;"
                    Else
                        Session("GSQLQ") = "SELECT " & _
                                  " PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME " & _
                                "from ProjectGroup ;"
                    End If

                    BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    Session("ParentPageGroups") = "Project/ProjectGroup.aspx"

                Case "Activity"

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT AGID  + ' |. ' +  " & _
                                "coalesce(AGDESC,'') + ' |. ' + (CASE WHEN " & _
                                "ActivityGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID,AGDESC AS NAME from ActivityGroup;"
                    Else
                        Session("GSQLQ") = "SELECT " & _
                                " AGID & "" |. ""  & AGDESC & "" |. ""  & IsInActive AS ID,AGDESC AS NAME from ActivityGroup;"
                    End If

                    BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    Session("ParentPageGroups") = "Activity/ActivityGroup.aspx"

                Case "Expense"

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT " & _
                                " XGID  + ' |. ' +  coalesce(XGNAME,'')  + ' |. ' +  (CASE WHEN " & _
                                "ExpenseGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, " & _
                                "XGNAME AS NAME from ExpenseGroup;"
                    Else
                        Session("GSQLQ") = "SELECT " & _
                               " XGID & "" |. ""  & XGNAME& "" |. ""  & IsInActive AS ID, " & _
                               "XGNAME AS NAME from ExpenseGroup;"
                    End If

                    BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    Session("ParentPageGroups") = "ExpenseGroup.aspx"

            End Select

        Catch ex As Exception

        End Try

    End Sub
    Private Sub fp_SetBrowserCompatabilitySettings()
    End Sub
    ''' <summary>
    ''' Runs on first load only: it sets the help link per view, the pop-up for new groups, the
    ''' delete confirmation and the client-side input filters on the ID and name boxes.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        Select Case Request.QueryString("VWBY")
            Case "Client"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/client_group.htm',false);")
            Case "Employee"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_group.htm',false);")
            Case "Vendor"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/vendor_group.htm ',false);")
            Case "Project"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_group.htm',false);")
            Case "Activity"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/activity_group.htm',false);")
            Case "Expense"
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/expense_group.htm',false);")
        End Select

        ' VWBY is URL-encoded for the query string and then JavaScript-encoded so that it can sit
        ' inside the single-quoted script literal.
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Groups.aspx?VWBY=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(Request.QueryString("VWBY"))) & "','Groups','status=0,top=300,left=200,toolbar=0,height=230,scrollbars=0,resizable=0, width=520');Nwnd.focus();return false;")

        Dim sPrevious As String = ""
        ' Without delete rights, and for any user but SUPERVISOR, the delete link is disabled;
        ' otherwise it asks for confirmation using the view's label, for example a label of Team
        ' gives "Are you sure you want to delete the selected Team Group ?".
        If (Session("Groups_AllowDelete") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR") Then
            lnkDelete.Enabled = False
            lnkDelete.Attributes.Remove("onclick")
        Else
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    sPrevious = Session("Client_CustomLabel") & " Group"
                Case "Employee"
                    sPrevious = Session("gs_Employee_CusLabels_0") & " Group"
                Case "Vendor"
                    sPrevious = Session("VNDRCustonLabel") & " Group"
                Case "Project"
                    sPrevious = Session("gs_Project_CusLabels_0") & " Group"
                Case "Activity"
                    sPrevious = Session("Activity_CustomLabel") & " Group"
                Case "Expense"
                    sPrevious = Session("EC_CustomLabel") & " Group"
            End Select

            lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected " & _
                                     sPrevious & " ?');")
        End If

        ' CleanString and AlphaNumericOnly are client-side functions that run as the user leaves
        ' or types in the boxes.
        txtGrpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtGrpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtGrpName.Attributes.Add("onblur", "javascript:CleanString(this)")

    End Sub
    ''' <summary>
    ''' Applies the Groups_Allow flags to the controls. No read access ends the response at once.
    ''' The update block runs last, so it decides lnkSave's final state: enabled only with update
    ''' rights or for SUPERVISOR.
    ''' </summary>
    Private Sub fp_ImlementSecurities()
        If Session("Groups_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("Groups_AllowUpdate") = False Then
        End If

        ' Unlike fp_setControlAttributes, this check makes no exception for SUPERVISOR;
        ' txtGrpID_TextChanged later re-enables the link for that user.
        If Session("Groups_AllowDelete") = False Then
            lnkDelete.Enabled = False
            lnkDelete.Attributes.Remove("onclick")
        End If

        If Session("Groups_AllowAddNew") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            lnkSave.Enabled = False
        End If

        If Session("Groups_AllowPrint") = False Then
            lnkPrint.Enabled = False

        End If

        If Session("Groups_AllowUpdate") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            lnkSave.Enabled = False

            chkInActive.Enabled = False
            cmdAdd.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemove.Enabled = False
            cmdRemoveAll.Enabled = False
            chkIncludeAll.Enabled = False


        Else
            lnkSave.Enabled = True

            chkInActive.Enabled = True
            cmdAdd.Enabled = True
            cmdAddAll.Enabled = True
            cmdRemove.Enabled = True
            cmdRemoveAll.Enabled = True
            chkIncludeAll.Enabled = True

        End If
    End Sub
    ''' <summary>
    ''' Sets all five flags to True, then lets fp_GetSecurity clear them from the stored settings,
    ''' using the module number and bit positions listed for each view; an unknown view keeps all
    ''' five flags True.
    ''' </summary>
    Private Function fp_getUserSecurity(ByVal UID As String) As Boolean
        Session("Groups_AllowRead") = True
        Session("Groups_AllowUpdate") = True
        Session("Groups_AllowDelete") = True
        Session("Groups_AllowAddNew") = True
        Session("Groups_AllowPrint") = True
        Select Case Request.QueryString("VWBY")
            Case "Client"
                fp_GetSecurity(6, 4, 5, 6, 7, 1)
            Case "Employee"
                fp_GetSecurity(9, 5, 6, 7, 8, 9)
            Case "Vendor"
                fp_GetSecurity(29, 5, 6, 7, 8, 9)
            Case "Project"
                fp_GetSecurity(16, 5, 6, 7, 8, 0)
            Case "Activity"
                fp_GetSecurity(1, 5, 6, 7, 8, 9)
            Case "Expense"
                fp_GetSecurity(21, 5, 6, 7, 8, 9)
        End Select
    End Function

    ''' <summary>
    ''' Expands the user's security string into SecCode, one digit per entry with 1 as the default,
    ''' then clears each Groups_Allow flag whose chosen entry is 0. When gb_SecurityOn is not True,
    ''' no flag is cleared. It also hides the rate and cost columns the session does not allow.
    ''' </summary>
    Sub fp_GetSecurity(ByVal ModID As Integer, ByVal SecBit1 As Short, ByVal SecBit2 As Short, ByVal SecBit3 As Short, ByVal SecBit4 As Short, Optional ByVal SecBit5 As Short = 1)
        Dim i As Short
        Dim SecCode(20) As Byte
        Dim strFetchSec As String
        Dim UserSecurity As Short


        For i = 0 To 20
            SecCode(i) = CByte("1")
        Next

        strFetchSec = gf_GetSecuritySettings(ModID, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Fills empty fields with 1. One Replace pass does not re-scan replaced text, so |||
        ' becomes |1|| after the first pass and |1|1| after the second; three passes fill runs of
        ' up to three empty fields.
        strFetchSec = strFetchSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Takes every second character, assuming one digit between separators, for example 1|0|1
        ' gives SecCode(0)=1, SecCode(1)=0, SecCode(2)=1. An entry past index 20 or a non-digit is
        ' caught and skipped, so that entry stays 1.
        For i = 0 To Len(Trim(strFetchSec)) - 1 Step 2
            Try
                SecCode(UserSecurity) = CByte("1")
            Catch ex As Exception
            End Try

            Try
                SecCode(UserSecurity) = CByte(strFetchSec.Substring(i, 1))
            Catch ex As Exception
            End Try
            UserSecurity += 1
        Next

        ' SecBit5 defaults to 1 when not passed; the Project call passes 0 and the Client call
        ' passes 1.
        If Session("gb_SecurityOn") = True Then

            If SecCode(SecBit1) = 0 Then
                Session("Groups_AllowRead") = False
            End If
            If SecCode(SecBit2) = 0 Then
                Session("Groups_AllowUpdate") = False
            End If
            If SecCode(SecBit3) = 0 Then
                Session("Groups_AllowDelete") = False
            End If
            If SecCode(SecBit4) = 0 Then
                Session("Groups_AllowAddNew") = False
            End If
            If SecCode(SecBit5) = 0 Then
                Session("Groups_AllowPrint") = False
            End If
        End If
        '=======================
        If Session("AllowAccessToCostRateMarkup_Exp") = False Then
            ' Only the assigned grid is hidden here; txtGrpID_TextChanged hides the same Expense
            ' columns in the available grid.
            If CType(gridAssignedItems.Columns(4), BoundField).HeaderText.ToUpper = "COST" Then ''ExpenseCost Bound Field
                gridAssignedItems.Columns(4).Visible = False
            End If
            If CType(gridAssignedItems.Columns(5), BoundField).HeaderText.ToUpper = "MARKUP" Then  ''ExpenseMarkup Bound Field
                gridAssignedItems.Columns(5).Visible = False
            End If
        End If
        '=======================
        If Session("gi_AccesstoBRandCR") = False Then
            If CType(gridAssignedItems.Columns(4), BoundField).HeaderText.ToUpper = "COST RATE" Then ''ActivityCostRate Bound Field
                gridAvailableItems.Columns(4).Visible = False
                gridAssignedItems.Columns(4).Visible = False
            End If
            If CType(gridAssignedItems.Columns(5), BoundField).HeaderText.ToUpper = "BILL RATE" Then  ''ActivityBillRate Bound Field
                gridAvailableItems.Columns(5).Visible = False
                gridAssignedItems.Columns(5).Visible = False
            End If
        End If
        '=======================

    End Sub
    Private Sub fp_DisplayActivityCustomLabels()
        Try

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Loads the group list and keeps it in session for the client lookup and the name search in
    ''' txtGrpID_TextChanged; on error the previous session table stays.
    ''' </summary>
    Private Sub BindCombo(ByVal SSQL As String, Optional ByVal sortfield As String = "ORDER BY ID;")
        Try
            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SSQL, 0, 100, CInt(Session("MaximumRecords")), False)
            Session("ProjGroupData") = f_dt
        Catch ex As Exception

        Finally

        End Try
    End Sub

    Private Sub fp_initializeControlValues()
        txtGrpID.Text = ""
        txtGrpName.Text = ""
        txtGrpID.Focus()
    End Sub
    ''' <summary>
    ''' Marks the return in Session("FrmGroups"); for Activity and Expense it calls
    ''' LogoutNavigator(true), and for other views it resubmits the opener's form and closes the
    ''' window, with a try/catch so a missing opener fails silently.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        Session("FrmGroups") = "yes"
        If Request.QueryString("VWBY").ToUpper() = "ACTIVITY" Or Request.QueryString("VWBY").ToUpper() = "EXPENSE" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GroupingMain), "Close Window", _
                              "<script language=Javascript>  LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(GroupingMain), "Close Window", _
                      "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
        End If


    End Sub


    ''' <summary>
    ''' Copies the group in Session("CGID") and Session("CGNAME") into the text boxes.
    ''' </summary>
    Private Sub cmdedit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_fillControls()

    End Sub


    ''' <summary>
    ''' Reads the first row of sSQL into the session keys Page_Load reads: column 0 is the ID and
    ''' column 1 the name. IsInActive is stored as the text of a Boolean, for example True, which
    ''' CBool reads back; a null leaves the old value. The reader is closed in Finally.
    ''' </summary>
    Private Sub fp_UpdateSessionVars(ByVal sSQL As String)

        Dim drReader As IDataReader = Nothing

        Try
            drReader = gf_ExecuteReader(sSQL, HttpContext.Current.Session("cnGlobal"))

            If drReader.Read = True Then
                Session("CGID") = drReader(0) & ""
                Session("CGNAME") = drReader(1) & ""
                If Not IsDBNull(drReader.Item("IsInActive")) Then
                    Session("CGIsInActive") = CBool(drReader.Item("IsInActive")) & ""
                End If
            End If

        Catch ex As Exception
        Finally
            gp_CloseReader(drReader)
        End Try


    End Sub
    Private Sub fp_fillControls()

        txtGrpID.Text = Session("CGID")
        txtGrpName.Text = Session("CGNAME")

    End Sub

    ''' <summary>
    ''' For the current view, passes fp_saveRecord a query that returns no rows (1 = 2) but gives
    ''' the adapter the table's columns, plus a count of groups with the typed ID. The Employee and
    ''' Vendor counts also filter on IsVendorGroup, so an ID used by the other kind counts as new.
    ''' </summary>
    Public Sub fp_ChkAndSaveRec()

        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    fp_saveRecord( _
                           "SELECT * FROM ClientGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ClientGroup WHERE" _
                           & " CGID='" & txtGrpID.Text.Trim().Replace("'", "''") & "';")
                Case "Employee"
                    fp_saveRecord( _
                           "SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE" _
                           & " EGID='" & txtGrpID.Text.Trim().Replace("'", "''") & "' and IsVendorGroup=0;")
                Case "Vendor"
                    fp_saveRecord( _
                           "SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE" _
                           & " EGID='" & txtGrpID.Text.Trim().Replace("'", "''") & "' AND IsVendorGroup=-1;")
                Case "Project"
                    fp_saveRecord( _
                           "SELECT * FROM ProjectGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ProjectGroup WHERE" _
                           & " PGID='" & txtGrpID.Text.Trim().Replace("'", "''") & "';")
                Case "Activity"
                    fp_saveRecord( _
                           "SELECT * FROM ActivityGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ActivityGroup WHERE" _
                           & " AGID='" & txtGrpID.Text.Trim().Replace("'", "''") & "';")
                Case "Expense"
                    fp_saveRecord( _
                           "SELECT * FROM ExpenseGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ExpenseGroup WHERE" _
                           & " XGID='" & txtGrpID.Text.Trim().Replace("'", "''") & "';")
            End Select
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Save works as insert-or-update: when the count is above 0, the existing group is updated
    ''' through fp_ChkAndUpdateRec and True tells fp_saveRecord to skip the insert.
    ''' </summary>
    Private Function ff_IsDuplicateID(ByVal SQLcount As String) As Boolean
        Dim ll_Count As Integer
        ll_Count = CInt(gf_ExecuteQueryScalar(SQLcount, Session("cnGlobal"), "Double"))

        If ll_Count > 0 Then
            fp_ChkAndUpdateRec()
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Resets the form for a new group: the ID box is enabled and focused, lnkNew follows the
    ''' add-new flag, and the delete confirmation is removed until a group is loaded.
    ''' </summary>
    Private Sub fp_NewGroups()
        txtGrpID.Enabled = True
        txtGrpID.Focus()
        lnkNew.Enabled() = Session("Groups_AllowAddNew")

        lnkDelete.Attributes.Remove("onclick")
        fp_initializeControlValues()
    End Sub
    ''' <summary>
    ''' Inserts a new group row unless the ID already exists, in which case ff_IsDuplicateID has
    ''' already updated it. The command builder writes the INSERT from the columns of the empty
    ''' query, then the group list is reloaded, the change logged and the form blanked. Errors go to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        Dim oDa As OleDbDataAdapter
        Dim oCB As OleDbCommandBuilder
        Dim oDT As New DataTable
        Dim oDR As DataRow

        ' ALL and ALL VENDORS are refused without regard to case, so no group can be saved under
        ' those IDs.
        If UCase(txtGrpID.Text.Trim()) = "ALL" Or UCase(txtGrpID.Text.Trim()) = "ALL VENDORS" Then  'Do not add ALL as a group id
            Exit Sub
        End If
        Try

            If Not ff_IsDuplicateID(SQLCount) Then
                oDa = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))

                oCB = New OleDbCommandBuilder(oDa)
                oDa.Fill(oDT)

                oDR = oDT.NewRow
                Dim vstrPrevious As String = String.Empty

                ' Columns are set by position, so the group table's first two columns must be its
                ' ID and its name.
                oDR(0) = txtGrpID.Text.Trim
                oDR(1) = txtGrpName.Text.Trim 'txtGrName must be put to 1 for VendorGroup

                If chkInActive.Checked = True Then
                    oDR("IsInActive") = -1
                Else
                    oDR("IsInActive") = 0

                End If

                ' Only Employee and Vendor set IsVendorGroup: 0 for employee groups, -1 for vendor
                ' groups.
                If Request.QueryString("VWBY") = "Employee" Then
                    oDR("IsVendorGroup") = 0
                ElseIf Request.QueryString("VWBY") = "Vendor" Then
                    oDR("IsVendorGroup") = -1
                End If
                oDR("IncludesAll") = 0
                ' Converts the server's local time to UTC.
                oDR("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                oDT.Rows.Add(oDR)
                oDa.Update(oDT)


                BindCombo(Session("GSQLQ"), "ORDER BY ID;")

                WriteToEventLogFile(Session("gs_UserID").ToString(), Request.QueryString("VWBY") & " Group", "New", txtGrpID.Text.Trim())
                fp_NewGroups()
            Else
                txtGrpID.Focus()
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

    ''' <summary>
    ''' Runs an UPDATE built by fp_ChkAndUpdateRec on the session connection.
    ''' </summary>
    Private Sub fp_UpdateRecord(ByVal strBuilder As String)
        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strBuilder)
    End Sub
    ''' <summary>
    ''' Returns the table gf_GetDataTable2 builds for pSQL on the given connection.
    ''' </summary>
    Public Function ff_findRows(ByRef pcnGlobal As OleDbConnection, ByVal pSQL As String) As DataTable
        Return gf_GetDataTable2(pcnGlobal, pSQL, True)
    End Function
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewGroups()
    End Sub

    ''' <summary>
    ''' Runs after the event handlers of each request, so these client handlers are in place
    ''' whatever a handler changed. GetItems reads the session key ProjGroupData filled by
    ''' BindCombo. Adding onblur here replaces the CleanString handler, since the collection keeps
    ''' one value per key.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        txtGrpID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjGroupData',true)")
        txtGrpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtGrpID')")
        txtGrpID.Attributes.Add("autocomplete", "off")

        ' The reserved groups ALL and All Vendors cannot have items added or removed and cannot be
        ' deleted; this check is case-sensitive.
        If (txtGrpID.Text.Trim() = "ALL") Or (txtGrpID.Text.Trim = "All Vendors") Then
            cmdAdd.Enabled = False
            cmdRemove.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemoveAll.Enabled = False
            lnkDelete.Enabled = False
            lnkDelete.Attributes.Remove("onclick")
        End If

    End Sub
    ''' <summary>
    ''' Runs both queries built in fp_CheckPageTitle and copies five columns per row into the two
    ''' grid tables, cleared first so rows from earlier calls do not stay. It then saves their
    ''' default views for sorting and binds both grids. Errors go to gp_ExceptionHandler, and the
    ''' reader is closed in Finally.
    ''' </summary>
    Private Sub fp_GetDetails()
        Dim drReader As IDataReader = Nothing

        Try
            drReader = gf_ExecuteReader(fs_groupedSQL, HttpContext.Current.Session("cnGlobal"))
            f_dTableGrouped.Clear()
            While drReader.Read
                Dim dr As DataRow = f_dTableGrouped.NewRow
                dr(0) = drReader(fs_ID)
                dr(1) = drReader(fs_field2)
                dr(2) = drReader(fs_field3)
                dr(3) = drReader(fs_field4)
                dr(4) = drReader(fs_field5)
                f_dTableGrouped.Rows.Add(dr)
            End While
            gp_CloseReader(drReader)
            ' Kept so gridAssignedItems_Sorting can set Sort on this view and bind the grid to it.
            f_DV = f_dTableGrouped.DefaultView

            f_dTableUnGrouped.Clear()

            drReader = gf_ExecuteReader(fs_ungroupedSQL, Session("cnGlobal"))
            While drReader.Read
                Dim dr1 As DataRow

                dr1 = f_dTableUnGrouped.NewRow
                dr1(0) = drReader(fs_ID)
                dr1(1) = drReader(fs_field2)
                dr1(2) = drReader(fs_field3)
                dr1(3) = drReader(fs_field4)
                dr1(4) = drReader(fs_field5)
                f_dTableUnGrouped.Rows.Add(dr1)
            End While

            Dim dr2 As DataRow = Nothing
            gp_CloseReader(drReader)
            f_DV1 = f_dTableUnGrouped.DefaultView


            gridAssignedItems.DataSource = f_dTableGrouped
            gridAssignedItems.DataBind()


            gridAvailableItems.DataSource = f_dTableUnGrouped
            gridAvailableItems.DataBind()


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(drReader)
        End Try

    End Sub

    ''' <summary>
    ''' Only checking the box acts: when the current page of the available grid has rows, every item
    ''' the ungrouped query returns is added. Unchecking does nothing.
    ''' </summary>
    Protected Sub chkIncludeAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIncludeAll.CheckedChanged
        If (gridAvailableItems.Rows.Count > 0) Then
            If (chkIncludeAll.Checked() = True) Then
                'if yes add everything back into DB
                cmdAddAll_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Links every item returned by fs_ungroupedSQL to the current group. That query was built in
    ''' Page_Load without search mode, so the chkShowActive filter applies but the txtFind text does
    ''' not. Rows are queued in an empty copy of the detail table and inserted by one Update, then
    ''' both grids are reloaded.
    ''' </summary>
    Protected Sub cmdAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAll.Click
        Dim dr As DataRow
        Dim drUnGrouped As DataRow
        Dim tbl As DataTable
        Dim sSql As String
        Dim drReader As IDataReader = Nothing

        If (txtGrpID.Text.Trim() = "") Then
            Exit Sub
        End If


        Try
            sSql = "SELECT * FROM " & fs_DetailTable & " WHERE 1=2;"
            tbl = New DataTable

            f_dAdapter = New OleDbDataAdapter(sSql, CType(Session("CnGlobal"), OleDbConnection))
            f_cmdBldr = New OleDbCommandBuilder(f_dAdapter)
            f_dAdapter.Fill(tbl)
            drReader = gf_ExecuteReader(fs_ungroupedSQL, Session("cnGlobal"))
            While drReader.Read
                drUnGrouped = f_dTableGrouped.NewRow
                ' Appending an empty string turns a database null into an empty string before it
                ' is stored in the text column.
                drUnGrouped(0) = drReader(fs_field1) & ""
                drUnGrouped(1) = drReader(fs_field2) & ""
                drUnGrouped(2) = drReader(fs_field3) & ""
                drUnGrouped(3) = drReader(fs_field4) & ""
                drUnGrouped(4) = drReader(fs_field5) & ""
                f_dTableGrouped.Rows.Add(drUnGrouped)

                ' Each link row gets a new GUID, the trimmed group ID and the trimmed item ID.
                dr = tbl.NewRow
                dr(fs_guidID) = Guid.NewGuid
                dr(fs_GID) = txtGrpID.Text.Trim()
                dr(fs_ID) = CStr(drReader(fs_ID)).Trim

                tbl.Rows.Add(dr)
            End While
            gp_CloseReader(drReader)
            f_dAdapter.Update(tbl)

            drUnGrouped = Nothing
            dr = Nothing
            f_dTableUnGrouped.Clear()
            tbl.Dispose()
            f_cmdBldr.Dispose()

            gridAssignedItems.DataSource = Nothing
            gridAvailableItems.DataSource = Nothing

            ' Waits two seconds before fp_GetDetails reads the lists back.
            Threading.Thread.Sleep(2000)

            fp_GetDetails()


        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(drReader)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every link row for the current group in one statement, whatever the grid filters
    ''' show, then reloads both grids; the items and the group row are not touched.
    ''' </summary>
    Protected Sub cmdRemoveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveAll.Click
        Dim sSql As String

        If Trim(txtGrpID.Text) = "" Then
            Exit Sub
        End If

        Try
            sSql = "DELETE FROM " & fs_DetailTable
            sSql &= " WHERE " & fs_DetailTable & "." & Me.fs_GID
            sSql &= "= '" & txtGrpID.Text.Trim().Replace("'", "''") & "';"

            gf_ExecuteQuery(Session("CnGlobal"), sSql)


            Threading.Thread.Sleep(2000)

            fp_GetDetails()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

    ''' <summary>
    ''' Links the items checked on the current page of the available grid to the group. IDs are read
    ''' from column 2 and joined with semicolons. No selection shows an alert and stops. New rows go
    ''' into an empty copy of the detail table, one Update inserts them, and the grids are reloaded.
    ''' </summary>
    Protected Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim dt As DataTable
        Dim iRowCnt As Integer
        Dim i As Integer
        Dim sSql As String = ""
        Dim drNewRow As DataRow
        Dim sSelectedIDs As String = String.Empty
        Dim strArr() As String

        If (txtGrpID.Text.Trim() = "") Then
            Exit Sub
        End If
        Try
            For i = 0 To gridAvailableItems.Rows.Count - 1
                ' Column 0 holds the selection checkbox; column 2 holds the item ID, which the
                ' grid shows HTML-encoded, so HtmlDecode turns A&amp;B back into A&B.
                If (CType(gridAvailableItems.Rows(i).Cells(0).FindControl("chkSelIttem"), CheckBox).Checked = True) Then
                    sSelectedIDs = sSelectedIDs & System.Web.HttpUtility.HtmlDecode(gridAvailableItems.Rows(i).Cells(2).Text.Trim()) & ";"
                    iRowCnt += 1
                End If
            Next
            If iRowCnt = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GroupingMain), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Grouping','" & "Select at least one row from the Items Available table." & "'); </script>")
                Exit Sub
            End If
            sSql = "SELECT * From " & fs_DetailTable & " WHERE 1=2;"
            dt = New DataTable

            f_dAdapter = New OleDbDataAdapter(sSql, CType(Session("CnGlobal"), OleDbConnection))
            f_cmdBldr = New OleDbCommandBuilder(f_dAdapter)
            f_dAdapter.Fill(dt)

            ' For C1;C2; the split gives C1, C2 and an empty last entry; the loop stops at iRowCnt
            ' - 1, so the empty entry is never used.
            strArr = sSelectedIDs.Trim().Split(";")
            For i = 0 To iRowCnt - 1
                drNewRow = dt.NewRow
                drNewRow.BeginEdit()
                drNewRow(fs_guidID) = System.Guid.NewGuid()
                drNewRow(fs_GID) = txtGrpID.Text.Trim()
                drNewRow(fs_ID) = strArr(i).Trim()
                ' Converts the server's local time to UTC.
                drNewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                drNewRow.EndEdit()
                dt.Rows.Add(drNewRow)
            Next
            f_dAdapter.Update(dt)
            drNewRow = Nothing
            System.Threading.Thread.Sleep(2000)
            fp_GetDetails()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

            ' Also disposes the group-list table in f_dt together with the adapter objects.
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
            If Not f_dt Is Nothing Then
                f_dt.Dispose()
            End If

            If Not f_cmdBldr Is Nothing Then
                f_cmdBldr.Dispose()
            End If

            If Not f_dAdapter Is Nothing Then
                f_dAdapter.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlinks the items checked on the current page of the assigned grid: it loads all link rows
    ''' of the group, marks the first match for each selected ID as deleted and lets the command
    ''' builder issue the DELETEs. Generating those DELETEs requires a primary key or unique column
    ''' in the detail table.
    ''' </summary>
    Protected Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim dr As DataRow
        Dim tbl As DataTable
        Dim drs() As DataRow
        Dim iRowCnt As Integer
        Dim i As Integer
        Dim sSql As String = ""
        Dim strArr() As String
        Dim sSelectedIDs As String

        Try
            If Trim(txtGrpID.Text) = "" Then
                Exit Sub
            End If
            sSelectedIDs = String.Empty
            For i = 0 To gridAssignedItems.Rows.Count - 1
                If (CType(gridAssignedItems.Rows(i).Cells(0).FindControl("chkSelAssignedItem"), CheckBox).Checked = True) Then
                    sSelectedIDs = sSelectedIDs & System.Web.HttpUtility.HtmlDecode(gridAssignedItems.Rows(i).Cells(2).Text.Trim()) & ";"
                    iRowCnt += 1
                End If
            Next
            ' With nothing checked, an alert is registered and nothing is deleted.
            If iRowCnt = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GroupingMain), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Grouping','" & "Select at least one row from the Items Included table" & "'); </script>")
                Exit Sub
            End If
            sSql = "SELECT * FROM " & fs_DetailTable & " WHERE " & Me.fs_GID
            sSql &= "='" & txtGrpID.Text.Trim().Replace("'", "''") & "';"

            tbl = New DataTable

            f_dAdapter = New OleDbDataAdapter(sSql, CType(Session("CnGlobal"), OleDbConnection))
            f_cmdBldr = New OleDbCommandBuilder(f_dAdapter)
            f_dAdapter.Fill(tbl)

            strArr = sSelectedIDs.Split(";")
            For i = 0 To iRowCnt - 1
                ' fs_field1 names the same column as fs_ID, and quotes are doubled for the Select
                ' expression, for example O'B becomes 'O''B'.
                drs = tbl.Select(fs_field1 & "='" & strArr(i).Trim().Replace("'", "''") & "'")
                If drs.Length > 0 Then drs(0).Delete()
            Next
            f_dAdapter.Update(tbl)

            dr = Nothing
            tbl.Dispose()
            f_dAdapter.Dispose()
            f_cmdBldr.Dispose()

            Threading.Thread.Sleep(2000)

            fp_GetDetails()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Sets the new page and refills the tables before binding; fp_GetDetails has already bound the
    ''' grid, and the second bind repeats it for the new page.
    ''' </summary>
    Protected Sub gridAvailableItems_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridAvailableItems.PageIndexChanging
        gridAvailableItems.PageIndex = e.NewPageIndex
        Call fp_GetDetails()
        gridAvailableItems.DataBind()
    End Sub

    ''' <summary>
    ''' The header checkbox uses the same ID in both grids; its onclick hands selectAllChk the ID
    ''' prefix of the row checkboxes and the grid to act on.
    ''' </summary>
    Protected Sub gridAvailableItems_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridAvailableItems.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            If Not e.Row.FindControl("chkAllAssigned") Is Nothing Then
                CType(e.Row.FindControl("chkAllAssigned"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Row.FindControl("chkAllAssigned"), CheckBox).ClientID & "','chkSelIttem','gridAvailableItems',2)")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Selecting a row ticks its checkbox, so cmdAdd picks it up.
    ''' </summary>
    Protected Sub gridAvailableItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAvailableItems.SelectedIndexChanged
        CType(gridAvailableItems.SelectedRow.Cells(0).FindControl("chkSelIttem"), CheckBox).Checked = True
    End Sub
    ''' <summary>
    ''' Re-applies the header text and view settings after every bind of the assigned grid.
    ''' </summary>
    Protected Sub gridAssignedItems_DataBound(ByVal sender As Object, ByVal e As EventArgs) Handles gridAssignedItems.DataBound
        fp_ChangeColumnHeaders(Request.QueryString("VWBY"))
    End Sub

    ''' <summary>
    ''' Same paging pattern as the available grid.
    ''' </summary>
    Protected Sub gridAssignedItems_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridAssignedItems.PageIndexChanging
        gridAssignedItems.PageIndex = e.NewPageIndex
        Call fp_GetDetails()
        gridAssignedItems.DataBind()
    End Sub
    ''' <summary>
    ''' Ties the header checkbox to the chkSelAssignedItem boxes of this grid.
    ''' </summary>
    Protected Sub gridAssignedItems_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridAssignedItems.RowDataBound
        If e.Row.RowType = DataControlRowType.Header Then
            If Not e.Row.FindControl("chkAllAssigned") Is Nothing Then
                CType(e.Row.FindControl("chkAllAssigned"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & _
                CType(e.Row.FindControl("chkAllAssigned"), CheckBox).ClientID & "','chkSelAssignedItem','gridAssignedItems',2)")
            End If
        End If
    End Sub
    Protected Sub gridAssignedItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAssignedItems.SelectedIndexChanged
        CType(gridAssignedItems.SelectedRow.Cells(0).FindControl("chkSelAssignedItem"), CheckBox).Checked = True
    End Sub

    ''' <summary>
    ''' The SQL used here was built in Page_Load from the posted ID, so the grids show the new
    ''' group. Afterwards the in-active flag, the name, the link and button states and the column
    ''' visibility are all refreshed for that group.
    ''' </summary>
    Protected Sub txtGrpID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpID.TextChanged
        Call fp_GetDetails()

        Call fp_SetGroupStatus()
        ' The group the user chose: its name, from the list the ID is picked from (ID |. name |. in-active).
        If sender IsNot Nothing Then
            For Each lo_Row As DataRow In CType(Session("ProjGroupData"), DataTable).Rows
                ' Splitting on " |. " takes the ID part, for example G1 |. West |. -1 gives G1; on
                ' a match the name comes from the NAME column, and with no match the name box is
                ' left unchanged.
                If Split(lo_Row("ID") & "", " |. ")(0) = txtGrpID.Text.Trim() Then Session("CGID") = txtGrpID.Text.Trim() : Session("CGNAME") = lo_Row("NAME") & "" : fp_fillControls()
            Next
        End If

        ' SUPERVISOR gets the delete link back even when delete rights are off; UCase makes the
        ' name test case-insensitive.
        If Session("Groups_AllowDelete") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            lnkDelete.Enabled = False
            lnkDelete.Attributes.Remove("onclick")
        Else
            lnkDelete.Enabled = True
        End If

        ' Cleared so Page_Load does not load the session group again on the next request.
        Session("New GrpCreated") = ""

        ' Same rule as fp_ImlementSecurities: editing controls are enabled only with update rights
        ' or for SUPERVISOR.
        If Session("Groups_AllowUpdate") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then

            lnkSave.Enabled = False

            chkInActive.Enabled = False
            cmdAdd.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemove.Enabled = False
            cmdRemoveAll.Enabled = False
            chkIncludeAll.Enabled = False


        Else
            lnkSave.Enabled = True

            chkInActive.Enabled = True
            cmdAdd.Enabled = True
            cmdAddAll.Enabled = True
            cmdRemove.Enabled = True
            cmdRemoveAll.Enabled = True
            chkIncludeAll.Enabled = True


        End If

        ' Repeats the lock on the reserved groups ALL and All Vendors for the group just loaded.
        If (txtGrpID.Text.Trim() = "ALL") Or (txtGrpID.Text.Trim = "All Vendors") Then
            cmdAdd.Enabled = False
            cmdRemove.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemoveAll.Enabled = False
            lnkDelete.Enabled = False
            lnkDelete.Attributes.Remove("onclick")
        End If

        txtGrpName.Focus()

        ' Only when the flag is present and False in the Expense view: it hides Cost and Markup in
        ' the available grid, setting Visible to the flag's False value.
        If Not Session("AllowAccessToCostRateMarkup_Exp") Is Nothing AndAlso Session("AllowAccessToCostRateMarkup_Exp") = False AndAlso Request.QueryString("VWBY").ToString = "Expense" Then
            gridAvailableItems.Columns(4).Visible = Session("AllowAccessToCostRateMarkup_Exp")
            gridAvailableItems.Columns(5).Visible = Session("AllowAccessToCostRateMarkup_Exp")
        End If
    End Sub
    ''' <summary>
    ''' Updates the name, the in-active flag and LastUpdated of the group whose ID is in txtGrpID,
    ''' then reloads the group list and logs a Modify entry. Employee and Vendor also rewrite
    ''' IsVendorGroup, which is why their IsInactive clause ends with a comma. Errors go to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Public Sub fp_ChkAndUpdateRec()
        Dim sSql As String = ""
        Dim sLastUpdated As String = ""
        Try
            ' The JET provider needs a date literal between # signs; other providers get it as a
            ' quoted string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sLastUpdated = ", LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                sLastUpdated = ", LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If

            Select Case Request.QueryString("VWBY")
                Case "Client"
                    sSql = "UPDATE ClientGroup set "

                    sSql = sSql & gf_AppendSQLUpdateString("CGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked Then
                        sSql = sSql & " IsInactive=-1"
                    Else
                        sSql = sSql & " IsInactive=0"
                    End If

                    ' The ID is upper-cased, so g1 is sent as 'G1'; a group stored in lower case
                    ' matches only where the database compares text without case.
                    sSql = sSql & sLastUpdated _
                           & " WHERE CGID='" & txtGrpID.Text.Trim().ToUpper().Replace("'", "''") & "';"
                    fp_UpdateRecord(sSql)
                Case "Employee"
                    sSql = "UPDATE EmployeeGroup set "

                    sSql = sSql & gf_AppendSQLUpdateString("EGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked Then
                        sSql = sSql & " IsInactive=-1,"
                    Else
                        sSql = sSql & " IsInactive=0,"
                    End If
                    sSql &= " IsVendorGroup=0"
                    sSql = sSql & sLastUpdated _
                           & " WHERE EGID='" & txtGrpID.Text.Trim().ToUpper().Replace("'", "''") & "' ;"
                    fp_UpdateRecord(sSql)
                Case "Vendor"
                    sSql = "UPDATE EmployeeGroup set "

                    sSql = sSql & gf_AppendSQLUpdateString("EGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked Then
                        sSql = sSql & " IsInactive=-1,"
                    Else
                        sSql = sSql & " IsInactive=0,"
                    End If
                    sSql &= " IsVendorGroup=-1"
                    sSql = sSql & sLastUpdated _
                           & " WHERE EGID='" & txtGrpID.Text.Trim().ToUpper().Replace("'", "''") & "' ;"
                    fp_UpdateRecord(sSql)

                Case "Project"
                    sSql = "UPDATE ProjectGroup set "
                    sSql = sSql & gf_AppendSQLUpdateString("PGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked Then
                        sSql = sSql & " IsInactive=-1"
                    Else
                        sSql = sSql & " IsInactive=0"
                    End If

                    sSql = sSql & sLastUpdated _
                           & " WHERE PGID='" & txtGrpID.Text.Trim().ToUpper().Replace("'", "''") & "';"
                    fp_UpdateRecord(sSql)
                Case "Activity"
                    sSql = "UPDATE ActivityGroup set "

                    sSql = sSql & gf_AppendSQLUpdateString("AGDesc", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked Then
                        sSql = sSql & " IsInactive=-1"
                    Else
                        sSql = sSql & " IsInactive=0"
                    End If

                    sSql = sSql & sLastUpdated _
                           & " WHERE AGID='" & txtGrpID.Text.Trim().ToUpper().Replace("'", "''") & "';"
                    fp_UpdateRecord(sSql)
                Case "Expense"
                    sSql = "UPDATE ExpenseGroup set "

                    sSql = sSql & gf_AppendSQLUpdateString("XGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked Then
                        sSql = sSql & " IsInactive=-1"
                    Else
                        sSql = sSql & " IsInactive=0"
                    End If

                    sSql = sSql & sLastUpdated _
                           & " WHERE XGID='" & txtGrpID.Text.Trim().ToUpper().Replace("'", "''") & "';"
                    fp_UpdateRecord(sSql)
            End Select
            BindCombo(Session("GSQLQ"), "ORDER BY ID;")

            WriteToEventLogFile(Session("gs_UserID").ToString(), Request.QueryString("VWBY") & " Group", "Modify", txtGrpID.Text.Trim())
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Page_Load has already rebuilt the ungrouped SQL from the posted checkbox state, so
    ''' refetching shows the list with or without inactive items.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged
        Call fp_GetDetails()
    End Sub

    ''' <summary>
    ''' The Vendor report gets a selection formula with equal lower and upper bounds on EGID, so it
    ''' shows the current group only. Other views clear the formula so an earlier one is not reused,
    ''' and the report path comes from fs_ReportName.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

        If Request.QueryString("VWBY").ToUpper() = "VENDOR" Then
            Session("ls_SelFormula") = _
                "({EmployeeGroup.EGID} >= '" & Me.txtGrpID.Text & "' AND {EmployeeGroup.EGID} <= '" & Me.txtGrpID.Text & "')" 'From and To
        Else
            Session("ls_SelFormula") = "" 'Clear Sel Formula.. so that will not carryover
        End If

        gp_OpenReport(fs_ReportName, Session, Page, True, False)

    End Sub

    ''' <summary>
    ''' Sorts by the column name the grid sends, one of Col1..Col5, in the view's default ascending
    ''' order, after reloading the data.
    ''' </summary>
    Protected Sub gridAssignedItems_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridAssignedItems.Sorting
        Call fp_GetDetails()
        f_DV.Sort = e.SortExpression.Trim() 'field name to sort
        gridAssignedItems.DataSource = f_DV
        gridAssignedItems.DataBind()
    End Sub

    ''' <summary>
    ''' Same pattern for the available grid through f_DV1.
    ''' </summary>
    Protected Sub gridAvailableItems_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridAvailableItems.Sorting
        Call fp_GetDetails()
        f_DV1.Sort = e.SortExpression.Trim() 'field name to sort
        gridAvailableItems.DataSource = f_DV1
        gridAvailableItems.DataBind()
    End Sub

    ''' <summary>
    ''' Deletes only the group row from fs_GrpTbl; no link rows are removed by this statement. The
    ''' reserved groups are skipped with case-sensitive checks, and an empty ID shows an alert.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If txtGrpID.Text.Trim() = "ALL" Or txtGrpID.Text.Trim() = "All Vendors" Then  'Do not Delete ALL
            Exit Sub
        End If
        If txtGrpID.Text.Trim() = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GroupingMain), "Alert Message", _
            "<script language = Javascript> BRINOMEXShowModalAlert('Grouping','" & "Please select the Group ID of the group that you would like to delete." & "'); </script>")
            Exit Sub
        End If

        Dim sSql As String = "DELETE  FROM " & fs_GrpTbl _
                            & " WHERE " & fs_GID & " = '" & Trim(txtGrpID.Text.Replace("'", "''")) & "'; "

        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSql)
        ' The ID is captured before the box is cleared so the log entry names the deleted group.
        Dim sDeletedID As String = txtGrpID.Text.Trim()
        txtGrpID.Text = ""
        txtGrpName.Text = ""

        gridAssignedItems.DataSource = Nothing
        gridAssignedItems.DataBind()
        gridAvailableItems.DataSource = Nothing
        gridAvailableItems.DataBind()

        WriteToEventLogFile(Session("gs_UserID").ToString(), Request.QueryString("VWBY") & " Group", "Delete", sDeletedID)


        ' Reloads the group list so the deleted group is gone from the lookup.
        fp_GetInfo()

    End Sub

    ''' <summary>
    ''' Inserts the group, or updates it when its ID already exists.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ChkAndSaveRec()
    End Sub

    ''' <summary>
    ''' Rebuilds the SQL in search mode so the available list is filtered by the find text; later
    ''' postbacks rebuild it without the filter.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click

        fp_CheckPageTitle(True)

        fp_GetDetails()

    End Sub

End Class
