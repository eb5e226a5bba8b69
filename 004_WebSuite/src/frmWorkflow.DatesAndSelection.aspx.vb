' Works out the date range for the workflow search from the time-frame dropdown and the date
' boxes. It also records which workflow entry the user picked, either in the parent grid or in a
' child grid nested inside its rows. fp_GetBetweenDates returns its range through ByRef strings,
' and for the bi-weekly and semi-monthly choices it writes the aligned period back into the date
' boxes. Both selection handlers save the chosen row's record ID, type, employee and memo in
' ViewState and translate the type label into an enWorkFlowScreens value. They then call
' fp_ClearSelection so that only one row across both grid levels keeps the highlight style.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Turns the selected time frame into a from/to pair, each run through MakeUSDATE before it is
    ''' handed back. A time frame matching no branch keeps the 1/1/1980 to 1/1/2099 defaults.
    ''' </summary>
    Sub fp_GetBetweenDates(ByRef pd_FromDate As String, ByRef pd_ToDate As String)

        Dim ld_FromDate As String = "1/1/1980"
        Dim ld_ToDate As String = "1/1/2099"
        Dim ls_Day As String
        Dim sngtemp As Short
        Dim sngTemp2 As Short
        Dim lngTemp4 As Short

        ' Blank date boxes fall back to today, so every branch below that reads them has a date to
        ' convert.
        If dateFrom.Text = "" Then
            dateFrom.Text = Now.ToShortDateString
        End If
        If dateTo.Text = "" Then
            dateTo.Text = Now.ToShortDateString
        End If

        Try
            ls_Day = UCase(Trim(cmbTimeFrame.Text))

            If ls_Day = "DAY" Then
                ld_FromDate = dateFrom.Text
                ld_ToDate = ld_FromDate

            ElseIf ls_Day = "WEEK" Then
                'get the search date 
                ld_FromDate = dateFrom.Text
                ' Weekday with Sunday first yields 1 to 7, and fs_FirstDay is compared on that
                ' scale. A date after the first day gets a negative offset back to it. A date
                ' before it gets a positive offset that lands a week ahead, so seven days are
                ' taken off. With fs_FirstDay 2, a Wednesday (4) gives -2 and the Monday before; a
                ' Sunday (1) gives +1, the next Monday, then the Monday before.
                If Weekday(CDate(ld_FromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(fs_FirstDay) Then
                    sngtemp = -1 * ((Weekday(CDate(ld_FromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)) - CInt(fs_FirstDay))
                    ld_FromDate = DateAdd(DateInterval.Day, sngtemp, CDate(ld_FromDate))
                    If sngtemp > 0 Then
                        ld_FromDate = DateAdd(DateInterval.Day, (-7), CDate(ld_FromDate))
                    End If

                End If
                ' The week is seven days inclusive: the aligned first day plus six.
                ld_ToDate = DateAdd("d", 6, CDate(ld_FromDate))

            ElseIf ls_Day = "MONTH" Then
                'get the search date 
                ld_FromDate = dateFrom.Text
                ld_ToDate = dateTo.Text

                ' Day of month minus one steps back to the 1st; the FirstDayOfWeek argument has no
                ' effect on a day part. For 17 March, 16 days back gives 1 March, and a month on
                ' less a day gives 31 March.
                sngTemp2 = Val(DatePart(DateInterval.Day, CDate(ld_FromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)) - 1
                ld_FromDate = DateAdd(DateInterval.Day, (-1 * sngTemp2), CDate(ld_FromDate))
                ld_ToDate = DateAdd(DateInterval.Month, 1, CDate(ld_FromDate))
                ld_ToDate = DateAdd(DateInterval.Day, (-1), CDate(ld_ToDate))

            ElseIf ls_Day = "YEAR" Then
                'get the search date 
                ld_FromDate = dateFrom.Text
                ld_ToDate = dateTo.Text

                ' Year reads the typed date. The end date then reads the year from the rebuilt
                ' first-of-January string, so both ends share one year.
                ld_FromDate = "1/1/" & Year(ld_FromDate)
                ld_ToDate = "December 31 " & Year(ld_FromDate)

            ElseIf ls_Day = "ALL" Then

                ' Both spellings still pass through CDate and MakeUSDATE at the end, like every
                ' other branch.
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ld_FromDate = "Jan 01 1900"
                    ld_ToDate = "Jan 01 2099"
                Else
                    ld_FromDate = "1/1/1900"
                    ld_ToDate = "1/1/2099"
                End If

            ElseIf ls_Day = "CUSTOM" Then
                ld_FromDate = dateFrom.Text
                ld_ToDate = dateTo.Text

            ElseIf ls_Day = "BI-WEEKLY" Then

                'get the search date 
                ld_FromDate = dateFrom.Text

                ' Same first-day alignment as WEEK, then a 14-day span. Unlike WEEK, the aligned
                ' period is written back into the date boxes so the page shows it.
                If Weekday(CDate(ld_FromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(fs_FirstDay) Then
                    lngTemp4 = -1 * ((Weekday(CDate(ld_FromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday)) - CInt(fs_FirstDay))
                    ld_FromDate = DateAdd(DateInterval.Day, lngTemp4, CDate(ld_FromDate))
                    If lngTemp4 > 0 Then
                        ld_FromDate = DateAdd(DateInterval.Day, (-7), CDate(ld_FromDate))
                    End If

                End If
                ld_ToDate = DateAdd("d", 13, CDate(ld_FromDate))

                dateFrom.Text = ld_FromDate
                dateTo.Text = ld_ToDate

            ElseIf ls_Day = "SEMI-MONTHLY" Then
                lblTo.Visible = True
                dateTo.Visible = True
                lblFrom.Text = "Period From:"
                Dim dt As DateTime = DateTime.Parse(Me.dateFrom.Text)
                Dim dtNext As DateTime

                ' Splits the month into the 1st to 15th and the 16th to month end. After the 15th,
                ' the 16th plus a month less 16 days is the last day of the current month,
                ' whatever its length. For example, 20 February gives 16 February, then 16 March,
                ' then 28 February in a non-leap year.
                If dt.Day > 15 Then
                    dt = dt.AddDays(16 - dt.Day)
                    dtNext = dt
                    dtNext = dtNext.AddMonths(1)
                    dtNext = dtNext.AddDays(-16)
                Else
                    dt = dt.AddDays(1 - dt.Day)
                    dtNext = dt.AddDays(14)
                End If

                ' The DateTime values are converted to text in the boxes and read back, so the
                ' outputs take the same string path as the other branches.
                dateFrom.Text = dt
                dateTo.Text = dtNext
                ld_FromDate = dateFrom.Text
                ld_ToDate = dateTo.Text
            End If

            ' Outputs are normalised through MakeUSDATE only when no exception occurs; Exit Sub
            ' still runs the Finally block.
            ld_FromDate = MakeUSDATE(CDate(ld_FromDate), False)
            ld_ToDate = MakeUSDATE(CDate(ld_ToDate), False)
            Exit Sub
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The outputs are assigned here on both the normal and the exception path. After an
            ' error the caller gets whatever the locals held at that point, possibly not yet
            ' passed through MakeUSDATE.
            pd_FromDate = ld_FromDate
            pd_ToDate = ld_ToDate
        End Try
    End Sub
    ''' <summary>
    ''' Reacts only to the nested grid with ID WorkflowGridChild1. Its columns sit one place left of
    ''' the parent grid's, so the same fields come from cells 2, 4, 6, 7 and 9 instead of 3, 5, 7, 8
    ''' and 10.
    ''' </summary>
    Public Sub WrkFlowGridChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If DirectCast(sender, DataGrid).ID = "WorkflowGridChild1" Then
            ViewState("RowSelected") = "ChildGrid"
            ' DataGrid renders empty cells as "&nbsp;", so it is stripped before converting the
            ' memo.
            txtMemo.Text = CRTF2Text(DirectCast(sender, DataGrid).SelectedItem.Cells(9).Text.Replace("&nbsp;", ""))
            ViewState("LinkedRecordID") = DirectCast(sender, DataGrid).SelectedItem.Cells(7).Text
            ViewState("EntryType") = DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text
            ViewState("WorkFlowType") = DirectCast(sender, DataGrid).SelectedItem.Cells(6).Text
            ' ========================================================================
            ' Change the Row to Active Screen ID of the Particular Row of Grid
            ' ========================================================================
            ViewState("EmpID") = DirectCast(sender, DataGrid).SelectedItem.Cells(4).Text
            ' EntryType first holds the raw label text. It is replaced by an enWorkFlowScreens
            ' value when the label equals a session custom label or a fixed name; text matching
            ' none stays as read.
            If DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = Session("TECustomLabel").ToString Then
                ViewState("EntryType") = enWorkFlowScreens.TimeEntry
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = Session("ELCustomLabel").ToString Then
                ViewState("EntryType") = enWorkFlowScreens.ExpenseLog
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = Session("VNDRCustonLabel") & " Bills" Then
                ViewState("EntryType") = enWorkFlowScreens.VendorBill
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = Session("PurchaseOrder_CustomLabel").ToString Then
                ViewState("EntryType") = enWorkFlowScreens.Purchase_Order
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = "Invoice" Then
                ViewState("EntryType") = enWorkFlowScreens.Invoices
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = "PTO" Then
                ViewState("EntryType") = enWorkFlowScreens.PTO
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = Session("Estimate_CustomLabel") Then
                ViewState("EntryType") = enWorkFlowScreens.Estimates
            ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(2).Text = Session("Budget_CustomLabel") Then
                ViewState("EntryType") = enWorkFlowScreens.Budget
            End If
            fp_ClearSelection(sender, "Child")
        End If

    End Sub
    ''' <summary>
    ''' Walks every parent row, finds its nested WorkflowGridChild1 grid and clears its highlight
    ''' class. It then puts the class on the parent grid or on the sender child grid, so one grid
    ''' shows a selected row. psender is used only in the Child case.
    ''' </summary>
    Private Sub fp_ClearSelection(ByVal psender As Object, ByVal pGridType As String)
        'Grid selection clear 
        For llngcntr As Integer = 0 To gridWorkFlow.Items.Count - 1
            If DirectCast(gridWorkFlow.Items(llngcntr).FindControl("WorkflowGridChild1"), DataGrid).SelectedItemStyle.CssClass = "BQGridNewSelectedRow" Then
                DirectCast(gridWorkFlow.Items(llngcntr).FindControl("WorkflowGridChild1"), DataGrid).SelectedItemStyle.CssClass = ""
            End If
        Next
        If pGridType = "Parent" Then
            gridWorkFlow.SelectedItemStyle.CssClass = "BQGridNewSelectedRow"
        Else
            gridWorkFlow.SelectedItemStyle.CssClass = ""
            DirectCast(psender, DataGrid).SelectedItemStyle.CssClass = "BQGridNewSelectedRow"
        End If
    End Sub
    ''' <summary>
    ''' Passes the grid to gp_SpanDataGridFooter during PreRender, after postback events such as the
    ''' selection handlers have run.
    ''' </summary>
    Private Sub gridWorkFlow_PreRender(sender As Object, e As System.EventArgs) Handles gridWorkFlow.PreRender
        gp_SpanDataGridFooter(gridWorkFlow)
    End Sub

    ''' <summary>
    ''' Parent-row counterpart of the child handler, reading each field from one cell further right.
    ''' </summary>
    Protected Sub gridWorkFlow_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridWorkFlow.SelectedIndexChanged
        ViewState("RowSelected") = "ParentGrid"
        ViewState("LinkedRecordID") = DirectCast(sender, DataGrid).SelectedItem.Cells(8).Text
        ViewState("EntryType") = DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text
        ViewState("WorkFlowType") = DirectCast(sender, DataGrid).SelectedItem.Cells(7).Text

        ViewState("EmpID") = DirectCast(sender, DataGrid).SelectedItem.Cells(5).Text
        txtMemo.Text = CRTF2Text(DirectCast(sender, DataGrid).SelectedItem.Cells(10).Text.Replace("&nbsp;", ""))
        ' Only these six labels are mapped; any other text stays in EntryType as read from the
        ' cell.
        If DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text = Session("TECustomLabel").ToString Then
            ViewState("EntryType") = enWorkFlowScreens.TimeEntry
        ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text = Session("ELCustomLabel").ToString Then
            ViewState("EntryType") = enWorkFlowScreens.ExpenseLog
        ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text = Session("VNDRCustonLabel") & " Bills" Then
            ViewState("EntryType") = enWorkFlowScreens.VendorBill
        ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text = Session("PurchaseOrder_CustomLabel").ToString Then
            ViewState("EntryType") = enWorkFlowScreens.Purchase_Order
        ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text = "Invoice" Then
            ViewState("EntryType") = enWorkFlowScreens.Invoices
        ElseIf DirectCast(sender, DataGrid).SelectedItem.Cells(3).Text = "PTO" Then
            ViewState("EntryType") = enWorkFlowScreens.PTO
        End If
        fp_ClearSelection(sender, "Parent")
    End Sub
End Class
