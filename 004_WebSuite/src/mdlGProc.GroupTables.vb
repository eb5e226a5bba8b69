' Adds a newly created record to every group marked as including all members, and loads per-user
' settings into the ASP.NET session. gp_UpdateGroupTables selects the groups whose IncludesAll
' flag is -1 for one record family (activity, expense, employee, vendor, client or project) and
' inserts one detail row per group linking the record to it. gp_GetWebiSettings reads several
' settings and the logged-in user's role into session keys that other pages read later. Both
' routines reach the database through OleDbConnection objects; the settings routine expects the
' session to hold the connection under "cnGlobal" and the user id under "gs_UserID" before it is
' called.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Web

Partial Public Module mdlGProc

#Region " Include AutoNum "

    ''' <summary>
    ''' pID is the key of the record just added, pGroupTable chooses which group family to fill, and
    ''' pDataProvider chooses how the date literal is delimited. A pType of "DELETE" returns without
    ''' changes, while any other value, including the empty default, performs the inserts. Errors
    ''' are handled inside and never reach the caller.
    ''' </summary>
    Public Sub gp_UpdateGroupTables(ByRef pcnGlobal As OleDbConnection, _
                                    ByVal pID As String, _
                                    ByVal pGroupTable As String, _
                                    ByVal pDataProvider As String, _
                             Optional ByVal pType As String = "")

        'If no id passed nothing to do..also can't do anything if no group table name is not found

        If pID.Trim = "" Then Exit Sub
        ' A blank or whitespace-only id or table name stops before any query runs. A table name
        ' that matches none of the cases below also does no work.
        If pGroupTable.Trim = "" Then Exit Sub

        ' Single quotes are doubled so that the id stays inside the quoted SQL literal it is
        ' concatenated into; for example O'Neil becomes O''Neil.
        pID = pID.Replace("'", "''")

        Dim dt As DataTable
        Dim strSQL As String
        Dim i As Integer


        Try

            ' On "DELETE" nothing is removed here, so any detail rows for a deleted record are
            ' left untouched by this routine.
            Select Case pType
                Case "DELETE"
                    Exit Sub

                Case Else
                    Select Case pGroupTable
                        Case Is = "Activity"
                            ' IncludesAll = -1 matches the value Access/Jet stores for True, so
                            ' only groups flagged to include every activity are returned.
                            strSQL = "SELECT AGID FROM ActivityGroup " & _
                                     "WHERE IncludesAll =-1;"
                            dt = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not IsNothing(dt) Then
                                If dt.Rows.Count > 0 Then
                                    For i = 0 To dt.Rows.Count - 1
                                        ' Each detail row gets its own new GUID in braces as its
                                        ' key. LastUpdated is the current local time converted to
                                        ' UTC and then formatted by MakeUSDATE.
                                        strSQL = "INSERT INTO ActivityGroupDetail(AGDetailID, " & _
                                                "ActivityID,AGID,LastUpdated)"

                                        ' The comparison ignores case. For example, "sql" or "Sql"
                                        ' both become "SQL" and wrap the date in single quotes,
                                        ' while any other provider string wraps it in # delimiters
                                        ' as Access expects.
                                        If pDataProvider.ToUpper = "SQL" Then
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                                pID & "','" & _
                                            dt.Rows(i).Item("AGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                        Else
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                                pID & "','" & _
                                            dt.Rows(i).Item("AGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                        End If

                                        ' Each insert runs as its own statement inside the loop.
                                        ' If one fails, control jumps to the Catch, the remaining
                                        ' groups are skipped, and rows already inserted stay in
                                        ' place.
                                        gf_ExecuteQuery(pcnGlobal, strSQL)
                                    Next i
                                End If
                            End If

                        ' Follows the same pattern as activities, using the XGID key and ExpID as
                        ' the record column.
                        Case Is = "Expense"
                            strSQL = "SELECT XGID FROM ExpenseGroup " & _
                                     "WHERE IncludesAll =-1;"
                            dt = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not IsNothing(dt) Then
                                If dt.Rows.Count > 0 Then
                                    For i = 0 To dt.Rows.Count - 1
                                        strSQL = "INSERT INTO ExpenseGroupDetail(XGDetailID, ExpID, XGID, LastUpdated)"

                                        If pDataProvider.ToUpper = "SQL" Then
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                            pID & "','" & _
                                            dt.Rows(i).Item("XGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                        Else
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                            pID & "','" & _
                                            dt.Rows(i).Item("XGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                        End If

                                        gf_ExecuteQuery(pcnGlobal, strSQL)
                                    Next i
                                End If
                            End If

                        ' Employees and vendors share the EmployeeGroup table and are told apart
                        ' by IsVendorGroup. Under SQL comparison rules, a group whose
                        ' IsVendorGroup is NULL matches neither query, because NULL <> -1 is not
                        ' true.
                        Case Is = "Employee", "Vendor"
                            If pGroupTable = "Employee" Then
                                strSQL = "SELECT EGID FROM EmployeeGroup " & _
                                         "WHERE IncludesAll =-1 AND IsVendorGroup <> -1;"
                            Else
                                strSQL = "SELECT EGID FROM EmployeeGroup " & _
                                          "WHERE IncludesAll =-1 AND IsVendorGroup = -1;"
                            End If

                            dt = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not IsNothing(dt) Then
                                If dt.Rows.Count > 0 Then
                                    For i = 0 To dt.Rows.Count - 1
                                        ' Both branches insert into EmployeeGroupDetail, so a
                                        ' vendor's id is stored in the EmployeeID column.
                                        strSQL = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID, LastUpdated)"

                                        If pDataProvider.ToUpper = "SQL" Then
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                            pID & "','" & _
                                            dt.Rows(i).Item("EGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                        Else
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                            pID & "','" & _
                                            dt.Rows(i).Item("EGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                        End If

                                        gf_ExecuteQuery(pcnGlobal, strSQL)
                                    Next i
                                End If
                            End If

                        ' Follows the same pattern for clients, using the CGID key and the
                        ' ClientID column.
                        Case Is = "Client"
                            strSQL = "SELECT CGID FROM ClientGroup " & _
                                     "WHERE IncludesAll =-1;"
                            dt = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not IsNothing(dt) Then
                                If dt.Rows.Count > 0 Then
                                    For i = 0 To dt.Rows.Count - 1
                                        strSQL = "INSERT INTO ClientGroupDetail(CGDetailID, ClientID, CGID, LastUpdated)"

                                        If pDataProvider.ToUpper = "SQL" Then
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                             pID & "','" & _
                                            dt.Rows(i).Item("CGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                        Else
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                             pID & "','" & _
                                            dt.Rows(i).Item("CGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                        End If

                                        gf_ExecuteQuery(pcnGlobal, strSQL)
                                    Next i
                                End If
                            End If

                        ' Follows the same pattern for projects, using the PGID key and the
                        ' ProjectID column.
                        Case Is = "Project"
                            strSQL = "SELECT PGID FROM ProjectGroup " & _
                                     "WHERE IncludesAll =-1;"
                            dt = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not IsNothing(dt) Then
                                If dt.Rows.Count > 0 Then
                                    For i = 0 To dt.Rows.Count - 1
                                        strSQL = "INSERT INTO ProjectGroupDetail(PGDetailID, ProjectID, PGID, LastUpdated)"

                                        If pDataProvider.ToUpper = "SQL" Then
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                             pID & "','" & _
                                             dt.Rows(i).Item("PGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                        Else
                                            strSQL += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & _
                                             pID & "','" & _
                                             dt.Rows(i).Item("PGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                        End If

                                        gf_ExecuteQuery(pcnGlobal, strSQL)
                                    Next i
                                End If
                            End If

                    End Select
            End Select

        Catch ex As Exception
            ' The exception is passed to the shared handler and is not rethrown, so the caller
            ' cannot tell whether any inserts failed.
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

#End Region


#Region " Global Procedures to Get Singular Global Settings "

    ''' <summary>
    ''' Works entirely through HttpContext.Current.Session, so it can only run during a web request,
    ''' after the session holds "cnGlobal" and "gs_UserID". Each gf_GetSettings call pairs a
    ''' settings key with a literal value such as "3000" or "GEN:VAC", and the result is stored
    ''' under a fixed session key.
    ''' </summary>
    Public Sub gp_GetWebiSettings()

        'Get the current value of the last resubsmission 
        gp_GetLastInvNum(HttpContext.Current.Session, -1)

        'set the session value for the maximum number of records
        HttpContext.Current.Session("MaximumRecords") = _
            gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "3000", False, "")

        'set the gs_SICK_VAC_HOL value to show VAC for a vacation type record 4/16/2010 Add for database typed expense form
        HttpContext.Current.Session("gs_DefaultGENVAC") = _
            gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")

        'set the gs_SICK_VAC_HOL value to show SICK for a Sick type record  4/16/2010 Add for database typed expense form
        HttpContext.Current.Session("gs_DefaultGENSICK") = _
            gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")

        ' The holiday code is stored under its own session key in the same way as the vacation and
        ' sick codes, using the ACTIVITY_HOL setting.
        HttpContext.Current.Session("gs_DefaultGENHOL") = _
            gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")

        'set the gs_SICK_VAC_HOL value to show COMP for a Comp time record  4/16/2010 Add for database typed expense form
        HttpContext.Current.Session("gs_DefaultGENCOMP") = _
            gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        'set the experiense session state for the 100% Role
        HttpContext.Current.Session("EmployeeRole") = "0"
        Dim strSQL As String
        ' Looks up the role for the logged-in user, doubling any single quotes in the id as
        ' gp_UpdateGroupTables does.
        strSQL = "SELECT EmpRole FROM Employee " & _
                "WHERE EmployeeID = '" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "';"
        Dim RoleId As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        ' A non-blank result replaces the "0" set above. A blank result leaves "EmployeeRole" at
        ' "0", so later readers always find a value in that key.
        If RoleId.Trim <> "" Then
            HttpContext.Current.Session("EmployeeRole") = RoleId
        Else
            HttpContext.Current.Session("EmployeeRole") = "0"
        End If

        'set the vendor user value into a session state
        HttpContext.Current.Session("gs_IsLoggedInUserVendor") = gf_IsLoggedInUserVendor()

    End Sub

#End Region


End Module
