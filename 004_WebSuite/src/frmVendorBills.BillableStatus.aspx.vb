' Reads one field of the row whose key column equals a given value, using the session connection,
' and reduces the result to a flag where "0" stays "0" and anything else becomes "-1".
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WebSuite.mdlGlobals
Imports WebSuite.mdlGProc
Imports WebSuite.mdlGUtilities
Imports WebSuite.mdlGNavigation
Imports WebSuite.mdlGDataAccess

Partial Public Class frmVendorBills
	Inherits BasePage

    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String

        Dim strTmp As String
        Dim sSQL As String

        Try

            sSQL = ""
            ' Single quotes in the value are doubled so it stays inside the literal, e.g. O'Neil
            ' becomes 'O''Neil'.
            sSQL = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            strTmp = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))

            ' For example, a scalar of "5" becomes "-1".
            If strTmp <> "0" Then
                strTmp = "-1"
            End If
            Return strTmp
        Catch ex As Exception
            ' The handler is told not to rethrow, so the function then ends without a return and
            ' yields Nothing.
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function


End Class
