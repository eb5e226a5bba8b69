' Builds a calendar view of allocations in which each parent grid row binds a nested child grid to
' the rows of Table2 in fds_Allocation whose EID matches that row. Parent data rows shade weekly
' cells that pass the standard hours and add their values to running totals kept in ViewState; the
' footer row then writes those totals out. Whether the view-by dropdown text ends in ", Hours" or
' ", Amounts" decides which columns are read, summed and currency-formatted, in both grids. Link,
' dropdown and checkbox handlers pass work to fill, paging and settings routines, and the settings
' are stored under the upper-cased session user id. The ViewState totals persist across postbacks,
' so the footer shows whatever has built up since those keys were last cleared.
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs once for each row in bind order, so every data row has added to the ViewState sums
    ''' before the footer branch reads them.
    ''' </summary>
    Private Sub gridCalview_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridCalview.RowDataBound
        Dim lds_GetChildrecordsforCalView As DataView
        Dim ls_aRowFilter As Object

        If e.Row.RowType = DataControlRowType.DataRow Then
            ' The child column map is rebuilt from this row's nested grid on every data row,
            ' before that grid is bound below.
            colCalViewGridChild = mdlWebUI.gf_fillColumnIndexFromGrid(CType(e.Row.FindControl("gridChildCalview"), GridView))
        End If
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim gridChildCalViewGrid As GridView = TryCast(e.Row.FindControl("gridChildCalview"), GridView)
            ' DefaultView is one view shared by the table, so its RowFilter stays set after use;
            ' each parent row sets its own filter before binding.
            lds_GetChildrecordsforCalView = fds_Allocation.Tables("Table2").DefaultView
            If ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") Then
                ' Child rows are those whose EID equals the value in cell 1 of the parent row.
                ls_aRowFilter = "EID = '" & e.Row.Cells(1).Text.Trim.Replace("'", "''") & "'"
            Else
                ls_aRowFilter = "EID = '" & e.Row.Cells(1).Text.Trim.Replace("'", "''") & "'"
            End If
            ' Single quotes are doubled so the filter stays a valid expression. For example, cell
            ' text A'1 becomes EID = 'A''1'.
            lds_GetChildrecordsforCalView.RowFilter = ls_aRowFilter
            gridChildCalViewGrid.DataSource = lds_GetChildrecordsforCalView
            gridChildCalViewGrid.DataBind()

            If ddViewByCalView.Text = Session("gs_Project_CusLabels_0") Then

            Else
                'Overallocate
                Dim aindex As Integer
                ' standard_hours is an Integer, so the 85% value below is rounded. For example, 40
                ' * 0.85 gives 34, and the monthly 173.332 * 0.85 = 147.33 gives 147.
                Dim standard_hours As Integer

                ' An empty cell renders as "&nbsp;". A missing, empty or non-positive standard
                ' falls back to 40, so the month scaling and CDbl below always receive a number.
                If (e.Row.Cells(3).Text = "&nbsp;") Then
                    ' This first test reads cell 3 by position, while the other tests look up the
                    ' StandardHours column by name.
                    e.Row.Cells(colCalViewGrid("StandardHours")).Text = 40
                ElseIf (e.Row.Cells(colCalViewGrid("StandardHours")).Text = "&nbsp;") Then
                    e.Row.Cells(colCalViewGrid("StandardHours")).Text = 40
                ElseIf e.Row.Cells(colCalViewGrid("StandardHours")).Text Is String.Empty Then
                    e.Row.Cells(colCalViewGrid("StandardHours")).Text = 40
                ElseIf CDbl(e.Row.Cells(colCalViewGrid("StandardHours")).Text) <= 0 Then
                    e.Row.Cells(colCalViewGrid("StandardHours")).Text = 40
                End If


                ' Monthly intervals scale the weekly standard by 4.3333 weeks, so 40 becomes
                ' 173.332. The product is written back to the cell as text.
                If ddInterval.SelectedValue = "Month" Then
                    If (e.Row.Cells(colCalViewGrid("StandardHours")).Text = "&nbsp;") Then
                    Else
                        e.Row.Cells(colCalViewGrid("StandardHours")).Text = 4.3333 * e.Row.Cells(colCalViewGrid("StandardHours")).Text.Trim()
                    End If
                End If

                standard_hours = e.Row.Cells(colCalViewGrid("StandardHours")).Text.Trim() * 0.85
                ' The shading runs only when the column map holds more than 10 columns. It checks
                ' WEEK1 to WEEK5 whatever fi_NumberofIntervals is.
                If colCalViewGrid.Count > 10 Then
                    For aindex = 1 To 5
                        ' Cell text is compared with numbers through late binding. With a standard
                        ' of 40 and a threshold of 34, a week of 42 is shaded red, 36 is shaded
                        ' amber and 30 is left unshaded.
                        If e.Row.Cells(colCalViewGrid("WEEK" & aindex)).Text.Trim() > CDbl(e.Row.Cells(colCalViewGrid("StandardHours")).Text.Trim()) Then
                            e.Row.Cells(colCalViewGrid("WEEK" & aindex)).BackColor = Color.FromArgb(255, 190, 175)
                        ElseIf e.Row.Cells(colCalViewGrid("WEEK" & aindex)).Text.Trim() > standard_hours Then
                            e.Row.Cells(colCalViewGrid("WEEK" & aindex)).BackColor = Color.FromArgb(255, 222, 158)
                        End If
                    Next
                End If

            End If

            'Actuals
            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" _
                    Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then
                ' The Actualhours key holds the hours total in Hours views and the amount total in
                ' any other view. The footer reads it back under the same condition.
                Me.ViewState("Actualhours") += CDbl(e.Row.Cells(colCalViewGrid("Actual Hours")).Text.Trim())
            Else
                Me.ViewState("Actualhours") += CDbl(e.Row.Cells(colCalViewGrid("Actual Amount")).Text.Trim())
                ' The sum is taken from the raw number before the cell is replaced by currency
                ' text, so reversing these two steps would make CDbl parse the formatted string.
                e.Row.Cells(colCalViewGrid("Actual Amount")).Text = FormatCurrency(e.Row.Cells(colCalViewGrid("Actual Amount")).Text, gs_DecimalPlacesForAmounts)
            End If
            'Scheduled
            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" _
                    Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then
                Me.ViewState("Scheduledhours") += CDbl(e.Row.Cells(colCalViewGrid("Scheduled Hours")).Text.Trim())
            Else
                Me.ViewState("Scheduledhours") += CDbl(e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text.Trim())
                e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text = FormatCurrency(e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text, gs_DecimalPlacesForAmounts)
            End If

            ' Each WEEKn column adds to its own Week key. The value is summed before it is
            ' formatted as currency, for the same reason as the actual and scheduled columns.
            For aIndex As Integer = 1 To fi_NumberofIntervals
                'Weeks
                Me.ViewState("Week" & aIndex) += CDbl(e.Row.Cells(colCalViewGrid("WEEK" & aIndex)).Text.Trim())
                If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" _
                    Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then
                    e.Row.Cells(colCalViewGrid("WEEK" & aIndex)).Text = FormatCurrency(e.Row.Cells(colCalViewGrid("WEEK" & aIndex)).Text, gs_DecimalPlacesForAmounts)
                End If

            Next

            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" _
        Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then
                ' Actual values above scheduled ones are shown in red, in hours or in amounts to
                ' match the view.
                If CDbl(e.Row.Cells(colCalViewGrid("Actual Hours")).Text.Trim()) > CDbl(e.Row.Cells(colCalViewGrid("Scheduled Hours")).Text.Trim()) Then
                    e.Row.Cells(colCalViewGrid("Actual Hours")).ForeColor = Color.Red
                End If
            Else
                If CDbl(e.Row.Cells(colCalViewGrid("Actual Amount")).Text.Trim()) > CDbl(e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text.Trim()) Then
                    e.Row.Cells(colCalViewGrid("Actual Amount")).ForeColor = Color.Red
                End If
            End If

        End If

        ' In the footer, the actual total is first rounded to 2 decimals and, outside Hours views,
        ' then formatted as currency. The scheduled and weekly totals are written as raw numbers
        ' unless currency formatting applies.
        If e.Row.RowType = DataControlRowType.Footer Then
            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" _
            Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then

                e.Row.Cells(colCalViewGrid("Actual Hours")).Text = FormatNumber(Me.ViewState("Actualhours"), 2, TriState.True)
            Else
                e.Row.Cells(colCalViewGrid("Actual Amount")).Text = FormatNumber(Me.ViewState("Actualhours"), 2, TriState.True)
                e.Row.Cells(colCalViewGrid("Actual Amount")).Text = FormatCurrency(e.Row.Cells(colCalViewGrid("Actual Amount")).Text, gs_DecimalPlacesForAmounts)
            End If
            If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" _
            Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then
                e.Row.Cells(colCalViewGrid("Scheduled Hours")).Text = Me.ViewState("Scheduledhours")
            Else
                e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text = Me.ViewState("Scheduledhours")
                e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text = FormatCurrency(e.Row.Cells(colCalViewGrid("Scheduled Amount")).Text, gs_DecimalPlacesForAmounts)
            End If

            For aIndex As Integer = 1 To fi_NumberofIntervals
                ' ViewState values are turned into strings on assignment, and currency formatting
                ' is added only in Amounts views.
                e.Row.Cells(colCalViewGrid("WEEK" & aIndex)).Text = Me.ViewState("Week" & aIndex)
                If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" _
                Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then
                    e.Row.Cells(colCalViewGrid("WEEK" & aIndex)).Text = FormatCurrency(e.Row.Cells(colCalViewGrid("WEEK" & aIndex)).Text, gs_DecimalPlacesForAmounts)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' There is no Handles clause, so this runs only where it is attached to a nested grid's
    ''' RowDataBound event.
    ''' </summary>
    Protected Sub gridChildCalview_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.Header Then
            ' Columns 4 and 5 are given the header names that the code below looks up in
            ' colCalViewGridChild. A view text that matches no Case leaves the headers as they
            ' are.
            Select Case (ddViewByCalView.SelectedItem.Text)
                Case Session("gs_Project_CusLabels_0") & ", Hours"
                    CType(sender, GridView).Columns(4).HeaderText = "Actual Hours"
                    CType(sender, GridView).Columns(5).HeaderText = "Scheduled Hours"
                Case Session("gs_Project_CusLabels_0") & ", Amounts"
                    CType(sender, GridView).Columns(4).HeaderText = "Actual Amount"
                    CType(sender, GridView).Columns(5).HeaderText = "Scheduled Amount"
                Case Session("gs_Employee_CusLabels_0") & ", Hours"
                    CType(sender, GridView).Columns(4).HeaderText = "Actual Hours"
                    CType(sender, GridView).Columns(5).HeaderText = "Scheduled Hours"
                Case Session("gs_Employee_CusLabels_0") & ", Amounts"
                    CType(sender, GridView).Columns(4).HeaderText = "Actual Amount"
                    CType(sender, GridView).Columns(5).HeaderText = "Scheduled Amount"
            End Select
        End If


        If e.Row.RowType = DataControlRowType.DataRow Then
            ' The map is rebuilt from the grid that raised the event, so it describes this nested
            ' grid rather than the one last seen by the parent handler.
            colCalViewGridChild = mdlWebUI.gf_fillColumnIndexFromGrid(CType(sender, GridView))
        End If
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' The actual-versus-scheduled check is skipped when the map is Nothing or empty.
            If Not colCalViewGridChild Is Nothing Then
                If colCalViewGridChild.Count > 0 Then

                    If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Hours" _
                        Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Hours" Then
                        If Convert.ToDouble(e.Row.Cells(colCalViewGridChild("Actual Hours")).Text.Trim()) > Convert.ToDouble(e.Row.Cells(colCalViewGridChild("Scheduled Hours")).Text.Trim()) Then
                            e.Row.Cells(colCalViewGridChild("Actual Hours")).ForeColor = Color.Red
                        End If
                    Else
                        If Convert.ToDouble(e.Row.Cells(colCalViewGridChild("Actual Amount")).Text.Trim()) > Convert.ToDouble(e.Row.Cells(colCalViewGridChild("Scheduled Amount")).Text.Trim()) Then
                            e.Row.Cells(colCalViewGridChild("Actual Amount")).ForeColor = Color.Red
                        End If
                        e.Row.Cells(colCalViewGridChild("Actual Amount")).Text = FormatCurrency(e.Row.Cells(colCalViewGridChild("Actual Amount")).Text, gs_DecimalPlacesForAmounts)
                        e.Row.Cells(colCalViewGridChild("Scheduled Amount")).Text = FormatCurrency(e.Row.Cells(colCalViewGridChild("Scheduled Amount")).Text, gs_DecimalPlacesForAmounts)
                    End If
                End If
            End If
            ' Weekly cells are formatted as currency only in Amounts views. Hours views leave the
            ' bound numbers unchanged.
            For aIndex As Integer = 1 To fi_NumberofIntervals
                If ddViewByCalView.SelectedItem.Text = Session("gs_Project_CusLabels_0") & ", Amounts" _
                    Or ddViewByCalView.SelectedItem.Text = Session("gs_Employee_CusLabels_0") & ", Amounts" Then
                    e.Row.Cells(colCalViewGridChild("WEEK" & aIndex)).Text = FormatCurrency(e.Row.Cells(colCalViewGridChild("WEEK" & aIndex)).Text, gs_DecimalPlacesForAmounts)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Refresh rebuilds the calendar view through fp_fillCalView, as a change of interval does
    ''' below.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        fp_fillCalView()
    End Sub

    ''' <summary>
    ''' The Next and Previous links pass straight to fp_NextSevenWeeks and fp_PreviousSevenWeeks.
    ''' </summary>
    Private Sub lnkNext7Weeks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNext7Weeks.Click
        fp_NextSevenWeeks()
    End Sub

    Private Sub lnkPrevious7Weeks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrevious7Weeks.Click
        fp_PreviousSevenWeeks()
    End Sub
    Private Sub ddInterval_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddInterval.SelectedIndexChanged
        fp_fillCalView()
    End Sub
    ''' <summary>
    ''' The checkbox state is stored as "1" or "0" under CHECK_CONFLICT_ALLOCATE, through the
    ''' session's shared OleDb connection, for the upper-cased user id.
    ''' </summary>
    Private Sub chk_Conflict_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_Conflict.CheckedChanged
        If (chk_Conflict.Checked) Then

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CHECK_CONFLICT_ALLOCATE", "1", True, UCase(Session("gs_UserID")))

        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CHECK_CONFLICT_ALLOCATE", "0", True, UCase(Session("gs_UserID")))
        End If

    End Sub

    ''' <summary>
    ''' The view-by and interval choices are saved as dropdown indexes, not texts, so restoring them
    ''' depends on the dropdown items keeping their order. The period start is saved as its trimmed
    ''' text.
    ''' </summary>
    Private Sub fp_SaveCalViewUserSettings()
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALVIEW_VIEWBY_ALLOCATE", CStr(ddViewByCalView.SelectedIndex), True, UCase(Session("gs_UserID")))
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALVIEW_STARTDATE_ALLOCATE", CStr(txtPeriodIncluding.Text.Trim), True, UCase(Session("gs_UserID")))
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CALVIEW_INTERVAL_ALLOCATE", CStr(ddInterval.SelectedIndex), True, UCase(Session("gs_UserID")))
    End Sub

End Class
End Namespace
