' Code-behind for the MoreReports page. It holds a fixed table of report files flagged per
' large-data category, lists the user's report permissions, deletes custom reports and rebuilds
' the report tree. It also sizes the database by row counts into three session flags whose names
' match the table's flag columns. Deleting removes the file only when its path resolves inside the
' custom reports folder, then deletes the ReportList row, then calls fp_CheckActiveView to rebuild
' the tree.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration.ConfigurationManager
Imports System.IO

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Imports System.Drawing.Color
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports GaltaRo.clsReports.enmReportOptions
Imports System.Text
Imports VRC = GaltaRo

#End Region

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region "Declarations"

#End Region

#Region "Classes"

    ''' <summary>
    ''' Table built once by the shared constructor on first access to the class, then shared by
    ''' every instance of the page in the application domain.
    ''' </summary>
    Private Class StandardReportsBlackList

        Friend Shared dtblackListedReports As New DataTable
        Shared Sub New()

            ' The columns are created without a DataType, so they default to String and the flag
            ' values below are stored as the text "-1" or "0".
            Dim objcolReportName As New DataColumn("ReportName")
            Dim objcolBcBigDataTE As New DataColumn("BigDataTE")
            Dim objcolBcBigDataTransaction As New DataColumn("BigDataTransaction")

            dtblackListedReports.Columns.Add(objcolReportName)
            dtblackListedReports.Columns.Add(objcolBcBigDataTE)
            dtblackListedReports.Columns.Add(objcolBcBigDataTransaction)

            Dim objdr As DataRow

            ' Each row pairs a report file name with one flag per category, using -1 and 0, the
            ' numbers VB gives True and False; for example "Emp Weekly Time by Department.rpt" is
            ' flagged for BigDataTE only.
            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "AR Reconciliation Summary (by Project).rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Emp Weekly Time by Department.rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = 0
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Employee Expenses (with memos) (foreign).rpt"
            objdr("BigDataTE") = 0
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Aged WIP+AR by Master Project (Summary).rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = 0
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Bill By Activity.rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Bill Review Details with Memos.rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = 0
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Billing Statement by Project Group.rpt"
            objdr("BigDataTE") = 0
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Graph Billed Vs UnBilled Amounts.rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = 0
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Gross Margin (by project).rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Gross Margin by Client-Project (Income Based).rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = 0
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Gross Margin by Master Project (real time).rpt"
            objdr("BigDataTE") = -1
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "General Ledger - Summarized.rpt"
            objdr("BigDataTE") = 0
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

            objdr = dtblackListedReports.NewRow()
            objdr("ReportName") = "Journal - Summarized.rpt"
            objdr("BigDataTE") = 0
            objdr("BigDataTransaction") = -1
            dtblackListedReports.Rows.Add(objdr)

        End Sub

    End Class

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns every ReportList row once: reports with a ReportControl row for the current user get
    ''' Allow 0, all others get Allow -1, because the two halves of the UNION use complementary IN
    ''' and NOT IN conditions.
    ''' </summary>
    Private Function GetReportTemplateSecurity() As DataTable
        Dim sql As New StringBuilder
        Dim dtrList As DataTable
        'Get the list of report templates assigned to current user
        sql.AppendLine("SELECT 0 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList ")
        ' Single quotes in the user ID are doubled so the value stays inside the SQL string
        ' literal, e.g. a'b becomes a''b.
        sql.AppendLine(" WHERE ReportID IN (SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')")
        'Get complement and merge
        sql.AppendLine(" UNION SELECT -1 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList")
        sql.AppendLine(" WHERE ReportID NOT IN (SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')")

        dtrList = mdlGDataAccess.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), sql.ToString(), True)

        Return dtrList
    End Function

    ''' <summary>
    ''' File and row deletion happen only when Session("Mode") is "HOST"; any exception goes to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_DeleteCustomReport()
        Dim strReportName As String = String.Empty
        Dim ReportPath As String = String.Empty
        Try

            If Session("Mode") = "HOST" Then
                strReportName = lblReportName.Text
                ' The file name comes from lblReportName and is only deleted if fp_IsInsideFolder
                ' confirms the combined path resolves under the custom reports folder.
                ReportPath = Session("gs_CustomReportsPath") & "\" & strReportName
                If fp_IsInsideFolder(CStr(Session("gs_CustomReportsPath")), ReportPath) AndAlso System.IO.File.Exists(ReportPath) = True Then
                    IO.File.Delete(ReportPath)
                End If

                ' With no report ID in ViewState, or an empty one, the ReportList row is left in
                ' place.
                If Not ViewState("pReportID") Is Nothing Then
                    If ViewState("pReportID") <> "" Then
                        Dim strSQL As String
                        strSQL = "DELETE FROM ReportList WHERE ReportID = '" + Replace(CStr(ViewState("pReportID")), "'", "''") + "'"
                        mdlGDataAccess.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
                    End If
                End If
            End If

            Alert.Show("Custom Report deleted successfully", "alert", False, "MID", "Alert Panel")

        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False)
        End Try
        ' Called outside the Try, so the tree is rebuilt whether or not the delete succeeded.
        fp_CheckActiveView()

    End Sub

    ''' <summary>
    ''' Appends a separator before normalizing so C:\Reports does not match C:\Reports2\a.rpt. The
    ''' length check rejects the folder itself, and the comparison ignores case. Example: base C:\R
    ''' with file C:\R\..\x.rpt resolves to C:\x.rpt and returns False.
    ''' </summary>
    Private Function fp_IsInsideFolder(ByVal basePath As String, ByVal filePath As String) As Boolean
        Dim fullBase As String = Path.GetFullPath(basePath & "\")
        Dim fullFile As String = Path.GetFullPath(filePath)
        Return fullFile.Length > fullBase.Length AndAlso fullFile.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub lnkDeleteCustomReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteCustomReports.Click
        fp_DeleteCustomReport()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from gs_ReportDir in legacy view or from the ReportList table otherwise.
    ''' It then selects the first child under the first root node and fills it by calling
    ''' tv_TreeNodePopulate directly.
    ''' </summary>
    Private Sub fp_CheckActiveView()
        'Check if the menu checkbox "Legacy view" is checked and populate the treeview with the directory structure/ otherwise do the same from reports list table
        If chkLegacyView.Checked = True Then

            fp_subFillReportGrps(gs_ReportDir)
            If tv.Nodes.Count > 0 Then
                If tv.Nodes.Count > 0 AndAlso tv.Nodes(0).ChildNodes.Count > 0 Then
                    tv.Nodes(0).ChildNodes(0).Select()
                    tv_TreeNodePopulate(tv, New TreeNodeEventArgs(tv.Nodes(0).ChildNodes(0)))
                End If
            End If

        Else
            fp_FillReportTreeFromReportListTable()

            ' In the ReportList view an empty tree means no permitted reports, so a client script
            ' message is registered instead.
            If tv.Nodes.Count > 0 AndAlso tv.Nodes(0).ChildNodes.Count > 0 Then
                tv.Nodes(0).ChildNodes(0).Select()
                tv_TreeNodePopulate(tv, New TreeNodeEventArgs(tv.Nodes(0).ChildNodes(0)))
            Else
                'show no results found message
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('You do not seem to have the appropriate permissions to view any reports. Please contact your admin.'); </script>")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Resets the three flags to False first so values from an earlier check do not carry over. The
    ''' Project count gates the other two counts. TimeExpense above 100000 sets BigData and
    ''' BigDataTE, and TransactionTable above 10000 sets BigData and BigDataTransaction. Example:
    ''' 1500 projects, 50000 time entries and 20000 transactions give BigData True, BigDataTE False,
    ''' BigDataTransaction True.
    ''' </summary>
    Private Sub fp_CheckforBigData()
        Dim varBigData As Boolean
        Try
            Session("BigData") = False
            Session("BigDataTE") = False
            Session("BigDataTransaction") = False
            Dim strSQL As String = "SELECT COUNT(*) FROM Project;"
            Dim strCount As String = mdlGDataAccess.gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))

            ' An empty scalar result is treated as zero, so it never crosses a threshold.
            If strCount = "" Then
                strCount = 0
            End If

            ' The comparison is strict, so exactly 1000 projects skips the remaining counts.
            If (Integer.Parse(strCount) > 1000) Then
                varBigData = True
            End If

            If varBigData Then

                strSQL = "SELECT COUNT(*) FROM TimeExpense;"
                strCount = mdlGDataAccess.gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection), "Integer")

                If strCount = "" Then
                    strCount = 0
                End If

                If (Integer.Parse(strCount) > 100000) Then
                    Session("BigData") = True
                    Session("BigDataTE") = True
                End If

                strSQL = "SELECT COUNT(*) FROM TransactionTable;"
                strCount = mdlGDataAccess.gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection), "Integer")

                If strCount = "" Then
                    strCount = 0
                End If

                If (Integer.Parse(strCount) > 10000) Then
                    Session("BigData") = True
                    Session("BigDataTransaction") = True
                End If

            End If

        Catch ex As Exception
            'do not do anything
        End Try
    End Sub
#End Region

End Class
