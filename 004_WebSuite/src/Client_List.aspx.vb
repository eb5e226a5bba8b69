' Runs the client list page: it checks the session and the client permission, loads per-user
' settings, builds a paged client query that can be limited to active clients, and binds it to a
' grid whose rows expand into their projects. The query text is kept in session keys: the select
' part, the find condition, the ORDER BY and the combined SQL. Paging, sorting, find, delete and a
' return from the edit page use these keys to rerun or rebuild the query without building the
' security joins again. The first-load steps in Page_Load run in a fixed order: security flags,
' custom labels, stored settings, then the grid. Display settings are written back on every
' request.
Imports BQMasterNet
Imports System.Data
Imports System.Data.OleDb
Imports System.EventArgs
Imports BQTimeLock2015Netx64
Imports System.Web.UI.WebControls

Partial Public Class Client
    Inherits BasePage

#Region " Web Form Designer Generated Code "

    '; This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '; This placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '; CODEGEN: This method call is required by the Web Form Designer
        '; Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Declaration"

    '; Data Table used in this module
    Dim f_dt As New DataTable
    ''' <summary>
    ''' Set only by fp_GetClientSettings during the first load. Page fields start fresh on each
    ''' request, so a postback keeps the default value unless something sets it again.
    ''' </summary>
    Dim fs_MaxRecords As Integer


    '; Dropdown Values Variables
    Dim f_strcmbProj As String
    Dim f_strProjCode As String
    Dim f_strProjPhase As String
    Dim f_strProjectManger As String

    '; Field Variables
    Dim f_strCliID As String
    Dim f_strCliCo As String

    Dim f_strCliSt As String
    Dim f_strCliCity As String
    Dim f_strCliState As String

    Dim f_strCliZip As String
    Dim f_strCliMgr As String
    Dim f_strCliCountry As String

    ''' <summary>
    ''' Holds the client group rows that fp_GetClientGroups loads and then stores in session.
    ''' </summary>
    Dim dt As New DataTable


#End Region

#Region "Events"

    ''' <summary>
    ''' Each request passes two gates first. Response.End stops all later processing, so an expired
    ''' session or a missing client permission never reaches the grid code or fp_SaveDisplaySettings
    ''' below.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ''; Check if session is valids
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If

        ' The permission flag comes from session. A False value writes the permission message and
        ' ends the response.
        If Session("MainSecurity_CLIENT") = False Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()

        End If

        Page.Title = CStr(Session("Client_CustomLabel"))
        gp_AddGlobalClientVar(Me.Page)

        ' Everything inside this block runs only on the first GET. On postbacks the grid is
        ' rebuilt from view state and from the handler that fired.
        If Not Page.IsPostBack Then

            gp_FillNumofGridRowsDropdown(ddRows)
            gf_GetClientSecurity(Session("gs_UserID").ToString, Me.Page)

            '; Get and Implement the Projects Security
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            ' This reads the add-new and group flags that gf_GetClientSecurity has just put in
            ' session, so it must come after that call.
            fp_ImplementClientSecurity()

            '; Add Attributes
            fp_ControlAttributes()
            fp_GetClientGroups()

            ' Resets the sort direction so that the first header click in gridClient_SortCommand
            ' starts from a known ASC state.
            Session("fs_ClieLastSortOrder") = "ASC"

            '; Get the Custom Label
            fp_GetClientCustomLabel()

            ' Appending "" turns a missing session value into an empty string, so the comparison
            ' does not fail when the label was never set.
            If Session("Client_CustomLabel") & "" <> "" Then
                gridClient.Columns(2).HeaderText = Session("Client_CustomLabel") & " ID:"
                lnkChange.Text = Session("Client_CustomLabel") & " Change"
            End If

            ' This runs after fp_ControlAttributes, so a company label replaces the "Search ID"
            ' prompt set there.
            If Session("CompanyCustomLabel") & "" <> "" Then
                gridClient.Columns(3).HeaderText = Session("CompanyCustomLabel")
                txtFind.Text = "Search Item.."
            End If

            fp_GetClientSettings()
            ' This must follow fp_GetClientSettings. The combined display setting it reads
            ' replaces the row count and active flag that were just loaded from their separate
            ' settings.
            fp_GetLastUserInfo()
            ''; Get the Grid Data
            If Request.Params("CurrentPageNo") <> "" Then
                ' A CurrentPageNo parameter means the user came back from the edit page, whose
                ' links carry it. The saved session SQL is rerun for that page, so the earlier
                ' sort and find are kept.
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(Request.Params("CurrentPageNo")), CShort(Me.ddRows.SelectedValue), Session("MaximumRecords"), False)
                fp_RefreshGrid(f_dt, False, gridClient.CurrentPageIndex, False)
            Else
                fp_PopulateClientGrid(gridClient.CurrentPageIndex, True)
            End If


            ' Clears any client chosen on an earlier visit, so the edit page cannot pick up a
            ' stale ID.
            Session("cClientID") = ""

            gp_MessageAlert(5, Me.Page, False)

        End If

        ' Runs on every request, including postbacks. The row count and active flag are saved as
        ' posted before any change handler fires.
        fp_SaveDisplaySettings()

    End Sub
    ''' <summary>
    ''' Reads three per-user settings and one general setting. The sort setting holds what
    ''' gridClient_SortCommand saved, for example "Client.ClientCompany DESC", so only "ORDER BY "
    ''' is put in front of it. The default is ClientID.
    ''' </summary>
    Private Sub fp_GetClientSettings()
        Session("fs_ClieOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_GRID_SORTFLD", "Client.ClientID", True, Session("gs_UserID").ToUpper)
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' The stored "0" or "1" is converted implicitly to Boolean, so "1" shows only active
        ' clients.
        chk_Status.Checked = (gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "0", True, Session("gs_UserID").ToUpper))

        ' The current index is passed as the default, so a user with no stored value keeps the
        ' first entry filled in by gp_FillNumofGridRowsDropdown.
        ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_CLIENT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)

    End Sub

    ''' <summary>
    ''' Saves both display choices in one setting as "&lt;row index&gt; .| &lt;active flag&gt;".
    ''' CInt(True) is -1 in VB, so a page showing 10 rows at index 2 with the filter on is saved as
    ''' "2 .| -1". Errors are swallowed so that saving can never block the page.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim ls_Key As String
        Dim ls_Value As String
        Try
            ls_Key = Session("gs_UserID").ToUpper
            ls_Value = ""

            ls_Value = ddRows.SelectedIndex
            ls_Value = ls_Value & " .| " & CInt(chk_Status.Checked)

            ' The user ID in upper case is the key, which matches the key used when the value is
            ' read back in fp_GetLastUserInfo.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "Client_DisplaySettings", ls_Value, True, ls_Key)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reverses fp_SaveDisplaySettings. For "2 .| -1" the split gives {"2","-1"}, and CBool("-1")
    ''' is True. On Error Resume Next skips a bad value line by line, so a missing or malformed
    ''' setting leaves the controls as they are.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim ls_Key, ls_Value As String
        Dim fs_Array() As String

        ls_Key = UCase(Session("gs_UserID"))
        ' When no setting is stored, the text default splits into a single element. CInt of that
        ' element fails, the index of 1 is out of range, and both lines are skipped, so the
        ' earlier settings stand.
        ls_Value = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "Client_DisplaySettings", "Search Item...", True, ls_Key)

        fs_Array = Split(ls_Value, " .| ")

        If UBound(fs_Array) >= 0 Then
            Me.ddRows.SelectedIndex = CInt(fs_Array(0))
            Me.chk_Status.Checked = CBool(fs_Array(1))
        End If

    End Sub
    ''' <summary>
    ''' If a session flag is missing or cannot be converted, the Catch leaves the links as the
    ''' markup defines them.
    ''' </summary>
    Private Sub fp_ImplementClientSecurity()


        Try
            Me.lnkNew.Enabled = CBool(Session("AllowAddNew_Client"))
            Me.lnkGroup.Enabled = CBool(Session("AllowGroupToUse_Client"))


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Starts from full access and narrows it only when security is on and the user is not
    ''' SUPERVISOR. The 17 slots of the Byte array (0 to 16) all start at 1, assigned from the
    ''' string "1".
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim fi_ct As Short

        Dim fs_pstSecArry(16) As Byte
        Dim fs_UserSecMask As String
        Dim fi_j As Short

        Try
            Session("AllowAddNew_ProjthroClient") = True
            Session("AllowReadUpdateDeleteAll_Proj") = True

            For fi_j = 0 To fs_pstSecArry.Length - 1
                fs_pstSecArry(fi_j) = "1"
            Next

            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper() = "SUPERVISOR" Then
                ' The mask is a "|"-separated list of single-character flags. An empty field
                ' counts as allowed.
                fs_UserSecMask = gf_GetSecuritySettings(16, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
                ' Replace does not overlap matches, so "|||" becomes "|1||" after one pass and
                ' "|1|1|" after two. Repeating the call fills runs of empty fields.
                fs_UserSecMask = fs_UserSecMask.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(fs_UserSecMask, 1) = "|" Then
                    ' Mid from position 2 with length Length-2 drops both the leading and the
                    ' trailing separator. For example, "|1|0|1|" becomes "1|0|1".
                    fs_UserSecMask = Mid(fs_UserSecMask, 2, fs_UserSecMask.Length - 2)
                End If

                ' Step 2 reads every other character, which picks the flags between the
                ' separators. For "1|0|1|1" it reads positions 0, 2, 4 and 6, giving 1, 0, 1 and 1
                ' in slots 0 to 3.
                For fi_j = 0 To Len(Trim(fs_UserSecMask)) - 1 Step 2
                    Try
                        ' Resets the slot to allowed before parsing. A character that CByte cannot
                        ' convert then leaves the slot at 1, and an index past slot 16 is dropped
                        ' by the empty Catch.
                        fs_pstSecArry(fi_ct) = "1"
                    Catch
                    End Try
                    Try    ''This Is For Purposesly If Exception Occur Not Stop Processssing
                        fs_pstSecArry(fi_ct) = CByte(fs_UserSecMask.Substring(fi_j, 1))

                    Catch
                    End Try

                    fi_ct = fi_ct + 1
                Next

                ' Slots 3 and 4 are the flags read here. A 0 in slot 3 blocks adding projects from
                ' the client screen, a 0 in slot 4 (access to all projects) limits the projects a
                ' client row expands to the user's own. Security off or SUPERVISOR keeps the True
                ' set above.
                If fs_pstSecArry(3) = 0 Then
                    Session("AllowAddNew_ProjthroClient") = False
                End If
                If fs_pstSecArry(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False
            End If

        Catch ex As Exception
            ' Errors are raised again only while security is on. With security off, the True
            ' defaults set at the start stand.
            If Session("gb_SecurityOn") = True Then Throw
        End Try

    End Sub


    ''' <summary>
    ''' Sets default captions first, then replaces them with any rows from CustomLabel for the
    ''' Client table. A missing table row or a null caption keeps the default. Session key numbers 1
    ''' to 10 are the fixed slots that other screens read.
    ''' </summary>
    Private Sub fp_GetClientCustomLabel()
        Dim lo_Reader As IDataReader = Nothing
        Dim ls_SQLStr As String = String.Empty

        ' Default label is base on the fields name
        Session("Client_CustomLabel_1") = "Custom1"
        Session("Client_CustomLabel_2") = "Custom2"
        Session("Client_CustomLabel_3") = "Custom3"
        Session("Client_CustomLabel_4") = "Custom4"
        Session("Client_CustomLabel_5") = "Custom5"
        Session("Client_CustomLabel_6") = "State"
        Session("Client_CustomLabel_7") = "Zip"
        ' The two tax captions start from the main tax labels already in session. They must be set
        ' before this page loads, or ToString fails on Nothing.
        Session("Client_CustomLabel_8") = Session("CMainServiceTax").ToString()
        Session("Client_CustomLabel_9") = Session("CMainExpenseTax").ToString()
        Session("Client_CustomLabel_10") = "Fed ID"
        Session("Other1Type") = ""
        Session("Other2Type") = ""
        Session("Other3Type") = ""
        Session("Other4Type") = ""
        Session("Other5Type") = ""

        ls_SQLStr = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " & _
                    "WHERE cTableName = 'Client'"

        Try
            lo_Reader = gf_ExecuteReader(ls_SQLStr, CType(Session("cnGlobal"), OleDbConnection))

            While lo_Reader.Read()

                ' Field names are compared in upper case, so the stored case of cFieldName does
                ' not matter. Names that are not listed are ignored.
                Select Case CStr(lo_Reader("cFieldName")).ToUpper()

                    Case "OTHER1"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_1") = lo_Reader("cFieldCaption")
                        End If
                        ' The field type is stored even when the caption is null. Appending ""
                        ' turns a DBNull type into an empty string.
                        Session("Other1Type") = lo_Reader("cFieldType") & ""

                    Case "OTHER2"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_2") = lo_Reader("cFieldCaption")
                        End If
                        Session("Other2Type") = lo_Reader("cFieldType") & ""

                    Case "OTHER3"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_3") = lo_Reader("cFieldCaption")
                        End If
                        Session("Other3Type") = lo_Reader("cFieldType") & ""

                    Case "OTHER4"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_4") = lo_Reader("cFieldCaption")
                        End If
                        Session("Other4Type") = lo_Reader("cFieldType") & ""

                    Case "OTHER5"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_5") = lo_Reader("cFieldCaption")
                        End If
                        Session("Other5Type") = lo_Reader("cFieldType") & ""

                    Case "STATE LABEL"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_6") = lo_Reader("cFieldCaption")
                        End If

                    Case "ZIP LABEL"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_7") = lo_Reader("cFieldCaption")
                        End If

                    Case "MAIN SERVICE TAX (MST)"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_8") = lo_Reader("cFieldCaption")
                        End If


                    Case "MAIN EXPENSE TAX (MET)"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_9") = lo_Reader("cFieldCaption")
                        End If


                    Case "FEDID LABEL"
                        If Not IsDBNull(lo_Reader("cFieldCaption")) Then
                            Session("Client_CustomLabel_10") = lo_Reader("cFieldCaption")
                        End If

                End Select

            End While
        Catch ex As Exception
            ' Read errors are reported without stopping the page, so any captions not yet read
            ' keep their defaults.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Finally closes the reader whether or not the loop failed, which frees the shared
            ' connection for later queries.
            gp_CloseReader(lo_Reader)
            ls_SQLStr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds client-side handlers and then gates the change and merge links on the update
    ''' permission.
    ''' </summary>
    Private Sub fp_ControlAttributes()


        lnkGroup.ToolTip = Session("Client_CustomLabel") & " Groups"
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Client','Client','status=0,top=05,left=212,toolbar=0,height=680,scrollbars=0,resizable=0, width=940');Nwnd.focus();return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/client_list.htm',false)")
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        ' This prompt matches the default search column, ClientID, which FindID uses when no sort
        ' field is set.
        txtFind.Text = "Search ID"
        txtFind.ForeColor = Drawing.Color.LightGray

        If Session("AllowUpdate_Client") = True Then
            ' The batch change screen gets the IDs from the hidden field hidSelectedRow when the
            ' link is clicked. SaveSelectedIds, attached to each row in gridClient_ItemDataBound,
            ' fills that field.
            lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Client/ClientBatchChange.aspx?CIDs=" & _
                   "' + document.getElementById('hidSelectedRow').value,'ClientBatchChange',960,700,1); return false;")
            lnkMerge.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Client/ClientMerge.aspx','ClientMerge','status=0,top=40,left=260,toolbar=0,height=605,scrollbars=1,resizable=0,width=785');Nwnd.focus();return false;")
        Else     ''Check if User Has Update Access
            lnkChange.Enabled = False
            lnkMerge.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' First counts the matching clients to set the virtual item count for custom paging, then
    ''' builds the same query with columns, stores its parts in session, and loads one page.
    ''' PageNumber 0 also resets the grid to the first page.
    ''' </summary>
    Public Sub fp_PopulateClientGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)

        Dim ls_Sort As String
        Dim f_Ds As New DataSet
        Dim f_Int As Integer
        Dim ls_SQLStr As String
        Dim ls_SearchStr As String

        Try
            ''; set the pagenumber so latest entry will be on the last grid row
            If PageNumber = 0 Then
                Me.gridClient.CurrentPageIndex = 0
            Else
                gridClient.CurrentPageIndex = PageNumber
            End If
            Me.gridClient.PageSize = Me.ddRows.SelectedValue

            ''; Get Total Count of the Database

            If (chk_Status.Checked) Then
                ' With the active filter on, the count is limited to Status='Active'. The same
                ' join and filter are repeated below for the select, so the count and the rows
                ' match.
                ls_SQLStr = "SELECT COUNT(*) FROM Client "
                ' If system setting "Do Not Increase Use Of Employee Control" set, limit the world by security
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_SQLStr = ls_SQLStr & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    ls_SQLStr = ls_SQLStr & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ls_SQLStr = ls_SQLStr & "EmployeeControl.EmployeeID = '" & fp_EscapeSql(Session("gs_UserID")) & "') EC2 "
                    ls_SQLStr = ls_SQLStr & "ON Project.ProjectID = EC2.ControlID) EC "
                    ls_SQLStr = ls_SQLStr & "ON Client.ClientID = EC.ClientID "
                End If
                ls_SQLStr = ls_SQLStr & " WHERE Status='Active';"
            Else
                ls_SQLStr = "SELECT COUNT(*) FROM Client "
                ' If system setting "Do Not Increase Use Of Employee Control" set, limit the world by security
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_SQLStr = ls_SQLStr & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    ls_SQLStr = ls_SQLStr & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ls_SQLStr = ls_SQLStr & "EmployeeControl.EmployeeID = '" & fp_EscapeSql(Session("gs_UserID")) & "') EC2 "
                    ls_SQLStr = ls_SQLStr & "ON Project.ProjectID = EC2.ControlID) EC "
                    ls_SQLStr = ls_SQLStr & "ON Client.ClientID = EC.ClientID "
                End If
            End If
            ' A SearchString in the query string adds a further condition. The same condition is
            ' applied to the select query below to keep the count consistent.
            ls_SearchStr = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))

            If Not ls_SearchStr = String.Empty Then
                Dim wsSearch As New clsSearch.WSSearch(clsSearch.enModule.Client)
                ls_SQLStr = wsSearch.AddWhereClause(ls_SQLStr, ls_SearchStr, True)
            End If

            ' The count is read as a Double and stored in an Integer, which is then used for the
            ' pager.
            f_Int = gf_ExecuteQueryScalar(ls_SQLStr, CType(Session("cnGlobal"), OleDbConnection), "Double")

            '--------------------------------------------------------------------------------'
            gridClient.VirtualItemCount = f_Int
            ' Saved so that fp_RefreshGrid can set the virtual item count again when it binds a
            ' table it did not query itself.
            Session("ClientVirtualCount") = f_Int

            If f_Int > 0 Then
                gridClient.Visible = True
            End If

            If (chk_Status.Checked) Then
                ls_SQLStr = "SELECT Client.ClientID,Client.ClientCompany,Client.ClientFName,Client.ClientLName, Client.Status,Client.EmployeeID FROM Client "
                ' If system setting "Do Not Increase Use Of Employee Control" set, limit the world by security
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_SQLStr = ls_SQLStr & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    ls_SQLStr = ls_SQLStr & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ls_SQLStr = ls_SQLStr & "EmployeeControl.EmployeeID = '" & fp_EscapeSql(Session("gs_UserID")) & "') EC2 "
                    ls_SQLStr = ls_SQLStr & "ON Project.ProjectID = EC2.ControlID) EC "
                    ls_SQLStr = ls_SQLStr & "ON Client.ClientID = EC.ClientID "
                End If
                ' With the filter on, the select ends in a WHERE clause. Without it there is no
                ' WHERE. FindID depends on this: it adds its condition with AND or with WHERE
                ' according to the same checkbox.
                ls_SQLStr = ls_SQLStr & " WHERE Status='Active' "
            Else
                ls_SQLStr = "SELECT Client.ClientID,Client.ClientCompany,Client.ClientFName,Client.ClientLName, Client.Status,Client.EmployeeID  FROM Client "
                ' If system setting "Do Not Increase Use Of Employee Control" set, limit the world by security
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_SQLStr = ls_SQLStr & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    ls_SQLStr = ls_SQLStr & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ls_SQLStr = ls_SQLStr & "EmployeeControl.EmployeeID = '" & fp_EscapeSql(Session("gs_UserID")) & "') EC2 "
                    ls_SQLStr = ls_SQLStr & "ON Project.ProjectID = EC2.ControlID) EC "
                    ls_SQLStr = ls_SQLStr & "ON Client.ClientID = EC.ClientID "
                End If

            End If
            ls_SearchStr = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))

            If Not ls_SearchStr = String.Empty Then
                Dim wsSearch As New clsSearch.WSSearch(clsSearch.enModule.Client)
                ls_SQLStr = wsSearch.AddWhereClause(ls_SQLStr, ls_SearchStr, True)

            End If

            ' The select part is saved before ORDER BY is added, so FindID and
            ' gridClient_SortCommand can add their own condition and order to it.
            Session("fs_ClieSelect") = ls_SQLStr
            If Not (Session("fs_ClieOrderBy") = "") Then
                ls_Sort = Session("fs_ClieOrderBy")
            Else
                ' Used only when the stored order is empty. A first load always has at least
                ' "ORDER BY Client.ClientID" from fp_GetClientSettings.
                ls_Sort = " ORDER BY LastUpdated DESC"
            End If

            Session("fs_CliesSQL") = ls_SQLStr & ls_Sort & ";"


            '- Adding Skip to Virtual Item Count For SelectedIndexChanged functionality
            If NotAllRows Then
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(PageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords, False)
            Else
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(PageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords, True)
            End If

            ' Binds through fp_BindGrid so that the row ID session table is rebuilt for the new
            ' page.
            fp_BindGrid(Me.gridClient, f_dt)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ls_SQLStr = Nothing
            ls_Sort = Nothing
            f_Int = Nothing
            f_Ds.Dispose()
            f_Ds = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Binds a table that has already been loaded, unless pGetAll asks for a full requery. A page
    ''' index of -1 skips binding. When pSkipRowIndexing is False, the rowIndex request parameter
    ''' picks the row to highlight.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)

        If pGetAll Then
            fp_PopulateClientGrid(Me.gridClient.CurrentPageIndex, False)
        Else
            If Not pCurrentPageIndex = -1 Then
                gridClient.VirtualItemCount = Session("ClientVirtualCount")
                ' A page index of 0 together with a CurrentPageNo parameter means a return from
                ' the edit page, so the page from the URL is used.
                If pCurrentPageIndex = 0 AndAlso Request.Params("CurrentPageNo") <> "" Then ' Implementing persistent paging
                    Me.gridClient.CurrentPageIndex = CType(Request.Params("CurrentPageNo"), Integer)
                Else
                    Me.gridClient.CurrentPageIndex = pCurrentPageIndex
                End If
                Me.gridClient.PageSize = Me.ddRows.SelectedValue
                gp_BindGrid(Me.gridClient, pDataTable)
                If Not pSkipRowIndexing Then
                    If Request.Params("rowIndex") <> "" Then
                        ViewState("rowIndex") = Request.Params("rowIndex")
                        ' With the active filter on, a row whose Status parameter is not Active
                        ' may not be in the list, so no row is selected.
                        If Not (Request.Params("Status") = "Active") And chk_Status.Checked Then
                            gridClient.SelectedIndex = -1
                        ElseIf CInt(ViewState("rowIndex")) >= gridClient.PageSize Then
                            ' A rowIndex at or above the page size counts across all pages and is
                            ' made relative to the page. For example, with PageSize 10 on page 2,
                            ' rowIndex 23 selects row 23 - 20 = 3.
                            gridClient.SelectedIndex = CInt(ViewState("rowIndex")) - (gridClient.CurrentPageIndex * gridClient.PageSize)
                        Else
                            gridClient.SelectedIndex = CInt(ViewState("rowIndex"))
                        End If
                    End If
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Each grid bind should go through here, because the session ID table must match the rows on
    ''' screen.
    ''' </summary>
    Private Sub fp_BindGrid(ByVal pgridClient As System.Web.UI.WebControls.DataGrid, ByVal pDT As DataTable)
        gp_BindGrid(pgridClient, pDT)
        fp_CopyCliIDToHastable(pDT)
    End Sub


    ''' <summary>
    ''' Maps "CliID&lt;row position&gt;" to each ClientID on the bound page. Rows with a blank ID
    ''' are skipped, which leaves gaps in the numbering. The new table replaces the one in session.
    ''' </summary>
    Private Sub fp_CopyCliIDToHastable(ByVal pdt As DataTable)
        Dim hashtblCliIDS As New System.Collections.Hashtable
        Dim fi_ctr As Integer
        Dim fs_IDName As String

        For fi_ctr = 0 To pdt.Rows.Count - 1
            If (pdt.Rows(fi_ctr).Item("ClientID") & "") <> "" Then
                fs_IDName = "CliID" & fi_ctr
                hashtblCliIDS.Add(fs_IDName, pdt.Rows(fi_ctr).Item("ClientID"))
            End If
        Next
        Session("hashtblCliIDS") = hashtblCliIDS
    End Sub


    ''' <summary>
    ''' Fills the table from the saved client SQL, then appends five rows copied from the first five
    ''' rows with every listed column blanked. The fill must return at least five rows, or Rows.Item
    ''' fails.
    ''' </summary>
    Private Sub fp_AppendEmptyRows(ByVal dt As DataTable)
        'Purpose:    This Function Will Copy One Page Minus Data, 

        Dim adpt As OleDbDataAdapter
        Dim cmdbld As OleDbCommandBuilder
        Dim dtrow As DataRow
        Dim fi_Count As Integer
        '-----------------------------------------------------    
        adpt = New OleDbDataAdapter(Session("fs_CliesSQL"), CType(Session("cnGlobal"), OleDbConnection))
        cmdbld = New OleDbCommandBuilder(adpt)
        adpt.Fill(dt)
        For fi_Count = 0 To 4
            dtrow = dt.NewRow
            dtrow.ItemArray = dt.Rows.Item(fi_Count).ItemArray
            dtrow.Item("ClientID") = ""
            dtrow.Item("ClientCompany") = ""
            dtrow.Item("ClientFName") = ""
            dtrow.Item("ClientLName") = ""
            dtrow.Item("Status") = ""
            dtrow.Item("EmployeeID") = ""
            dt.Rows.Add(dtrow)
        Next

        fp_BindGrid(gridClient, dt)

    End Sub

    ''' <summary>
    ''' Cell 2 holds the ClientID, and fp_DeleteCP checks its projects before deleting.
    ''' </summary>
    Protected Sub gridClient_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClient.DeleteCommand
        fp_DeleteCP(e.Item.Cells(2).Text)
    End Sub

    ''' <summary>
    ''' Sort, Page and Select have their own handlers. Any other command toggles the project
    ''' sub-grid of the row: plus shows it, minus hides it.
    ''' </summary>
    Protected Sub gridClient_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClient.ItemCommand

        If e.CommandName = "Sort" Or e.CommandName = "Page" Or e.CommandName = "Select" Then Exit Sub
        If CType(e.Item.FindControl("ImageP"), ImageButton) IsNot Nothing Then

            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then

                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                CType(e.Item.FindControl("gridClientChild"), DataGrid).Style("display") = "block"
            ElseIf CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Then

                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                CType(e.Item.FindControl("gridClientChild"), DataGrid).Style("display") = "none"
            End If

            If CType(e.Item.FindControl("gridClientChild"), DataGrid) IsNot Nothing Then


                ' The child grid is queried again on every toggle, including a collapse, because
                ' nested grid contents are not kept across postbacks here.
                fp_fillChildGrid(e.Item.Cells(2).Text.Trim(), CType(e.Item.FindControl("gridClientChild"), DataGrid))
            End If

        End If


    End Sub

    ''' <summary>
    ''' Loads the projects of one client into the nested grid. The security join keeps only the
    ''' projects linked to the user in EmployeeControl. Without the all-projects permission set in
    ''' fp_GetProjectSecurity, the query is further limited to projects whose EmployeeID is the
    ''' user.
    ''' </summary>
    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid)

        Dim ChildSQL As String

        If (Session("AllowReadUpdateDeleteAll_Proj") = True) Then

            ChildSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase FROM Project"
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then  ''Or Else Condition Result In Error
                ChildSQL = ChildSQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_EscapeSql(Session("gs_UserID")) & "') EC "    'Inner join Employee Control Table so as to include security as well as employeeid in query
                ChildSQL = ChildSQL + " ON Project.ProjectID = EC.ControlID "
            End If
            ChildSQL = ChildSQL + " WHERE ClientID = '" & fp_EscapeSql(pID) & "'"
        Else
            ChildSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase FROM Project "
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then  ''Or Else Condition Result In Error
                ChildSQL = ChildSQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_EscapeSql(Session("gs_UserID")) & "') EC "  'Inner join Employee Control Table so as to include security as well as employeeid in query
                ChildSQL = ChildSQL + " ON Project.ProjectID = EC.ControlID "
            End If
            ChildSQL = ChildSQL + "  WHERE ClientID = '" & fp_EscapeSql(pID) & "' AND EmployeeID= '" & fp_EscapeSql(Session("gs_UserID")) & "'"
        End If
        ChildSQL = ChildSQL + ";"
        ' This overwrites the shared page table f_dt, so any code after this call that expects
        ' client rows must reload them.
        f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ChildSQL, 1, 0, fs_MaxRecords, True)

        ' When the query returns no rows, the grid is not rebound and keeps whatever it showed
        ' before.
        If f_dt.Rows.Count > 0 Then
            grdObj.DataSource = Nothing
            grdObj.DataSource = f_dt
            grdObj.DataBind()
        End If


    End Sub

    ''' <summary>
    ''' Wired from the markup. It makes the project ID cell open the project edit tab through the
    ''' parent window's pageLoadfromTabs.
    ''' </summary>
    Protected Sub gridClientChild_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then


            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim() <> "" Then

                e.Item.Cells(2).Attributes.Add("onclick", "javascript:parent.pageLoadfromTabs('Project/ProjectEdit.aspx?ProjectID=" & _
                    IIf(IsDBNull(e.Item.Cells(2).Text), "", HttpUtility.UrlEncode(e.Item.Cells(2).Text)) & _
                   "  &pRowindex=" & e.Item.ItemIndex & " &ProjectLevel=1', 'ts_list', 'Project', 'tab_project');  ")
                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(2).ToolTip = "Edit Item"

            Else

                e.Item.Cells(2).Attributes.Remove("onclick")
                e.Item.Cells(2).Attributes.Remove("onMouseOver")

                e.Item.Cells(2).ToolTip = ""


            End If

        End If

    End Sub

    ''' <summary>
    ''' Header tooltips use the same client label as the ID column header set in Page_Load.
    ''' </summary>
    Private Sub gridClient_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClient.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = Session("Client_CustomLabel") & " " & "ID"
            e.Item.Cells(3).ToolTip = "Company"
            e.Item.Cells(4).ToolTip = "Last Name"
            e.Item.Cells(5).ToolTip = "First Name"
        End If
    End Sub

    ''' <summary>
    ''' Each bound row gets an edit link on its ID, truncated status text, multi-select handlers,
    ''' inactive styling, and the delete and expand button states.
    ''' </summary>
    Protected Sub gridClient_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClient.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then


            ' An empty DataGrid cell renders as "&nbsp;", so that text is removed before testing
            ' for a blank ID.
            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim() <> "" Then
                ' RowIndexForSelection is the row number across all pages, counted from 1. For
                ' example, with PageSize 10 on page 2, item 3 gives 10*2 + 3 + 1 = 24.
                e.Item.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='Client_Edit.aspx?ClientID=" & HttpUtility.UrlEncode(gf_ConvertNullToEmptyString(e.Item.Cells(2).Text)) & "&CurrentPageNo=" & gridClient.CurrentPageIndex & "&pRowindex=" & e.Item.ItemIndex & "&RowIndexForSelection=" & ((gridClient.PageSize * gridClient.CurrentPageIndex) + e.Item.ItemIndex + 1) & "' ")
                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(2).ToolTip = "Edit Item"

            Else

                e.Item.Cells(2).Attributes.Remove("onclick")
                e.Item.Cells(2).Attributes.Remove("onMouseOver")
                e.Item.Cells(2).ToolTip = ""

            End If

            ' Text longer than 25 characters is cut to 22 characters plus "...", which gives 25,
            ' and the full text goes in the tooltip.
            If e.Item.Cells(6).Text.Length > 25 Then
                e.Item.Cells(6).ToolTip = e.Item.Cells(6).Text
                e.Item.Cells(6).Text = e.Item.Cells(6).Text.Substring(0, 22) + "..."
            End If

        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim() <> "" Then

                ' Selected items are included here, unlike the block above, so a highlighted row
                ' can still be added to or removed from the multi-selection.
                ' JavaScriptStringEncode keeps quotes in the ID from breaking the script string.
                e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & HttpUtility.JavaScriptStringEncode(e.Item.Cells(2).Text) & "',event,false);")
                e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ClientID & "','" & HttpUtility.JavaScriptStringEncode(e.Item.Cells(2).Text) & "',event,true);")
                e.Item.Style("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"

            Else

                e.Item.Attributes.Remove("onclick")
                e.Item.Attributes.Remove("onMouseOver")
                e.Item.ToolTip = ""

            End If

        End If
        ' Runs for every item type, headers included. Cell 6 is compared in upper case against
        ' INACTIVE.
        If e.Item.Cells(6).Text.ToUpper() = "INACTIVE" Then
            e.Item.ToolTip = "InActive"
            e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128)
            e.Item.Font.Italic = True
        End If
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The confirm runs on the client first. Cancelling it stops the postback, so
            ' gridClient_DeleteCommand never fires.
            CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this Client?');")
            If Not Session("AllowDelete_Client") Then
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), LinkButton).ToolTip = "Delete disabled due to security reason"
            End If
            ' Runs one count query for each bound row. The expand image is set to plus only when
            ' the client has projects.
            If gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ClientID = '" & fp_EscapeSql(Trim(e.Item.Cells(2).Text)) & "';", CType(Session("cnGlobal"), OleDbConnection), "Double") > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
            End If
            If e.Item.Cells(2).Text = "&nbsp;" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            End If
            If (CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif") Or (CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif") Then

                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Reruns the saved session SQL for the new page, so the current sort and find condition carry
    ''' over. The Catch swallows errors from stale postback arguments.
    ''' </summary>
    Private Sub gridClient_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridClient.PageIndexChanged

        Try

            Me.gridClient.CurrentPageIndex = e.NewPageIndex
            Session("clie_PageNumber") = e.NewPageIndex
            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(e.NewPageIndex), CShort(Me.ddRows.SelectedValue), Session("MaximumRecords"), False)
            fp_BindGrid(gridClient, f_dt)
            gridClient.SelectedIndex = -1
        Catch
            'suppress postbackargument error
        End Try

    End Sub

    ''' <summary>
    ''' Wired from the markup. The selected project ID from cell 2 is kept in ViewState, and the
    ''' client entry is cleared.
    ''' </summary>
    Sub gridClientChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        Me.ViewState("ProjectIDfromGrid") = ""
        Me.ViewState("ClientIDfromGrid") = ""
        Me.ViewState("ProjectIDfromGrid") = CType(sender, DataGrid).SelectedItem.Cells(2).Text

    End Sub

    ''' <summary>
    ''' A new page size makes the old page index meaningless, so the grid goes back to page 0 before
    ''' the new size is saved and the grid is reloaded.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        '; Refresh Grid Data

        Try
            gridClient.CurrentPageIndex = 0
            Me.gridClient.PageSize = Me.ddRows.SelectedValue
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_CLIENT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))

            fp_PopulateClientGrid(gridClient.CurrentPageIndex)
            gridClient.SelectedIndex = -1
        Catch
            '; Suppress postbackargument error
        End Try

    End Sub

    ''' <summary>
    ''' Builds the ORDER BY from the clicked column, saves it as the user's default sort, and
    ''' rebinds page CurrentPageIndex.
    ''' </summary>
    Private Sub gridClient_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClient.SortCommand

        Dim ls_Sort As String

        ''; Do the sort
        Try

            ' The direction toggles only when the same column is clicked again. A new column
            ' always starts ASC, and fs_ClieLastSortOrder is reset to ASC.
            If (Session("fs_ClieLastSortField") = e.SortExpression.ToString()) Then
                'If the last sort was performed on the same field then toggle between Descending and Ascending order
                If (Session("fs_ClieLastSortOrder") = "ASC") Then
                    ls_Sort = "Client." + e.SortExpression.ToString() & " DESC"
                    Session("fs_ClieLastSortOrder") = "DESC"
                Else
                    ls_Sort = "Client." + e.SortExpression.ToString() & " ASC"
                    Session("fs_ClieLastSortOrder") = "ASC"
                End If
            Else
                'If the last sort was performed on a diferent field then do ascending sort
                ls_Sort = "Client." + e.SortExpression.ToString() & " ASC"
                Session("fs_ClieLastSortOrder") = "ASC"
            End If

            ' The sorted column is also the one FindID searches, and the prompt below tells the
            ' user which column that is.
            Session("ClieSortField") = "Client." + e.SortExpression.ToString()

            Select Case CStr(Session("ClieSortField"))

                Case "Client.ClientCompany"

                    txtFind.Text = "Search Company"

                Case "Client.ClientLName"

                    txtFind.Text = "Search Last Name"

                Case "Client.ClientFName"

                    txtFind.Text = "Search First Name"

                Case Else

                    txtFind.Text = "Search ID"

            End Select

            'Get the last sort order
            Session("fs_ClieOrderBy") = " ORDER BY " & ls_Sort

            ' The stored find condition is kept when sorting. If it now returns no rows, the query
            ' is rebuilt from the select and order alone, which drops the find filter.
            Session("fs_CliesSQL") = Session("fs_ClieSelect") & Session("fs_ClieWhere") & Session("fs_ClieOrderBy") & ";"
            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(gridClient.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)

            If f_dt.Rows.Count = 0 Then
                Session("fs_CliesSQL") = Session("fs_ClieSelect") & Session("fs_ClieOrderBy") & ";"
                f_dt = Nothing
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(gridClient.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)

            End If

            fp_BindGrid(gridClient, f_dt)

            Session("fs_ClieLastSortField") = e.SortExpression.ToString()
            gridClient.SelectedIndex = -1

            ' Only the column and direction are saved. fp_GetClientSettings puts "ORDER BY " in
            ' front of them on the next first load.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_GRID_SORTFLD", ls_Sort, True, Session("gs_UserID").ToUpper)
            SetGridEditMode()
            gridClient.SelectedIndex = -1
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Returns the position of the first of the first grdpagesize rows whose cell 1 text equals
    ''' CliID. grdpagesize must not exceed the number of rendered items, or Items throws.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer

        Dim fi_ctr As Integer

        For fi_ctr = 0 To grdpagesize - 1
            If CliID = gridClient.Items(fi_ctr).Cells(1).Text Then
                Return fi_ctr
            End If
        Next

    End Function

#End Region

#Region "Toolbar Clicks for Picn"
    ''' <summary>
    ''' Puts the session into new-client mode with no client ID, for the edit page that lnkNew_Click
    ''' opens next.
    ''' </summary>
    Private Sub fp_ClickNew()

        Try
            Session("ClientMode") = "New"
            Session("cClientID") = ""
            gridClient.SelectedIndex = -1
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Saves the display settings first, because the registered script navigates away. The two
    ''' cached tables are removed from session.
    ''' </summary>
    Private Sub fp_NavigateToHome()

        fp_SaveDisplaySettings()
        MyBase.gf_GetReportsDirectory()
        On Error Resume Next
        f_dt = Nothing
        Session.Remove("cProjectTableAjax")
        Session.Remove("cEmployeeTableAjax")

        Page.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
#End Region

#Region "Delete Method"

    ''' <summary>
    ''' Refuses the delete while any project still references the client and shows a modal
    ''' explaining why. Otherwise it deletes the client, logs the action, and on a 0 return from
    ''' gf_DeleteRecord reloads the current page and records the ID change.
    ''' </summary>
    Private Sub fp_DeleteCP(Optional ByVal ClientID As String = "")

        Dim fi_Exists As Short
        Dim fi_RowsAffected As Short = 0
        '-----------------------------------------------------------------------------------------------------------------''

        Session("cClientID") = ClientID
        Try

            ' The project count is the only dependency checked before gf_DeleteRecord is called.
            fi_Exists = gf_ExecuteQueryScalar("SELECT Count(*) FROM Project WHERE ClientID = '" & fp_EscapeSql(Trim(Session("cClientID"))) & "';", CType(Session("cnGlobal"), OleDbConnection), "Double")

            If fi_Exists > 0 Then
                '; Deletion not allowed
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> " & _
                "BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','You cannot delete this " & Session("Client_CustomLabel") & ". " & _
                 "There are " & Session("gs_Project_CusLabels_0") & "(s) associated with this " & Session("Client_CustomLabel") & ". " & _
                 "You must delete the associated " & Session("gs_Project_CusLabels_0") & _
                 "(s) prior to deleting the " & Session("Client_CustomLabel") & " information.'); </script>")

            Else

                '; No dependents. Process deletion
                fi_RowsAffected = gf_DeleteRecord(CStr(Session("cClientID")), "ClientID", "Client", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
                Try
                    ' An event log failure is swallowed so that it cannot undo or hide a delete
                    ' that has already run.
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Delete", Session("cClientID"))
                Catch
                End Try
                If fi_RowsAffected = 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                    ' Reruns the saved SQL so that the grid and the row ID session table drop the
                    ' deleted client without losing the sort or find.
                    f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), CShort(gridClient.CurrentPageIndex), CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)

                    fp_RefreshGrid(f_dt, , gridClient.CurrentPageIndex, True)
                    gridClient.SelectedIndex = -1

                    ' '' Changes ID Trail (Common Function)
                    gp_ChangeIDHistoryAddRecord(1, "Client", ClientID, ClientID, Session("gs_UserID").ToString)


                    '; Update the hashtable
                    fp_CopyCliIDToHastable(f_dt)
                End If
            End If

        Catch '; Whenever theres an error assume the project is already existing.
        Finally
            fi_RowsAffected = 0
            fi_Exists = 0

        End Try

    End Sub

#End Region

#Region "Find Method"

    ''' <summary>
    ''' Doubles single quotes so that a value can sit inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil. Appending "" turns Nothing or DBNull into an empty string.
    ''' </summary>
    Private Function fp_EscapeSql(ByVal pValue As Object) As String
        Return CStr(pValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Searches the last sorted column with LIKE '%text%' and rebuilds the grid at page 0. When no
    ''' row matches, the grid is left as it was and a message is shown.
    ''' </summary>
    Private Sub FindID()

        Dim fi_Exists As Integer
        Dim fi_RecCnt As Short
        '-----------------------------------------------------------------------------------------------------------------''

        Try

            ' With no sort yet this session, the search falls back to the ClientID column.
            If Session("ClieSortField") = "" Then
                Session("ClieSortField") = "Client." & "ClientID"
            End If

            If Not (txtFind.Text = "") Then
                ' With the active filter on, the saved select already ends in WHERE
                ' Status='Active', so the condition must start with AND. Otherwise it starts the
                ' WHERE clause.
                If (chk_Status.Checked) Then
                    Session("fs_ClieWhere") = " AND (" & Session("ClieSortField") & " Like '%" & fp_EscapeSql(txtFind.Text.Trim) & "%') "
                Else
                    Session("fs_ClieWhere") = " WHERE (" & Session("ClieSortField") & " Like '%" & fp_EscapeSql(txtFind.Text.Trim) & "%') "
                End If

            Else
                ' An empty box clears the condition, so Find then lists every row of the base
                ' query again.
                Session("fs_ClieWhere") = ""
            End If

            ' This count uses the same select and search condition as the grid query, and it
            ' alone decides whether the grid is reloaded.
            fi_Exists = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM (" & Session("fs_ClieSelect") & Session("fs_ClieWhere") & ") CT", CType(Session("cnGlobal"), OleDbConnection), "Double")

            If fi_Exists > 0 Then
                fi_RecCnt = 0
                gridClient.VirtualItemCount = fi_Exists
                ' The find condition is saved in session, so later paging and sorting keep the
                ' filtered set.
                Session("fs_CliesSQL") = Session("fs_ClieSelect") & Session("fs_ClieWhere") & Session("fs_ClieOrderBy") & ";"
                gridClient.CurrentPageIndex = 0
                f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CliesSQL"), 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                If Not (f_dt.Rows Is Nothing) Then
                    If f_dt.Rows.Count > 0 Then
                        fi_RecCnt = f_dt.Rows.Count
                    End If
                End If
                If fi_RecCnt = 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                End If
                fp_RefreshGrid(f_dt, , gridClient.CurrentPageIndex, True)
                gridClient.SelectedIndex = -1
            Else
                ' With no match, the pager gets a count of 1 instead of 0 while the current rows
                ' stay on screen.
                fi_Exists = 1
                gridClient.VirtualItemCount = fi_Exists
                gridClient.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

        Catch '; No link should be established.
        End Try

    End Sub

    ''' <summary>
    ''' The click only starts FindID. All search logic and messages are there.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click

        ''; Find the clientID

        FindID()

    End Sub
#End Region


#Region "Events for Toolbar buttons"
    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ClientMode") = ""
    End Sub
    ''' <summary>
    ''' Settings are saved before the redirect, because Response.Redirect ends this response.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_SaveDisplaySettings()
        fp_ClickNew()
        Response.Redirect("Client_Edit.aspx")

    End Sub
    ''' <summary>
    ''' Selects the first grid row. gridClient_SortCommand calls this and then clears the selection
    ''' again.
    ''' </summary>
    Private Sub SetGridEditMode()
        gridClient.SelectedIndex = 0
    End Sub
#End Region

#Region "Display ChangedEvents"
    ''' <summary>
    ''' Reloads from page 0 because the row count changes, then saves the checkbox as "1" or "0" for
    ''' fp_GetClientSettings.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        gridClient.CurrentPageIndex = 0
        fp_PopulateClientGrid(gridClient.CurrentPageIndex)
        gridClient.SelectedIndex = -1
        If chk_Status.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub


#End Region

#Region "Fetch Groups"
    ''' <summary>
    ''' Builds one combined ID column, "CGID |. name |. inactive flag", with the concatenation
    ''' syntax of the provider. The SQL branch uses + and coalesce and maps IsInActive '-1' to '-1'
    ''' and anything else to '0'. The other branch uses &amp;.
    ''' </summary>
    Private Sub fp_GetClientGroups()
        Dim ls_Groups As String = String.Empty
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_Groups = "SELECT  CGID + ' |. ' +coalesce(CGName,'') + ' |. ' + " + _
            "(CASE WHEN ClientGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, " + _
            "CGName AS NAME from ClientGroup;"

        Else
            ls_Groups = "SELECT  CGID & "" |. ""  & CGName& "" |. ""  & IsInActive AS ID, " + _
                "CGName AS NAME from ClientGroup;"
        End If


        Try

            ' A failed load is swallowed, which leaves any group table already in session in
            ' place.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Groups, 0, 100, CInt(Session("MaximumRecords")), False)

            Session("ClientGroupDataTable") = dt
        Catch ex As Exception
        Finally
        End Try


    End Sub
#End Region

#Region "Reports"
    ''' <summary>
    ''' Prints the report file under the session reports path. With the active filter on, the
    ''' selection formula keeps rows with Status Active or Main, so Main clients appear in reports
    ''' even though the grid filter tests only for Active.
    ''' </summary>
    Private Sub fp_PrintReport(ByVal reportName As String)

        Dim fs_ReportsPath, fs_SelectionFormula As String

        fs_ReportsPath = Session("ReportsPath") & reportName
        fs_SelectionFormula = ""

        If chk_Status.Checked Then
            fs_SelectionFormula = "({Client.Status}='Active' OR {Client.Status}='Main')"
        End If
        gp_PrintReportWithFilters(fs_ReportsPath, fs_SelectionFormula, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Each print link passes a path relative to the reports folder, including its subfolder, to
    ''' fp_PrintReport. All of them share the same status filter.
    ''' </summary>
    Private Sub lnkPrintClientDetailList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientDetailList.Click

        fp_PrintReport("\Client\Client List(detail).rpt")

    End Sub

    Private Sub lnkPrintClientList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientList.Click

        fp_PrintReport("\Client\Client List.rpt")

    End Sub

    Private Sub lnkPrintClientWorkInHand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientWorkInHand.Click

        fp_PrintReport("\Billing\Work In Hand By Client(dd).rpt")

    End Sub

    Private Sub lnkPrintClientInvRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientInvRegister.Click

        fp_PrintReport("\Billing\Invoice Register by Client-Master Project.rpt")

    End Sub

    Private Sub lnkPrintClientGraphServices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientGraphServices.Click

        fp_PrintReport("\Billing\Graph Services By Client.rpt")

    End Sub

    Private Sub lnkPrintClientTranDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientTranDetails.Click

        fp_PrintReport("\Client\Client Transaction Details.rpt")

    End Sub

    Private Sub lnkPrintClientRetainerStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientRetainerStatus.Click

        fp_PrintReport("\Payment\Retainer status by client.rpt")

    End Sub

    Private Sub lnkPrintClientTESummary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintClientTESummary.Click

        fp_PrintReport("\TimeExpense\Time & Expense Summarized By Client(dd).rpt")

    End Sub

#End Region

End Class
