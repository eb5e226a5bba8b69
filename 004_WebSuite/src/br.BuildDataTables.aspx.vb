Imports System.Data.OleDb
Imports BQTimeLock2015Netx64

Partial Public Class br
    Inherits BasePage

    ''' <summary>
    ''' Builds the single-column "ID" lookup table for the auto-complete boxes, picking a query by
    ''' pTableName. Each query joins key and name as "key |. name". A name that matches no case
    ''' returns the empty new DataTable. Every query runs through gf_GetDataTable on the session
    ''' connection, with the session's MaximumRecords as the row cap.
    ''' </summary>
    Private Function ff_Build_DataTables(ByVal pTableName As String) As DataTable
        'BUILD A DATATABLE FOR POPULATING THE AUTO COMPLETE TEXTBOX
        Dim lsSQL As String = String.Empty
        Dim ldt As New DataTable
        Dim lcnTemp As OleDbConnection
        ' The filter checkbox decides whether the saved per-user filter lists below are added to
        ' the query.
        Dim lb_UseFilter As Boolean = chkFilters.Checked
        Dim ls_EmpID As String = UCase(Session("gs_UserID"))
        Dim li_MaxRows As Integer = Session("MaximumRecords")
        Dim ls_EmployeeFilter As String
        Dim lsCurProvider As String = UCase(Session("gs_DataProvider"))

        ' The shared connection comes from session state, so this method neither opens nor closes
        ' it.
        lcnTemp = Session("cnGlobal")
        Select Case pTableName
            Case "ProjectManager"
                lsSQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                ' WHERE is opened here so every later condition can be appended with a leading
                ' AND.
                lsSQL &= "WHERE IsSub=0 "

                'CHECK SECURITY SUB-FILTER
                If Session.Item("gs_EmpFilter") <> "" Then
                    ' The stored security filter carries table prefixes from other queries.
                    ' Stripping "ExpenseLog." and "TimeEntry." leaves bare column names that fit
                    ' the Employee table. It is appended directly after the WHERE clause.
                    ls_EmployeeFilter = (Session.Item("gs_EmpFilter") & "")
                    ls_EmployeeFilter = ls_EmployeeFilter.Replace("ExpenseLog.", "")
                    ls_EmployeeFilter = ls_EmployeeFilter.Replace("TimeEntry.", "")
                    lsSQL += ls_EmployeeFilter
                End If

                If lb_UseFilter = True Then
                    'CONDITIONAL FILTER BASED ON USER SELECTION
                    Session("fs_EmployeeFilterList") = gf_GetSettings(lcnTemp, "EMP_FILTERS", "", True, ls_EmpID)
                    If Session("fs_EmployeeFilterList") <> "" Then
                        lsSQL += "AND (EmployeeID IN(" & Session("fs_EmployeeFilterList") & ")) "
                    End If
                End If

                ' A user who may not bill for other managers sees only their own employee row.
                ' Quotes in the user ID are doubled so it stays one SQL string literal.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    lsSQL = lsSQL & " AND EmployeeID = '" & Replace(Session("gs_UserID").ToString, "'", "''") & "' "
                End If

                ' A missing sort field falls back to the key column and is written back to
                ' session, so later calls reuse it.
                If Session("BR_EmployeeListSortField") = "" Then Session("BR_EmployeeListSortField") = "EmployeeID"
                lsSQL += "ORDER BY " & Session("BR_EmployeeListSortField") & ";"

                ldt = gf_GetDataTable(lcnTemp, lsSQL, 0, 10, li_MaxRows, True)

            Case "Project"
                lsSQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project "

                ' For secured non-supervisor users, unless employee control is skipped, the inner
                ' join to EmployeeControl rows with ControlType 1 limits the list to projects
                ' assigned to the user.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsSQL += " ON Project.ProjectID = EC.ControlID "
                End If

                ' Only projects that are Active or have SelectionFlag -1 are listed.
                lsSQL += " WHERE (ProjectStatus = 'Active' OR SelectionFlag = -1) "

                If lb_UseFilter = True Then
                    'CONDITIONAL FILTER BASED ON USER SELECTION
                    Session("fs_ProjectFilterList") = gf_GetSettings(lcnTemp, "PROJ_FILTERS", "", True, ls_EmpID)
                    Dim targetString As String = Session("fs_ProjectFilterList")
                    ' A trailing comma would produce "IN(A,B,)", so it is trimmed before use. For
                    ' example, "A,B," becomes "A,B", and the trimmed value is saved back to
                    ' session.
                    If targetString.EndsWith(",") Then
                        targetString = targetString.Substring(0, targetString.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = targetString
                    If Session("fs_ProjectFilterList") <> "" Then
                        lsSQL += "AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                    End If
                End If

                If Session("BR_ProjectListSortField") = "" Then Session("BR_ProjectListSortField") = "ProjectID"
                lsSQL += "ORDER BY " & Session("BR_ProjectListSortField") & ";"
                ldt = gf_GetDataTable(lcnTemp, lsSQL, 0, 10, li_MaxRows, True)

            Case "Client"
                ' Jet has no two-argument ISNULL, so IIF(ISNULL(...)) swaps a null company for an
                ' empty string. The other provider uses ISNULL(col,''). Either way a null company
                ' does not make the whole concatenated ID null.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    lsSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If
                ' Clients are limited to those owning at least one project the user controls,
                ' through a distinct set of client IDs taken from those projects.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsSQL += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    lsSQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    lsSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsSQL += "ON Project.ProjectID = EC2.ControlID) EC "
                    lsSQL += "ON Client.ClientID = EC.ClientID "
                End If
                If lb_UseFilter = True Then
                    'CONDITIONAL FILTER BASED ON USER SELECTION
                    Session("fs_ClientFilterList") = gf_GetSettings(lcnTemp, "CLIENT_FILTERS", "", True, ls_EmpID)
                    If Session("fs_ClientFilterList") <> "" Then
                        ' The client query has no WHERE before this point, so the filter opens one
                        ' here.
                        lsSQL += " WHERE (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) "
                    End If
                End If
                '=================================================================================

                If Session("giBR_SkipEmployeeControl") = True Then
                    ' When employee control is skipped and the user may not bill for other
                    ' managers, the query built above is replaced. The new query lists clients of
                    ' projects the user manages, excluding 'Main' status projects, and has no
                    ' ORDER BY. Otherwise only the sort is appended. When employee control is not
                    ' skipped, neither branch runs, so no ORDER BY is added.
                    If Session("AllowBillOtherMgrs_BR") = False Then
                        If lsCurProvider = "JET" Then
                            ' Jet concatenates with &, the other provider with +.
                            lsSQL = "SELECT DISTINCT(Client.ClientID & ' |. ' & Client.ClientCompany)  as ID "
                        Else
                            lsSQL = "SELECT DISTINCT(Client.ClientID + ' |. ' + Client.ClientCompany)  as ID "
                        End If
                        lsSQL += " FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID  "
                        lsSQL = lsSQL & " WHERE Project.EmployeeID ='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' AND Project.ProjectStatus <> 'Main' "
                    Else
                        If Session("BR_ClientListSortField") = "" Then Session("BR_ClientListSortField") = "ClientID"
                        ' The sort column is prefixed with "Client." because the query may also
                        ' join Project.
                        lsSQL += "ORDER BY Client." & Session("BR_ClientListSortField") & ";"
                    End If
                End If

                ldt = gf_GetDataTable(lcnTemp, lsSQL, 0, 10, li_MaxRows, True)
            Case "ClientGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Null names are handled the same way as in the Client case.
                    lsSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    lsSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If


                If Session("fs_CGListSortField") = "" Then Session("fs_CGListSortField") = "CGID"
                lsSQL += "ORDER BY " & Session("fs_CGListSortField") & ";"

                ldt = gf_GetDataTable(lcnTemp, lsSQL, 0, 10, li_MaxRows, True)
            Case "ProjectGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    lsSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If

                If Session("fs_PGListSortField") = "" Then Session("fs_PGListSortField") = "PGID"
                lsSQL += "ORDER BY " & Session("fs_PGListSortField") & ";"
                ldt = gf_GetDataTable(lcnTemp, lsSQL, 0, 10, li_MaxRows, True)
            Case "ProjectManagerGroup"
                If lsCurProvider = "JET" Then
                    ' Jet concatenates with &, the other provider with +.
                    lsSQL = "SELECT EGID & ' |. ' & EGName  as ID FROM EmployeeGroup "
                Else
                    lsSQL = "SELECT EGID + ' |. ' + EGName  as ID FROM EmployeeGroup "
                End If


                If Session("fs_PMGListSortField") = "" Then Session("fs_PMGListSortField") = "EGID"
                lsSQL += "ORDER BY " & Session("fs_PMGListSortField") & ";"
                ldt = gf_GetDataTable(lcnTemp, lsSQL, 0, 10, li_MaxRows, True)
        End Select

        Return ldt

    End Function

    ''' <summary>
    ''' Loads the auto-complete source for the chosen view into session "BRTableAjax". The filter
    ''' link is shown only for the client, project and project manager views. Index 7 builds a list
    ''' of compensation types in memory instead of querying.
    ''' </summary>
    Private Sub fp_FillFromToAjaxText()
        ' Twelve fixed compensation type names, indices 0 to 11. They are sorted alphabetically so
        ' the list shows in order.
        Dim lsarr(11) As String
        Dim dt As DataTable = Nothing
        Dim dr As DataRow
        lsarr(0) = "Fixed"
        lsarr(1) = "Hourly"
        lsarr(2) = "Hourly Not to Exceed"
        lsarr(3) = "Marketing"
        lsarr(4) = "Overhead"
        lsarr(5) = "Percentage"
        lsarr(6) = "Recurring"
        lsarr(7) = "Recurring With Cap"
        lsarr(8) = "Recurring + Expense"
        lsarr(9) = "Cost + Percentage"
        lsarr(10) = "Cost + Fixed Fee"
        lsarr(11) = "Recurring + Hourly" 'TFS12216
        System.Array.Sort(lsarr)

        Session("ViewBy") = cmbViewBy.SelectedIndex
        ' The link is hidden first, so only the cases that set it back to True show it.
        lnkFilter.Visible = False
        Select Case cmbViewBy.SelectedIndex
            Case 0
                dt = ff_Build_DataTables("Client")
                lnkFilter.Visible = True
            Case 1
                lnkFilter.Visible = True
                dt = ff_Build_DataTables("Project")
            ' Indices 2 and 6 both load the project manager list.
            Case 2, 6
                dt = ff_Build_DataTables("ProjectManager")
                lnkFilter.Visible = True
            Case 3
                dt = ff_Build_DataTables("ClientGroup")
            Case 4
                dt = ff_Build_DataTables("ProjectGroup")
            Case 5
                dt = ff_Build_DataTables("ProjectManagerGroup")
            Case 7  ' TFS8447
                ' A one-column table with an "ID" column matches the shape of the query results,
                ' so consumers read the same column name.
                Dim loCol As New DataColumn
                Dim li As Short

                dt = New DataTable
                dt.Columns.AddRange(New DataColumn() {loCol})
                dt.TableName = "WS"
                loCol.Caption = "ID"
                loCol.ColumnName = "ID"

                For li = 0 To UBound(lsarr)  'All Compensation Types
                    dr = dt.NewRow
                    dr("ID") = lsarr(li)
                    dt.Rows.Add(dr)
                Next
                ' AcceptChanges marks the added rows as unchanged.
                dt.AcceptChanges()
                loCol = Nothing
        End Select

        ' An index outside 0 to 7 matches no case and leaves dt as Nothing, which is stored as is.
        Session("BRTableAjax") = dt

        ' The ID-list links are only ever made visible here, never hidden.
        If cmbViewBy.SelectedIndex <> 7 Then ' TFS8447
            lnkListIDFrom.Visible = True
            lnkListIDTo.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Saves view, period, ID range and date range per user under BR_DisplaySettings as one " .|
    ''' "-delimited string. fp_GetLastUserInfo splits it back in the same order. Any exception is
    ''' swallowed, so a failed save does not stop the page.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lsValue As String
        Dim ls_UserID As String
        Try
            ls_UserID = Session("gs_UserID").ToUpper
            ' For example, view 1, period 2, IDs A and Z and empty dates give "1 .| 2 .| A .| Z .|
            ' .| ".
            lsValue = cmbViewBy.SelectedIndex & " .| "
            lsValue &= cmbPeriod.SelectedIndex & " .| "
            lsValue &= txtIDFrom.Text & " .| "
            lsValue &= txtIDTo.Text & " .| "
            lsValue &= txtDateFrom.Text & " .| "
            lsValue &= txtDateTo.Text
            gf_WriteSettings(Session("cnGlobal"), "BR_DisplaySettings", lsValue, True, ls_UserID)
        Catch loException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores the saved display settings only when employee control is skipped and billing for
    ''' other managers is allowed. On Error Resume Next makes a bad stored value skip that one
    ''' assignment and move on.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim lsValue As String
        Dim arr() As String
        Dim ls_UserId As String = UCase(Session("gs_UserID"))
        If Session("giBR_SkipEmployeeControl") = True And Session("AllowBillOtherMgrs_BR") = True Then
            ' The default "0" splits into a single element, so nothing is restored for a user with
            ' no saved settings.
            lsValue = gf_GetSettings(Session("cnGlobal"), "BR_DisplaySettings", "0", True, ls_UserId)
            arr = Split(lsValue, " .| ")
            ' At least four fields are required. The six fields are read in the order
            ' fp_SaveDisplaySettings wrote them.
            If UBound(arr) > 2 Then
                cmbViewBy.SelectedIndex = arr(0)
                cmbPeriod.SelectedIndex = arr(1)
                txtIDFrom.Text = arr(2)
                txtIDTo.Text = arr(3)
                txtDateFrom.Text = arr(4)
                txtDateTo.Text = arr(5)
            End If
        End If
    End Sub

End Class
