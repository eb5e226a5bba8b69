' Supports the project details page: it gathers a project's descendant IDs, loads the selected
' project row, redraws totals and the comparison chart, and returns to the list view. Closing
' saves the display setting, clears the project's session entries and then redirects, so the list
' page no longer sees the closed project.
Imports System.Data.OleDb
Imports System.Web.Services
Imports Jayrock.Json.Conversion
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI
Imports System.Text
Imports WebSuite.ProjectCenter_frmProjectsListView
Imports WebSuite.ProjProgressReview_frmProgessReview

Partial Class ProjectCenter_frmProjectCenterDetailsView
    Inherits BasePage

    ''' <summary>
    ''' Filled at most once per page instance unless a refill is forced.
    ''' </summary>
    Dim f_dtProject As New DataTable
    Private dAdapterDest As OleDbDataAdapter

    ''' <summary>
    ''' Walks the project tree breadth first through ParentProjectID and returns the selected ID and
    ''' every descendant as a quoted, comma-separated list, for example "'A','B','C'".
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim vSql As String = String.Empty
        Dim vReader As IDataReader = Nothing
        Dim vSelectedAccID As String = pSelectedAccID.Trim

        'Prepare the where clause from the array list
        Dim vParentProjectId As New StringBuilder
        ' One-based read position into vKeyList, which serves as a growing queue; the loop ends
        ' once every queued ID has been queried for children.
        Dim vIndex As Integer = 1
        Dim vKeyList As New ArrayList
        vKeyList.Add(vSelectedAccID)
        vParentProjectId.Append("'" & vSelectedAccID & "',")
        Try
            While vKeyList.Count >= vIndex
                ' Quotes are doubled so that an ID holding a quote stays inside the literal.
                vSql = "SELECT ProjectID FROM Project WHERE ParentProjectID = '" & Convert.ToString(vKeyList(vIndex - 1)).Replace("'", "''") & "';"
                vReader = gf_ExecuteReader(vSql, CType(Session("cnGlobal"), OleDbConnection))
                While vReader.Read()
                    vKeyList.Add(vReader("ProjectID"))
                    vParentProjectId.Append("'" & vReader("ProjectID") & "',")
                End While
                gp_CloseReader(vReader)
                vIndex += 1
            End While
            'Remove the last comma.
            If vParentProjectId.Length <> 0 Then
                vParentProjectId = vParentProjectId.Remove(vParentProjectId.Length - 1, 1)
            End If
            Return vParentProjectId.ToString

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            ' After a failure, the IDs gathered so far are still returned, without the trailing
            ' comma.
            Return vParentProjectId.ToString.TrimEnd(","c)
        Finally
            gp_CloseReader(vReader)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the table is empty or FillTable is True; Fill adds rows to whatever the table
    ''' already holds.
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)

        ''''Fill project data table
        If f_dtProject.Rows.Count < 1 Or FillTable = True Then
            Dim gs_Sql3 As String
            gs_Sql3 = "SELECT Project.* FROM Project WHERE ProjectID=?"

            dAdapterDest = New OleDbDataAdapter(gs_Sql3, CStr(Session("gs_ConnectString")))
            ' A missing session value becomes an empty string, which matches no project.
            dAdapterDest.SelectCommand.Parameters.AddWithValue("@ProjectID", If(CStr(Session("ProjectID_projcenter")), String.Empty))
            dAdapterDest.Fill(f_dtProject)

        End If

    End Sub

#Region "Graphss"


    Protected Sub chkCumulativeData_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        fp_RefreshProjectTotals()
    End Sub
#End Region

    Protected Sub lnk_return_Click(ByVal sender As Object, ByVal e As EventArgs)
        Lnkclose_Click(Nothing, Nothing)
    End Sub

    Protected Sub Lnkclose_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Clear Project Session PRoject ID
        fp_SaveAccountDisplaySetting()

        Session("ProjectID_projectcenter") = ""
        Session("ProjectName_projectcenter") = ""
        Session("ViewBYAssign") = ""
        Session("TempTableProjectID") = Nothing

        ' Subtraction binds tighter than &, so a stored row index of 5 sends "&rowIndex=4".
        Response.Redirect("frmProjectCenterListView.aspx" & "?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & CInt(Me.ViewState("RowIndexForSelection")) - 1)

    End Sub

    Private Sub fp_RefreshComparisonTotals()
        Dim vBudgetCumulative As Integer
        Try
            ' Keeps "BUDGET COMPARISON" as it is and turns any other label into "CONTRACT
            ' COMPARISON" before the chart is redrawn; errors are silently ignored.
            If lblComparisonType.Text.ToUpper = "BUDGET COMPARISON" Then
                lblComparisonType.Text = "BUDGET"
                vBudgetCumulative = 0
            Else
                lblComparisonType.Text = "CONTRACT"
                vBudgetCumulative = -1
            End If
            lblComparisonType.Text = lblComparisonType.Text + " COMPARISON"
            Call fp_OverviewComparionChart(True)
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub

End Class
