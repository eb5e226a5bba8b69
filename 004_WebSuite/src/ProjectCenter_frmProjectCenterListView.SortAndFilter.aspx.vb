' Sorts the message grid, builds the employee restriction for project queries, and wires the
' employee grid's select-all header checkbox. A sort click calls fp_GetManagers_filters, then
' works out the column and direction from two session keys. It builds an ORDER BY clause and hands
' it to fp_BindGrid. fp_ManagerFilterString edits a SQL string in place, splicing in either the
' selected employee IDs or the current user's ID.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web.Mail
Partial Public Class ProjectCenter_frmProjectCenterListView : Inherits BasePage

#Region "Variables "

#End Region

#Region "Grid Events"

    Private Sub gridMessage_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridMessage.SortCommand
        Dim lstr_sort As String


        fp_GetManagers_filters()

        ' Clicking the same column again flips the direction, while a new column always starts at
        ' ASC; for example, clicking Subject twice gives ASC and then DESC.
        If Session("LastSortField_Msg") = e.SortExpression.ToString() Then
            If Session("LastSortOrder_Msg") = "ASC" Then
                lstr_sort = " ORDER BY " & e.SortExpression.ToString() & " DESC"
                Session("LastSortOrder_Msg") = "DESC"
            Else
                lstr_sort = " ORDER BY " & e.SortExpression.ToString() & " ASC"
                Session("LastSortOrder_Msg") = "ASC"
            End If
        Else
            lstr_sort = " ORDER BY " & e.SortExpression.ToString() & " ASC"
            Session("LastSortOrder_Msg") = "ASC"
        End If


        Session("LastSortField_Msg") = e.SortExpression.ToString()

        ' With the SQL provider, sorting on Message orders by its first 100 characters cast to
        ' NVARCHAR, keeping the direction that was just stored.
        If e.SortExpression.ToString() = "Message" AndAlso Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
            lstr_sort = " ORDER BY CAST(Message AS NVARCHAR(100)) " & Session("LastSortOrder_Msg")
        End If



        ' Rebinds at the current page index with the new clause.
        fp_BindGrid(gridMessage.CurrentPageIndex, 15, lstr_sort)
        hdn_messages.Value = 1
        postback.Value = 1

    End Sub

    ''' <summary>
    ''' Modifies pstrSQL by reference, and leaves it unchanged for a SUPERVISOR user with no rows
    ''' selected.
    ''' </summary>
    Private Sub fp_ManagerFilterString(ByRef pstrSQL As String)
        Dim lstrSQL As String
        Dim i As Integer
        Try
            ' Rows whose SEL is nonzero count as selected.
            If fds_EmpMgr.Tables.Count <> 0 AndAlso fds_EmpMgr.Tables(0).Select("SEL <> 0 ").Length > 0 Then
                lstrSQL = "("
                For i = 0 To fds_EmpMgr.Tables(0).Select("SEL <> 0 ").Length - 1

                    lstrSQL = lstrSQL & "Project.EmployeeID='" & fds_EmpMgr.Tables(0).Select("SEL <> 0 ")(i).Item("ID").ToString().Replace("'", "''") & "' OR "
                Next
                ' Strips the trailing " OR "; for example, IDs A and B give
                ' "(Project.EmployeeID='A' OR Project.EmployeeID='B')".
                lstrSQL = lstrSQL.Remove(lstrSQL.LastIndexOf(" OR "))
                lstrSQL = lstrSQL & ")"


                If pstrSQL.ToUpper().Contains(" WHERE ") Then
                    ' A count of -1 with text comparison inserts the filter after every " WHERE ",
                    ' in any case; with no WHERE, the filter is appended as is.
                    pstrSQL = Replace(pstrSQL, " WHERE ", " WHERE " & lstrSQL & " AND ", 1, -1, CompareMethod.Text)
                Else
                    pstrSQL = pstrSQL & lstrSQL
                End If
            Else
                If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    lstrSQL = " Project.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
                    If pstrSQL.ToUpper().Contains(" WHERE ") Then
                        pstrSQL = Replace(pstrSQL, " WHERE ", " WHERE " & lstrSQL & " AND ", 1, -1, CompareMethod.Text)
                    Else
                        pstrSQL = pstrSQL & lstrSQL
                    End If
                End If
            End If
        Catch ex As Exception
            ' On error, pstrSQL keeps whatever value it was last assigned.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Private Sub gridEmployee_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmployee.ItemDataBound
        Dim lchk_SelectHeader As CheckBox
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not (e.Item.FindControl("chkSelectHeader")) Is Nothing Then
                    lchk_SelectHeader = e.Item.FindControl("chkSelectHeader")
                    lchk_SelectHeader.Attributes.Add("onclick", "javascript:selectAllChk('" & lchk_SelectHeader.ClientID & "','chkSelect','gridEmployee',2);")
                End If
        End Select
    End Sub
#End Region

End Class
