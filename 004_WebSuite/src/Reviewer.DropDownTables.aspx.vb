' Builds the lookup tables behind the reviewer page's From/To text boxes and sets up how those
' boxes behave in the browser. One function picks a SQL query for each kind of table and adapts
' its null handling to the JET provider or to other providers. It narrows the query by manager
' visibility and the user's saved filter lists, runs it through gf_GetDataTable, and for most
' kinds keeps the result in Session("RevEmpTable"). The key-up script on both text boxes names
' that same RevEmpTable key. Changing the view-by combo refills the combos and reloads the grid,
' and PreRender attaches the client attributes again on every request.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.UI

Partial Public Class Reviewer
    Inherits BasePage

#Region " Local Function & Procedures "
    '-- build a datatable for the ID/ Name fields of drop-down combos for employees, clients, projects and groups
    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, _
                             ByVal pUserID As String, ByVal MaxRecords As Integer, _
                             ByVal pDataProvider As String, _
                             ByRef CN As OleDbConnection) As DataTable

        Dim strSQL As String = String.Empty
        Dim dt As New DataTable
        Dim drw As DataRow
        Dim tmpFilterList As String
        Dim tmpFilterListProj As String

        ' pTableName is matched exactly and is case-sensitive. Any other name falls through to
        ' Return Nothing, so callers must handle a null table.
        Select Case pTableName
            Case "AllEmpAndVen"
                ' JET has no two-argument ISNULL, so it maps null to empty with
                ' IIF(ISNULL(x),'',x), while other providers use ISNULL(x,''). A null name part
                ' would otherwise make the whole concatenated ID null.
                If pDataProvider = "JET" Then
                    ' Each ID joins its parts with ' |. '. For example, EmployeeID E01 with last
                    ' name Doe, a null first name and IsSub -1 gives 'E01 |. Doe |.  |. VEN'.
                    strSQL = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID, " & _
                             "EmpLName,EmpFName, EmpMI " & _
                             "FROM Employee " & _
                             "Where Status = 'Active' "
                Else
                    strSQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'') + ' |. ' + " & _
                                     "(CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID , " & _
                             "EmpLName,EmpFName, EmpMI " & _
                             "FROM Employee " & _
                             "Where Status = 'Active' "
                End If

                ' When the reviewer may see only managed staff, rows are limited to employees
                ' whose EmpManager is the current user, plus the user's own record. Single quotes
                ' in the user ID are doubled so the ID stays one SQL string literal.
                If Me.ViewState("giAllowViewManagedOnlyRevwr") = True Then
                    strSQL += " AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR  EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If

                ' EMP_FILTERS is the user's saved employee list, read by upper-cased user ID
                ' through the session's cnGlobal connection rather than CN. It is placed verbatim
                ' inside IN(...), so its entries must already be SQL literals.
                tmpFilterList = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' A trailing comma would leave IN(...) with an empty last item, so it is cut off:
                ' 'A','B', becomes 'A','B'.
                If tmpFilterList.EndsWith(",") Then
                    tmpFilterList = tmpFilterList.Substring(0, tmpFilterList.Length - 1)
                End If

                ' The filter is added only when FiltersOn is set and the list is non-empty,
                ' because an empty IN() is not valid SQL.
                If FiltersOn AndAlso tmpFilterList <> "" Then
                    strSQL = strSQL & "AND EmployeeID IN(" & tmpFilterList & ") "
                End If

                ' Every earlier fragment ends in a space, so ORDER BY can be appended directly.
                strSQL = strSQL & "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                '-- include SUPERVISOR items as the last acceptable entry for EMP type selection
                If cmbViewBy.Text = "Approved By" Then
                    drw = Nothing
                    drw = dt.NewRow
                    drw(0) = "SUPERVISOR"
                    dt.Rows.Add(drw)
                End If

                ' Storing the table under RevEmpTable replaces whatever table an earlier call
                ' built for another kind.
                Session("RevEmpTable") = dt
                Return dt

            ' Non-vendors only (isSub = 0). The ID has no EMP/VEN suffix, so it has three parts
            ' instead of four.
            Case "EmpOnly"
                If pDataProvider = "JET" Then
                    strSQL = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, " & _
                             "EmpLName,EmpFName, EmpMI " & _
                             "FROM Employee " & _
                             "Where Status = 'Active' "
                Else
                    strSQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , " & _
                             "EmpLName,EmpFName,EmpMI " & _
                             "FROM Employee " & _
                             "Where Status = 'Active' "
                End If
                strSQL = strSQL & "AND((isSub = 0)) "

                If Me.ViewState("giAllowViewManagedOnlyRevwr") = True Then
                    strSQL += " AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR  EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If

                tmpFilterList = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If tmpFilterList.EndsWith(",") Then
                    tmpFilterList = tmpFilterList.Substring(0, tmpFilterList.Length - 1)
                End If
                If FiltersOn AndAlso tmpFilterList <> "" Then
                    strSQL = strSQL & "AND EmployeeID IN(" & tmpFilterList & ") "
                End If
                strSQL = strSQL & "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)

                Session("RevEmpTable") = dt
                Return dt

            ' Vendors only (isSub <> 0), with the same three-part ID as EmpOnly.
            Case "VenOnly"
                If pDataProvider = "JET" Then
                    strSQL = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, " & _
                             "EmpLName,EmpFName, EmpMI " & _
                             "FROM Employee " & _
                             "Where Status = 'Active' "
                Else
                    strSQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , " & _
                             "EmpLName,EmpFName,EmpMI " & _
                             "FROM Employee " & _
                             "Where Status = 'Active' "
                End If
                strSQL = strSQL & "AND((isSub <> 0)) "

                If Me.ViewState("giAllowViewManagedOnlyRevwr") = True Then
                    strSQL += " AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR  EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If

                tmpFilterList = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If tmpFilterList.EndsWith(",") Then
                    tmpFilterList = tmpFilterList.Substring(0, tmpFilterList.Length - 1)
                End If
                If FiltersOn AndAlso tmpFilterList <> "" Then
                    strSQL = strSQL & "AND EmployeeID IN(" & tmpFilterList & ") "
                End If
                strSQL = strSQL & "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)

                Session("RevEmpTable") = dt
                Return dt

            ' This branch reads the provider from Session("gs_DataProvider"), upper-cased, not
            ' from pDataProvider. It applies no user filters or manager limit and is not stored in
            ' the session, so RevEmpTable keeps its previous table.
            Case "EmpGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID " & _
                             "FROM EmployeeGroup " & _
                             "WHERE IsVendorGroup=0 and isInactive<>-1 " & _
                             "ORDER BY EGID;"
                Else
                    strSQL = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID " & _
                             "FROM EmployeeGroup " & _
                             "WHERE IsVendorGroup=0 and isInactive<>-1 " & _
                             "ORDER BY EGID;"
                End If
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)

                Return dt

            ' Same as EmpGroup but for vendor groups (IsVendorGroup <> 0). Groups with isInactive
            ' = -1 are dropped.
            Case "VenGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID " & _
                             "FROM EmployeeGroup " & _
                             "WHERE IsVendorGroup<>0 and isInactive<>-1 " & _
                             "ORDER BY EGID;"
                Else
                    strSQL = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID " & _
                             "FROM EmployeeGroup " & _
                             "WHERE IsVendorGroup<>0 and isInactive<>-1 " & _
                             "ORDER BY EGID;"
                End If
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                Return dt

            ' The project ID is ProjectID |. name |. client. Only projects with ProjectStatus
            ' 'Active' are returned, and no manager limit applies.
            Case "Projects"
                If pDataProvider = "JET" Then
                    strSQL = "SELECT ProjectID + ' |. ' + IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + IIF(ISNULL(ClientID),'',ClientID)  as ID, " & _
                             "ProjectName,ClientID, EmployeeID " & _
                             "FROM Project "
                Else
                    strSQL = "SELECT ProjectID + ' |. ' + ISNULL(ProjectName,'') + ' |. ' + ISNULL(ClientID,'')  as ID , " & _
                             "ProjectName,ClientID,EmployeeID " & _
                             "FROM Project "
                End If
                strSQL = strSQL & "WHERE ((ProjectStatus = 'Active')) "

                ' PROJ_FILTERS is read only when FiltersOn is set, and it is trimmed and placed in
                ' IN(...) the same way as the employee list.
                If FiltersOn Then
                    '-- filter the Projects as needed
                    tmpFilterListProj = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If tmpFilterListProj.EndsWith(",") Then
                        tmpFilterListProj = tmpFilterListProj.Substring(0, tmpFilterListProj.Length - 1)
                    End If
                    If tmpFilterListProj <> "" Then
                        strSQL = strSQL & "AND (Project.ProjectID IN(" & tmpFilterListProj & ")) "
                    End If
                End If
                strSQL = strSQL & "ORDER BY ProjectID;"
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            ' Project groups have no user filters and are not stored in the session.
            Case "ProjectGroups"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID " & _
                             "FROM ProjectGroup " & _
                             "WHERE isInactive<>-1 " & _
                             "ORDER BY PGID;"
                Else
                    strSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID " & _
                             "FROM ProjectGroup " & _
                             "WHERE isInactive<>-1 " & _
                             "ORDER BY PGID;"
                End If
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                Return dt

            ' UNION removes duplicate rows, so an employee who is both a BQUser and a web user
            ' appears once. The RIGHT JOIN also keeps WebUsers rows that have no matching
            ' employee, which yields a row with a null ID. This ID is the bare EmployeeID with no
            ' name parts, and it ignores Active status and user filters. The same SQL is used for
            ' every provider, and ORDER BY sorts the combined result.
            Case "AllAssignedEmpAndVen"

                '-- Use combination of "Employee & UserWeb" table and "Employee Only (excluding BQUser == 0)" Table.
                strSQL = " Select  " & _
                         "Employee.EmployeeID AS ID, " & _
                         "Employee.EmpLName,  " & _
                         "Employee.EmpFName,  " & _
                         "Employee.EmpMI " & _
                         "FROM Employee  " & _
                         "where  " & _
                         "Employee.BQUser=-1  " & _
                         "UNION " & _
                         "(SELECT DISTINCT " & _
                         "Employee.EmployeeID AS ID,  " & _
                         "Employee.EmpLName, " & _
                         "Employee.EmpFName, " & _
                         "Employee.EmpMI  " & _
                         "FROM Employee " & _
                         "RIGHT JOIN WebUsers ON " & _
                         "Employee.EmployeeID  = WebUsers.EmployeeID" & _
                         ")" & _
                         "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)

                Session("RevEmpTable") = dt
                Return dt

            ' This returns three columns: IDNAME, ID and Name. Any status other than 'Inactive'
            ' passes the filter. There is no ORDER BY, so the database decides the row order.
            Case "Client"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS IDNAME," & _
                             "Client.ClientID as ID,ClientCompany as Name " & _
                             "FROM Client "
                Else
                    strSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS IDNAME," & _
                             "Client.ClientID as ID,ClientCompany as Name " & _
                             "FROM Client "
                End If
                strSQL = strSQL & " WHERE status <> 'Inactive' "
                ' CLIENT_FILTERS is read only when FiltersOn is set, and it is trimmed and placed
                ' in IN(...) like the other lists.
                If FiltersOn Then
                    '-- filter the Clients as needed
                    tmpFilterList = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If tmpFilterList.EndsWith(",") Then
                        tmpFilterList = tmpFilterList.Substring(0, tmpFilterList.Length - 1)
                    End If
                    If tmpFilterList <> "" Then
                        strSQL = strSQL & "AND (Client.ClientID IN(" & tmpFilterList & ")) "
                    End If
                End If
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            ' Client groups come back with separate ID, NAME and IDNAME columns. Unlike the other
            ' group kinds, they are not filtered by an inactive flag.
            Case "ClientGroups"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "SELECT CGID AS ID,IIF(ISNULL(CGName),'',CGName) AS NAME,CGID + ' |. ' +  IIF(ISNULL(CGName),'',CGName) AS IDNAME " & _
                             "FROM ClientGroup " & _
                             "ORDER BY CGID;"
                Else
                    strSQL = "SELECT CGID AS ID,ISNULL(CGName,'') AS NAME,CGID + ' |. ' +  ISNULL(CGName,'') AS IDNAME " & _
                             "FROM ClientGroup " & _
                             "ORDER BY CGID;"
                End If
                dt = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

        End Select

        ' Reached only when pTableName matches none of the cases above.
        Return Nothing

    End Function

    '-- set a passed date to today's date
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)

        ' SelectedValue takes the number converted to text without padding, so July becomes "7".
        ' Each list needs an item with exactly that value.
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year

    End Sub

#End Region          'Local Functions & Procedures

#Region " Control Event Handlers "

    ''' <summary>
    ''' The steps run in this order: rebuild the From/To choices for the new view, reapply list
    ''' attributes, relabel, then reload the grid from position 0.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged

        fp_FillFromToCombos()
        fp_setListAttributes()
        fp_SetCustomLabelsViewBy()

        fp_PopulateTEReviewerGrid(0, True)
        ' Clears the record of which text box last received keystrokes, which the key-up scripts
        ' set to txtFrom or txtTo.
        HidenFocus.Value = ""

    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers, so these attributes are applied to the controls in
    ''' their final state for this request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        fp_SetControlAttributes()

    End Sub

#End Region         'Control Event Handlers

#Region " Local Sub Routines "

    '-- set controls properties
    Private Sub fp_SetControlAttributes()

        ' On each key-up, GetItems is called with the RevEmpTable key and HidenFocus records which
        ' box is active. Both boxes share one lstMatch list, which each box's blur handler hides.
        txtFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'RevEmpTable',true);document.getElementById('HidenFocus').value='txtFrom';")
        ' Turning off the browser's own autocomplete stops its suggestions from covering lstMatch.
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom');")
        txtTo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'RevEmpTable',true);document.getElementById('HidenFocus').value='txtTo'")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo');")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/reviewer.htm',false)")

        ' Also called from the view-by handler, so list attributes are set both after a view
        ' change and again before rendering.
        fp_setListAttributes()

        '-- if neither TE nor EL printing is allowed ... disable the Print link
        If Session("giTEAllowPrint") = False And Session("giELAllowPrint") = False Then lnkPrint.Enabled = False

        ' The click returns the script's result, so a false result cancels the link's default
        ' action.
        lnkShowFilters.Attributes.Add("onclick", "javascript:return CatchShowFiltersClick(this);")
        ' Memo text is cleaned when the box loses focus, and keystrokes are filtered as they are
        ' typed.
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")
        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")

    End Sub

#End Region     'Local Sub Routines

End Class
