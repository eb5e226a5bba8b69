Imports System.Data
Imports BQWindowsLocation

Partial Public Class InvReview
    Inherits BasePage

#Region " Page Business Methods"

    ''' <summary>
    ''' Builds the one-column list for a filter dropdown. The tableName values "PM", "PG",
    ''' "Project", "Client" and "CG" each pick a query, and any other name returns Nothing. Each
    ''' row's ID joins the key and the name with " |. ". The connection and the user's saved
    ''' settings are read from the session.
    ''' </summary>
    Private Function ff_GetDropDownDataTable(ByVal tableName As String) As DataTable

        Dim sqlStmt As String = String.Empty
        ' When the filters box is ticked, the user's saved filter lists also restrict the lists of
        ' employees, projects and clients.
        Dim dFilters As Boolean = chkFilters.Checked
        Dim cnTemp As OleDbConnection

        cnTemp = Session("cnGlobal")

        Dim sUserID As String = UCase(Session("gs_UserID")) 
        Dim recordCount As Integer = 0
        Dim fieldList As String
        Dim dt As DataTable = Nothing

        Select Case tableName
            Case "PM"
                sqlStmt = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                sqlStmt &= "WHERE IsSub=0 "

                ' The employee filter is appended as it stands after "WHERE IsSub=0 ", so it must
                ' begin with its own connector. The table prefixes are stripped so its columns
                ' match Employee. For example, "AND TimeEntry.EmployeeID='E1'" becomes "AND
                ' EmployeeID='E1'".
                If Session("gs_EmpFilter") <> "" Then
                    fieldList = "" & Session("gs_EmpFilter")
                    fieldList = fieldList.Replace("ExpenseLog.", "")
                    fieldList = fieldList.Replace("TimeEntry.", "")
                    sqlStmt &= fieldList
                End If

                If dFilters = True Then
                    ' The list is read again from the settings on every call and cached in the
                    ' session. It goes inside IN (...) unchanged, so it must already be a
                    ' comma-separated list of IDs.
                    Session("fs_EmployeeFilterList") = mdlGProc.gf_GetSettings(cnTemp, "EMP_FILTERS", "", True, sUserID)

                    If Session("fs_EmployeeFilterList") <> "" Then
                        sqlStmt += "AND (EmployeeID IN (" & Session("fs_EmployeeFilterList") & ")) "
                    End If
                End If

                ' A blank sort field falls back to EmployeeID and is stored back, so later calls
                ' reuse it.
                If Session("IR_EmployeeListSortField") = "" Then
                    Session("IR_EmployeeListSortField") = "EmployeeID"
                End If
                sqlStmt += "ORDER BY " & Session("IR_EmployeeListSortField") & ";"
                dt = mdlGDataAccess.gf_GetDataTable(cnTemp, sqlStmt, 0, 10, recordCount, True)
            Case "PG"

                ' The JET branch uses the one-argument ISNULL inside IIF, and the other providers
                ' use two-argument ISNULL. Either way a null name becomes '' before it is joined
                ' to the ID.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sqlStmt = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    sqlStmt = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If

                dt = mdlGDataAccess.gf_GetDataTable(cnTemp, sqlStmt, 0, 10, recordCount, True)
            Case "Project"
                sqlStmt = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project  "

                ' With security on, projects are limited to those linked to the user through
                ' EmployeeControl rows with ControlType 1. This does not apply when the check is
                ' skipped or the user is SUPERVISOR. Single quotes in the user ID are doubled.
                If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    sqlStmt += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                    sqlStmt += " ON Project.ProjectID = EC.ControlID "
                End If

                If dFilters = True Then
                    Session("fs_ProjectFilterList") = mdlGProc.gf_GetSettings(cnTemp, "PROJ_FILTERS", "", True, sUserID)
                    Dim csv As String = Session("fs_ProjectFilterList")
                    ' A trailing comma is trimmed, so "P1,P2," becomes "P1,P2". The trimmed list
                    ' is written back to the session.
                    If csv.EndsWith(",") Then
                        csv = csv.Substring(0, csv.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = csv

                    If Session("fs_ProjectFilterList") <> "" Then
                        ' Neither the join nor anything earlier adds a WHERE, so this clause is
                        ' the only one.
                        sqlStmt += " WHERE (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                    End If
                End If

                If Session("IR_ProjectListSortField") = "" Then
                    Session("IR_ProjectListSortField") = "ProjectID"
                End If

                sqlStmt += " ORDER BY " & Session("IR_ProjectListSortField") & ";"
                dt = mdlGDataAccess.gf_GetDataTable(cnTemp, sqlStmt, 0, 10, recordCount, True)
            Case "Client"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sqlStmt = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    sqlStmt = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If

                If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    ' Clients are limited to those owning at least one project the user controls.
                    ' DISTINCT keeps a client with several such projects from appearing more than
                    ' once.
                    sqlStmt += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    sqlStmt += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    sqlStmt += "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC2 "
                    sqlStmt += "ON Project.ProjectID = EC2.ControlID) EC "
                    sqlStmt += "ON Client.ClientID = EC.ClientID "
                End If

                If dFilters = True Then
                    Session("fs_ClientFilterList") = mdlGProc.gf_GetSettings(cnTemp, "CLIENT_FILTERS", "", True, sUserID)
                    If Session("fs_ClientFilterList") <> "" Then
                        ' Unlike the project list, the client list is not trimmed of a trailing
                        ' comma.
                        sqlStmt += " WHERE (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) "
                    End If
                End If

                If Session("IR_ClientListSortField") = "" Then
                    Session("IR_ClientListSortField") = "ClientID"
                End If
                ' The sort column takes the Client. prefix because the joined subquery also has a
                ' ClientID column.
                sqlStmt += " ORDER BY Client." & Session("IR_ClientListSortField") & ";"
                dt = mdlGDataAccess.gf_GetDataTable(cnTemp, sqlStmt, 0, 10, recordCount, True)
            Case "CG"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sqlStmt = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    sqlStmt = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                dt = mdlGDataAccess.gf_GetDataTable(cnTemp, sqlStmt, 0, 10, recordCount, True)
        End Select

        Return dt
    End Function
    Private Sub fp_FillInvoiceCombos(ByVal isDraft As Boolean)
        Dim sqlStmt As String

        ' Draft invoices carry IsDraft = -1, while the other query treats 0 and null alike as not
        ' draft. Both queries leave out invoice number '0'.
        If isDraft Then sqlStmt = " SELECT Distinct(TransactionInvNum) AS ID From TransactionTable WHERE TransactionInvNum <> '0' AND isDraft = -1 ORDER BY TransactionInvNum;" _
        Else sqlStmt = " SELECT Distinct(TransactionInvNum) AS ID From TransactionTable WHERE TransactionInvNum <> '0'  AND ((IsDraft = 0) Or (IsDraft Is Null)) ORDER BY TransactionInvNum;"
        ' The result is kept in the session rather than returned. Session("MaximumRecords") is
        ' passed where the other calls pass recordCount.
        Session("InvReviewInvoiceTableAJAX") = mdlGDataAccess.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sqlStmt, 0, 10, Session("MaximumRecords"), True)

    End Sub

#End Region

End Class
