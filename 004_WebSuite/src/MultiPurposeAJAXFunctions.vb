Imports System.Data
Imports System.Data.OleDb
Imports Jayrock.Json
Imports System.Web.Mail

Partial Public Class MultiPurposeAJAXFunctions
    Inherits BasePage

#Region "Function"
    ''' <summary>
    ''' Builds one SQL query for service items (Activity rows), expense items (Expense rows), or
    ''' both joined by UNION, depending on pOption. It runs the query and stores the resulting table
    ''' in two session keys. Each row has a single column ID made of four parts joined by " |. ":
    ''' the item ID, its description, the literal "Service" or "Expense", and its cost. A null cost
    ''' becomes 0. No branch builds a query when pOption is not one of the three handled values.
    ''' </summary>
    Private Sub fp_FillServiceExpenseItems(ByVal pOption As String, ByVal pProject As String, ByVal pFilters As String)

        ' Created before the Try so the Finally block always has a reference to check and dispose,
        ' even if an exception is raised before the query runs.
        Dim ldt As New DataTable '04.04.2018 #4181 Memory protection

        Dim lsSql As String
        Dim lsApprovePerf As String
        Dim lsExpFilter As String
        Dim lbSkipEmployeeControl As Boolean
        Dim lsProjectCtrlItems As String
        Dim lsUserID As String

        '08.09.2011 #2815 start

        If Request.QueryString("FromPO") IsNot Nothing AndAlso CBool(Request.QueryString("FromPO")) = True Then
            ' The FromPO query-string value picks which session flag decides whether the
            ' per-employee restriction is skipped. When FromPO is present and converts to True,
            ' the PO flag is read; otherwise the VB flag is read. CBool throws if either value
            ' cannot be converted to Boolean.
            lbSkipEmployeeControl = CBool(Session("giPO_SkipEmployeeControl"))
        Else
            lbSkipEmployeeControl = CBool(Session("giVB_SkipEmployeeControl"))
        End If

        Try
            ' Single quotes are doubled so the user ID can sit inside a quoted SQL literal in the
            ' EmployeeControl conditions below.
            lsUserID = Replace(CStr(Session("gs_UserID")), "'", "''")

            ' pOption is upper-cased first, so "serviceitems", "ServiceItems" and "SERVICEITEMS"
            ' all take the same branch.
            Select Case pOption.ToUpper
                Case "SERVICEITEMS"
                    ' Jet SQL joins strings with & and handles nulls with iif/isnull. Other
                    ' providers use +, with ISNULL plus CONVERT to VARCHAR(40) so the numeric cost
                    ' concatenates as text. Example: ActivityID A1, description Design and a null
                    ' cost give "A1 |. Design |. Service |. 0".
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            lsSql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
                        Case Else
                            lsSql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
                    End Select
                    '08.09.2011 #2815 end

                    If Not lbSkipEmployeeControl And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ' ControlType 2 selects activity entries in EmployeeControl and
                        ' ProjectControl throughout this method. ControlType 3 is used for
                        ' expenses. The returned string only decides which join shape is used.
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(2, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        ' When giVB_AllowPConEC is False, or the project has no control items,
                        ' only activities assigned to the user are listed. Otherwise the list is
                        ' narrowed to activities assigned both to the user and to pProject.
                        If Session("giVB_AllowPConEC") = False Or lsProjectCtrlItems = "" Then
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=2) ")
                            lsSql += "AND (Activity.IsInActive<>-1)"
                        Else
                            ' Joining both control tables on the same ActivityID keeps only
                            ' activities that have a row for this user and a row for this project.
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                            lsSql += " INNER JOIN ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=2) ")
                            lsSql += " AND (Activity.IsInActive<>-1) "
                            lsSql = lsSql & " AND (ProjectControl.Controltype=2 AND ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "') "
                        End If
                    Else
                        '02.12.2020 #5012
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(2, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        ' Without the employee restriction, the project restriction applies only
                        ' when the control-items result is neither empty nor "0". Otherwise every
                        ' active activity is listed. IsInActive is compared with -1, the value Jet
                        ' and VB use for True.
                        If lsProjectCtrlItems <> "" And lsProjectCtrlItems <> "0" Then
                            lsSql = lsSql & " WHERE (Activity.IsInActive <> -1) AND ActivityID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "' AND ProjectControl.ControlType=2) "
                        Else
                            lsSql = lsSql & " WHERE (Activity.IsInActive <> -1) "
                        End If
                        '02.12.2020 #5012
                    End If

                    'Updating the ActivityFilter for PE/TE 
                    lsApprovePerf = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))

                    '#4279: Updating the Activity filter behaviour in VB Expense Form Updating the activity filter based on the Filters Enabled 

                    If pFilters Then
                        ' The setting text is pasted verbatim into an IN list, so it must already
                        ' be a comma-separated list of SQL literals. pFilters is a String used as
                        ' a Boolean here, so it must convert, for example "True" or "False".
                        If lsApprovePerf <> "" Then
                            lsSql = lsSql & " AND Activity.ActivityID IN (" & lsApprovePerf & ") "
                        End If
                    End If

                Case "EXPENSEITEMS"
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            ' lsSql is still Nothing at this point; VB treats Nothing as an empty
                            ' string in concatenation, so &= simply starts the query.
                            lsSql &= "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID FROM Expense "
                        Case Else
                            lsSql &= "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID FROM Expense "
                    End Select

                    If Not lbSkipEmployeeControl And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(3, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        ' Same choice as for activities, applied with ControlType 3. A False flag
                        ' or an empty project result gives the employee-only list.
                        If Session("giVB_AllowPConEC") = False Or lsProjectCtrlItems = "" Then
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=3) ")
                            lsSql += "AND  (Expense.IsInActive<>-1) "
                        Else
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                            lsSql += " INNER JOIN ProjectControl ON Expense.ExpID = ProjectControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=3) ")
                            lsSql += " AND (Expense.IsInActive<>-1) "
                            lsSql = lsSql & " AND (ProjectControl.Controltype=3 AND ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "') "
                        End If
                    Else
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(3, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        If lsProjectCtrlItems <> "" And lsProjectCtrlItems <> "0" Then
                            ' The extra outer parentheses group both conditions, so a later " AND
                            ' Expense.ExpID IN (...)" still combines correctly.
                            lsSql = lsSql & " WHERE ((Expense.IsInActive <> -1) AND ExpID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "' AND ProjectControl.ControlType=3)) "
                        Else
                            lsSql = lsSql & " WHERE (Expense.IsInActive <> -1) "
                        End If
                    End If

                    'EXPENSE FILTERS
                    lsExpFilter = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

                    'Adding the Expense filter condition in Query
                    If pFilters Then
                        ' Applied only when pFilters converts to True and the user's
                        ' EXPENSE_FILTERS setting is not empty. With an empty setting the list
                        ' stays unfiltered.
                        If lsExpFilter <> "" Then
                            lsSql = lsSql & " AND Expense.ExpID IN (" & lsExpFilter & ") "
                        End If
                    End If

                ' BOTH repeats the SERVICEITEMS query, appends UNION, then repeats the
                ' EXPENSEITEMS query. Each half carries its own WHERE, so every filter applies
                ' only to its own half. UNION removes duplicate rows. An activity and an expense
                ' never collide, because the third part differs ("Service" vs "Expense").
                Case "BOTH"
                    'Service Items
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            ' Plain assignment starts the activity half of the combined query.
                            lsSql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
                        Case Else
                            lsSql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
                    End Select

                    ' The employee-control test is evaluated again for this half, with the same
                    ' session values as the single-type branches.
                    If Not lbSkipEmployeeControl And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(2, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        If Session("giVB_AllowPConEC") = False Or lsProjectCtrlItems = "" Then
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=2) ")
                            lsSql += "AND (Activity.IsInActive<>-1)"
                        Else
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                            lsSql += " INNER JOIN ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=2) ")
                            lsSql += " AND (Activity.IsInActive<>-1) "
                            lsSql = lsSql & " AND (ProjectControl.Controltype=2 AND ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "') "
                        End If
                    Else
                        '02.12.2020 #5012
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(2, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        If lsProjectCtrlItems <> "" And lsProjectCtrlItems <> "0" Then
                            lsSql = lsSql & " WHERE (Activity.IsInActive <> -1) AND ActivityID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "' AND ProjectControl.ControlType=2) "
                        Else
                            lsSql = lsSql & " WHERE (Activity.IsInActive <> -1) "
                        End If
                        '02.12.2020 #5012
                    End If

                    'ACTIVITY FILTERS
                    lsApprovePerf = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))

                    ' This activity filter is appended before UNION is added, so it restricts only
                    ' the Activity SELECT.
                    If pFilters Then
                        If lsApprovePerf <> "" Then
                            lsSql = lsSql & " AND Activity.ActivityID IN (" & lsApprovePerf & ") "
                        End If
                    End If

                    'Expenses ITems
                    lsSql &= " UNION "

                    ' The expense half uses the same provider-specific syntax as the activity
                    ' half. This keeps both SELECTs producing one text column, which UNION
                    ' requires.
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            lsSql &= "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID FROM Expense "
                        Case Else
                            lsSql &= "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID FROM Expense "
                    End Select

                    ' From here the conditions mirror the EXPENSEITEMS branch; a change there must
                    ' be repeated here to keep the lists consistent.
                    If Not lbSkipEmployeeControl And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(3, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        If Session("giVB_AllowPConEC") = False Or lsProjectCtrlItems = "" Then
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=3) ")
                            lsSql += "AND  (Expense.IsInActive<>-1) "
                        Else
                            lsSql = lsSql & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                            lsSql += " INNER JOIN ProjectControl ON Expense.ExpID = ProjectControl.ControlID "
                            lsSql += (" WHERE (EmployeeControl.EmployeeID='" & lsUserID & "') AND (EmployeeControl.ControlType=3) ")
                            lsSql += " AND (Expense.IsInActive<>-1) "
                            lsSql = lsSql & " AND (ProjectControl.Controltype=3 AND ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "') "
                        End If
                    Else
                        lsProjectCtrlItems = gf_GetProjectCtrlItems(3, pProject, CType(Session("cnGlobal"), OleDbConnection))
                        If lsProjectCtrlItems <> "" And lsProjectCtrlItems <> "0" Then
                            lsSql = lsSql & " WHERE ((Expense.IsInActive <> -1) AND ExpID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & Replace(pProject, "'", "''") & "' AND ProjectControl.ControlType=3)) "
                        Else
                            lsSql = lsSql & " WHERE (Expense.IsInActive <> -1) "
                        End If
                    End If


                    'EXPENSE FILTERS
                    lsExpFilter = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

                    ' Appended last, so this expense filter lands in the second SELECT after UNION
                    ' and does not affect the activity rows.
                    If pFilters Then
                        If lsExpFilter <> "" Then
                            lsSql = lsSql & " AND Expense.ExpID IN (" & lsExpFilter & ") "
                        End If
                    End If

            End Select

            ' Runs the finished query on the session's global connection. A Nothing result is
            ' turned into an exception, so callers see a failure instead of an empty list.
            ldt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSql, 1, 50, 1000, True) '12.02.2018 #4145 - Memory protection
            If ldt Is Nothing Then Throw New Exception("The item list could not be read.")

            ' Both session keys receive a reference to the same DataTable instance.
            Session("VBActivityExpense") = ldt
            Session("ActivityExpenseTableAjx") = ldt

        Catch ex As Exception
            ' Rethrows with the original stack trace, so the Catch adds nothing beyond letting
            ' Finally run.
            Throw
        Finally
            ' Runs on both success and failure, and disposes the same instance held by the two
            ' session keys.
            If ldt IsNot Nothing Then
                ldt.Dispose()
            End If


        End Try

    End Sub

    ''' <summary>
    ''' Passes every argument through to saveTimeEntryTODO and writes the outcome straight into the
    ''' HTTP response. The string "True" is written as lowercase "true"; any other returned text is
    ''' written unchanged. No Return statement is present, so the caller's useful result is the
    ''' response body, not the function value.
    ''' </summary>
    Public Function fp_SaveTODO(ByVal pTEdate As String, ByVal pEmployeeID As String, ByVal pActivityID As String, ByVal paHours As String, ByVal pProjectID As String, ByVal pDescription As String, ByVal pMemo As String) As String

        Dim lsErr As String = saveTimeEntryTODO(pTEdate, pEmployeeID, pActivityID, paHours, pProjectID, pDescription, pMemo)

        If lsErr = "True" Then
            Response.Write("true")
        Else
            Response.Write(lsErr)
        End If

    End Function

#End Region


End Class
