' Configures and drives the workflow grid on this page: it maps a set of generic bound columns to
' the fields of each screen type, rewrites module codes as display labels, masks amounts the user
' may not see, and handles refresh, delete and expand/collapse of linked child rows. Grid loading
' is always handed to fp_getDetailsInGrid, which the refresh, delete, row-command and time-frame
' handlers each call after changing state. Session supplies the connection, user id, labels and
' delete rights, while ViewState holds the saved filter, the selected row and the security flags.
' fp_GetDefaults sets fs_FirstDay, which fp_SetDate reads, so the defaults must be loaded before
' dates are recalculated.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

#Region "GLOVARS"


#End Region

#Region " FORM SETTINGS "


#End Region

#Region "FUNCTIONS"

    ''' <summary>
    ''' Grid columns 12 to 16 are five general-purpose slots whose meaning changes with the screen
    ''' type; they must be BoundColumn instances, or the implicit casts below fail at run time.
    ''' </summary>
    Private Sub fp_CustomiseGridColumns(ByVal l_enTables As enWorkFlowScreens)
        Dim l_BoundColumn1 As WebControls.BoundColumn = gridWorkFlow.Columns(12)
        Dim l_BoundColumn2 As WebControls.BoundColumn = gridWorkFlow.Columns(13)
        Dim l_BoundColumn3 As WebControls.BoundColumn = gridWorkFlow.Columns(14)
        Dim l_BoundColumn4 As WebControls.BoundColumn = gridWorkFlow.Columns(15)
        Dim l_BoundColumn5 As WebControls.BoundColumn = gridWorkFlow.Columns(16)
        ' DataField and SortExpression are cleared first so that fields from the previously shown
        ' screen never carry over; HeaderText is not cleared, and a screen value that matches no
        ' Case keeps the old headers and visibility with empty fields.
        l_BoundColumn1.DataField = ""
        l_BoundColumn2.DataField = ""
        l_BoundColumn3.DataField = ""
        l_BoundColumn4.DataField = ""
        l_BoundColumn5.DataField = ""

        l_BoundColumn1.SortExpression = ""
        l_BoundColumn2.SortExpression = ""
        l_BoundColumn3.SortExpression = ""
        l_BoundColumn4.SortExpression = ""
        l_BoundColumn5.SortExpression = ""

        ' Columns 15 and 16 (slots 4 and 5) are the Rate/Cost and Amount cells that
        ' gridWorkFlow_ItemDataBound masks for time entry and expense rows, so moving these fields
        ' changes what the security rules hide.
        Select Case l_enTables
            Case enWorkFlowScreens.TimeEntry, enWorkFlowScreens.ExpenseLog
                l_BoundColumn1.DataField = "ProjectID"
                ' The project header uses the session's custom project label, so with a label of
                ' "Job" the header reads "Job ID".
                l_BoundColumn1.HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                l_BoundColumn1.SortExpression = "ProjectID"
                l_BoundColumn1.Visible = True
                ' Time entry and expense log share slots 1 and 5 and differ only in slots 2 to 4,
                ' which are filled here and then given matching sort expressions below.
                If l_enTables = enWorkFlowScreens.ExpenseLog Then
                    l_BoundColumn2.DataField = "ExpID"
                    l_BoundColumn2.HeaderText = "Expense"
                    l_BoundColumn3.DataField = "Units"
                    l_BoundColumn3.HeaderText = "Units"
                    l_BoundColumn4.DataField = "Cost"
                    l_BoundColumn4.HeaderText = "Cost"
                Else
                    l_BoundColumn2.DataField = "ActivityID"
                    l_BoundColumn2.HeaderText = "Activity"
                    l_BoundColumn3.DataField = "Hours"
                    l_BoundColumn3.HeaderText = "Hours"
                    l_BoundColumn4.DataField = "Rate"
                    l_BoundColumn4.HeaderText = "Rate"
                End If
                ' Sorting uses the same field name as the data, so copying DataField keeps each
                ' header sortable on whichever field the branch above chose.
                l_BoundColumn2.SortExpression = l_BoundColumn2.DataField
                l_BoundColumn2.Visible = True
                l_BoundColumn3.SortExpression = l_BoundColumn3.DataField
                l_BoundColumn3.Visible = True
                l_BoundColumn4.SortExpression = l_BoundColumn4.DataField
                l_BoundColumn4.Visible = True
                l_BoundColumn5.DataField = "Amount"
                l_BoundColumn5.HeaderText = "Amount"
                l_BoundColumn5.SortExpression = "Amount"
                l_BoundColumn5.Visible = True
            Case enWorkFlowScreens.Purchase_Order
                l_BoundColumn1.DataField = "PONumber"
                l_BoundColumn1.HeaderText = "PO Number"
                l_BoundColumn1.SortExpression = "PONumber"
                l_BoundColumn1.Visible = True

                l_BoundColumn2.DataField = "Amount"
                l_BoundColumn2.HeaderText = "Amount"
                l_BoundColumn2.SortExpression = "Amount"
                l_BoundColumn2.Visible = True

                ' Slots left unused are hidden so columns set by an earlier screen do not linger.
                l_BoundColumn3.Visible = False
                l_BoundColumn4.Visible = False
                l_BoundColumn5.Visible = False

            Case enWorkFlowScreens.VendorBill
                l_BoundColumn1.DataField = "BillNumber"
                l_BoundColumn1.HeaderText = "Bill Number"
                l_BoundColumn1.SortExpression = "BillNumber"
                l_BoundColumn1.Visible = True

                l_BoundColumn2.DataField = "Amount"
                l_BoundColumn2.HeaderText = "Amount"
                l_BoundColumn2.SortExpression = "Amount"
                l_BoundColumn2.Visible = True

                l_BoundColumn3.Visible = False
                l_BoundColumn4.Visible = False
                l_BoundColumn5.Visible = False

            Case enWorkFlowScreens.PTO
                l_BoundColumn1.DataField = "Hours"
                l_BoundColumn1.HeaderText = "Hours"
                l_BoundColumn1.SortExpression = "Hours"
                l_BoundColumn1.Visible = True

                l_BoundColumn2.Visible = False
                l_BoundColumn3.Visible = False
                l_BoundColumn4.Visible = False
                l_BoundColumn5.Visible = False

            Case enWorkFlowScreens.Invoices
                l_BoundColumn1.DataField = "TransactionInvNum"
                l_BoundColumn1.HeaderText = "Inv#"
                l_BoundColumn1.SortExpression = "TransactionInvNum"
                l_BoundColumn1.Visible = True

                l_BoundColumn2.DataField = "ClientID"
                l_BoundColumn2.HeaderText = "Client ID"
                l_BoundColumn2.SortExpression = "ClientID"
                l_BoundColumn2.Visible = True

                l_BoundColumn3.DataField = "ProjectID"
                l_BoundColumn3.HeaderText = "Project ID"
                l_BoundColumn3.SortExpression = "ProjectID"
                l_BoundColumn3.Visible = True

                l_BoundColumn4.DataField = "TransactionInvBillAmt"
                l_BoundColumn4.HeaderText = "Amount"
                l_BoundColumn4.SortExpression = "TransactionInvBillAmt"
                l_BoundColumn4.Visible = True

                l_BoundColumn5.Visible = False

            ' Every slot is emptied and hidden, leaving only the fixed grid columns.
            Case enWorkFlowScreens.All
                l_BoundColumn1.DataField = ""
                l_BoundColumn1.SortExpression = ""
                l_BoundColumn1.Visible = False
                l_BoundColumn2.DataField = ""
                l_BoundColumn2.SortExpression = ""
                l_BoundColumn2.Visible = False
                l_BoundColumn3.DataField = ""
                l_BoundColumn3.SortExpression = ""
                l_BoundColumn3.Visible = False
                l_BoundColumn4.DataField = ""
                l_BoundColumn4.SortExpression = ""
                l_BoundColumn4.Visible = False
                l_BoundColumn5.DataField = ""
                l_BoundColumn5.SortExpression = ""
                l_BoundColumn5.Visible = False
        End Select

    End Sub

#End Region

#Region " REFRESH THE GRID "

    ' **********************************************************************************
    '   lnkRefresh_Click()
    '   OVERVIEW: Refresh the workflow grid
    '
    ' **********************************************************************************
    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' refresh grid
        fp_getDetailsInGrid(False, "", False, Nothing)
        ' The filter is saved after the reload, so the stored filter matches what is now on
        ' screen.
        fp_SaveSelFilter()
    End Sub

#End Region

#Region " SAVE SELECTED FILTER "

    ''' <summary>
    ''' Builds the current filter as one string with Chr(254) between fields, keeps it in the user's
    ''' settings and in ViewState, and gives four fields normally or six for a custom range.
    ''' </summary>
    Private Sub fp_SaveSelFilter()
        Dim ls_SaveMe As String

        ' Save the selections into a saved setting.
        ls_SaveMe = txtActionBy.Text & Chr(254) & cmbModuleId.SelectedValue & Chr(254) & cmbActionType.SelectedValue
        ' The time frame is stored by index, not value, so reordering that list changes which
        ' option a saved filter restores.
        ls_SaveMe = ls_SaveMe & Chr(254) & cmbTimeFrame.SelectedIndex.ToString()
        ' Only a custom range keeps its typed dates, because the other frames work out their dates
        ' from the option itself; e.g. action by "U1", module "8", type "A", index 3 saves four
        ' fields, while a custom frame adds the from and to dates.
        If cmbTimeFrame.SelectedValue = "Custom" Then
            ls_SaveMe = ls_SaveMe & Chr(254) & dateFrom.Text
            ls_SaveMe = ls_SaveMe & Chr(254) & dateTo.Text
        End If

        ' Write it to the settings
        Call gf_WriteSettings(Session("cnGlobal"), "LAST_WORKFLOW_FILTER", ls_SaveMe, True, Session("gs_UserID").ToString)

        ' ViewState keeps a copy for later postbacks of this page without another settings read.
        ViewState("LAST_WORKFLOW_FILTER") = ls_SaveMe
    End Sub

#End Region

#Region " DELETE GRID ITEM "
    ''' <summary>
    ''' Deletes a workflow row only when the session allows deleting; without delete-for-all rights
    ''' the row's owner cell must match the current user, ignoring case and surrounding spaces.
    ''' </summary>
    Protected Sub gridWorkFlow_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridWorkFlow.DeleteCommand
        ' CHECK IF WE HAVE DELETE RIGTHS FOR CURRENT USER 
        If Session("AllowDelete") = True Then
            ' CHECK IF WE HAVE DELETE RIGTHS FOR THE RECORD OF OTHERS USERS 
            If Session("AllowDeleteforAll") = False Then
                ' IF NOT PREVENT DELETE
                If e.Item.Cells(If(source.id = "WorkflowGridChild1", 3, 4)).Text.ToUpper().Trim() <> Session("gs_UserID").ToString().ToUpper().Trim() Then
                    ' A row owned by someone else is skipped silently, with no message and no
                    ' reload.
                    Exit Sub
                End If
            End If
            ' The child grid's columns sit one place left of the main grid's, so each cell index
            ' here is one lower than its counterpart in the main grid.
            If source.id = "gridWorkFlow" Then
                gf_DeleteFromWorkFlow(e.Item.Cells(11).Text, False, e.Item.Cells(8).Text, e.Item.Cells(7).Text)
            ElseIf source.id = "WorkflowGridChild1" Then
                gf_DeleteFromWorkFlow(e.Item.Cells(10).Text, False, e.Item.Cells(7).Text, e.Item.Cells(6).Text)
            End If
            ' The grid is reloaded so the deleted row disappears, and the stored selection is
            ' cleared because it may point at the removed record.
            fp_getDetailsInGrid(False, "", False, Nothing)
            ViewState("RowSelected") = ""
            ViewState("LinkedRecordID") = ""
            gridWorkFlow.SelectedIndex() = -1
        End If
    End Sub
#End Region

#Region " GRID ITEM COMMAND "
    ''' <summary>
    ''' Expands or collapses a row's linked child records by swapping the plus/minus image and
    ''' showing or hiding the nested grid, then reloads that grid and relabels its module codes.
    ''' </summary>
    Protected Sub gridWorkFlow_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridWorkFlow.ItemCommand
        ' Rows without the expander image, such as rows with no nested layout, are ignored
        ' entirely.
        If DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton) IsNot Nothing Then
            ''Changes the Image URL in each postback
            If DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif" Then
                ' Plus means collapsed, so clicking it shows the nested grid and switches to
                ' minus; the reverse branch hides it again.
                DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif"
                DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Style("display") = "block"
            ElseIf DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Then
                DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
                DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Style("display") = "none"
            End If

            ' The memo box is filled from the clicked row's cell 10 whenever the nested grid
            ' exists, whether the row was just expanded or collapsed.
            If DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid) IsNot Nothing Then
                ' The memo cell holds rich text; after conversion, the "&nbsp;" an empty cell
                ' renders as is removed.
                txtMemo.Text = CRTF2Text(e.Item.Cells(10).Text.Trim()).ToString().Replace("&nbsp;", "")

                ' Cell 8 holds the record id that the linked rows point to; passing it with True
                ' and the nested grid loads the child rows into that grid instead of the main one.
                Call fp_getDetailsInGrid(False, e.Item.Cells(8).Text.Trim(), True, DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid))
                Dim I As Integer = 0
                Dim Lint_Cnt As Integer
                ' After binding, module codes in the child grid's cell 2 are replaced with the
                ' same labels used in the main grid's cell 3, e.g. "8" becomes the time entry
                ' custom label.
                For Lint_Cnt = I To DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items.Count() - 1
                    If DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items.Count > 0 Then
                        If DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "8" Then
                            DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = Session("TECustomLabel").ToString()
                        ElseIf DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "7" Then
                            DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = Session("ELCustomLabel").ToString()
                        ElseIf DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "11" Then
                            DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = Session("VNDRCustonLabel") & " Bills"
                        ElseIf DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "15" Then
                            DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = Session("PurchaseOrder_CustomLabel").ToString()
                        ElseIf DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "9" Then
                            DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "Invoice"
                        ElseIf DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "16" Then
                            DirectCast(e.Item.FindControl("WorkflowGridChild1"), System.Web.UI.WebControls.DataGrid).Items(Lint_Cnt).Cells(2).Text = "PTO"
                        End If
                    End If
                Next
            End If
        End If

    End Sub
#End Region

#Region " GRID ITEM DATABIND "
    ''' <summary>
    ''' Runs once per bound row, rewriting module codes into labels for every item type, then, for
    ''' data rows only, setting up the expander and masking amounts the user may not see.
    ''' </summary>
    Protected Sub gridWorkFlow_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridWorkFlow.ItemDataBound
        ' Header and footer rows pass through this mapping too, but their text never equals these
        ' codes, so they keep their text.
        If e.Item.Cells(3).Text = "8" Then
            e.Item.Cells(3).Text = Session("TECustomLabel").ToString()
        ElseIf e.Item.Cells(3).Text = "7" Then
            e.Item.Cells(3).Text = Session("ELCustomLabel").ToString()
        ElseIf e.Item.Cells(3).Text = "11" Then
            e.Item.Cells(3).Text = Session("VNDRCustonLabel") & " Bills"
        ElseIf e.Item.Cells(3).Text = "15" Then
            e.Item.Cells(3).Text = Session("PurchaseOrder_CustomLabel").ToString()
        ElseIf e.Item.Cells(3).Text = "9" Then
            e.Item.Cells(3).Text = "Invoice"
        ElseIf e.Item.Cells(3).Text = "16" Then
            e.Item.Cells(3).Text = "PTO"
        ElseIf e.Item.Cells(3).Text = "12" Then
            e.Item.Cells(3).Text = Session("Estimate_CustomLabel").ToString()
        ElseIf e.Item.Cells(3).Text = "18" Then
            e.Item.Cells(3).Text = Session("Budget_CustomLabel").ToString()
        End If

        ' Only data rows, whether plain, alternating, selected or in edit, get the expander and
        ' security handling below.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            ' Counts workflow rows whose LinkedRecordID equals this row's cell 8; single quotes
            ' are doubled so a quote inside the id stays part of the string literal.
            Dim result As Object = gf_ExecuteQueryScalar("SELECT Count(LinkedRecordID) FROM Workflow WHERE LinkedRecordID = '" & Replace(Trim(e.Item.Cells(8).Text), "'", "''") & "' ;", Session("cnGlobal"))

            ' Any linked record makes the row expandable by showing the plus image; with a count
            ' of zero the image stays as set in the markup.
            If CInt(result) > 0 Then
                DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif"
            End If

            ' An empty bound cell renders as "&nbsp;", so a row with no module code loses its
            ' click script.
            If e.Item.Cells(3).Text = "&nbsp;" Then
                ' An empty module cell renders as "&nbsp;", so such rows lose their client click
                ' script.
                DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).Attributes.Remove("onclick")
            End If

            ' The expander is enabled only while it shows plus or minus, which ties enabling to
            ' the linked-record check above.
            If (DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tminus.gif" Or DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).ImageUrl = "~/Theme/CustomImages/tplus.gif") Then
                DirectCast(e.Item.FindControl("ImageP"), System.Web.UI.WebControls.ImageButton).Enabled = True
            End If

            ' WORK WITH SECURITY ON TIMESHEET
            If cmbModuleId.SelectedValue = "8" Then
                ' For module "8" a missing rate-visibility flag compares as False here, so the
                ' rate is masked unless the flag was stored as True; the cost-rate rule applies
                ' only when rates may be shown.
                If ViewState("TEShowBillRateCostRate") = False Then
                    ' Cell 15 is slot 4, bound to Rate for time entry by fp_CustomiseGridColumns;
                    ' the tooltip tells the user why a dash is shown.
                    e.Item.Cells(15).Text = "-"
                    e.Item.Cells(15).ToolTip = "Cannot show Rate due to security."
                ElseIf ViewState("TEHideCostRate") = True Then
                    e.Item.Cells(15).Text = "-"
                    e.Item.Cells(15).ToolTip = "Cannot show Cost Rate due to security."
                End If

                ' Cell 16 is slot 5, the Amount column, and is masked independently of the rate
                ' rule.
                If ViewState("TEShowAmount") = False Then
                    e.Item.Cells(16).Text = "-"
                    e.Item.Cells(16).ToolTip = "Cannot show Amount due to security."
                End If
            End If

            ' Work with expense log security
            If cmbModuleId.SelectedValue = "7" Then
                ' Check if we can show the cost amount.
                If ViewState("ELShowCostAmount") = False Then
                    ' For module "7" cell 15 holds the expense Cost field, masked by its own flag.
                    e.Item.Cells(15).Text = "-"
                    e.Item.Cells(15).ToolTip = "Cannot show Cost Amount due to security."
                End If
                ' check if we can show the charge amount.
                If ViewState("ELShowChargeAmount") = False Then
                    ' Cell 16 shows the expense Amount and follows the separate charge-amount
                    ' flag.
                    e.Item.Cells(16).Text = "-"
                    e.Item.Cells(16).ToolTip = "Cannot show Charge Amount due to security."
                End If
            End If
        End If
    End Sub
#End Region

#Region " GET SCREEN DEFAULTS "
    '-------------------------------------------------------------------------------'
    ' ROUTINE:  fp_GetDefaults()                                                    '
    '                                                                               '
    ' DESCRIPTION:  Gets the default settings for security and other company        '
    '               settable settings.                                              '
    '-------------------------------------------------------------------------------'
    Private Sub fp_GetDefaults()
        ' Loads the settings other routines need, skipping a database read when the session
        ' already holds the value, and turns the first weekday into a number.
        Dim ls_Temp As String

        ' Because we are calling this function from various other sources, we need to first check to see if this 
        ' setting is blank, if it is, we need to get it otherwise, leave it alone.  This will save a call to the 
        ' DB and make it faster.
        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            ' The setting is read once per session; later calls see a non-Nothing value and skip
            ' the database.
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper()))
        End If

        ' The first day of the week.
        fs_FirstDay = "2" 'Monday
        ' The weekday name is fixed here, so fs_FirstDay always comes out as "2".
        ls_Temp = "MONDAY"

        If Trim(ls_Temp) = "" Then
            fs_FirstDayStr = "SUNDAY"
        Else
            fs_FirstDayStr = ls_Temp
        End If
        ' Names map to Sunday-based numbers 1 to 7, matching the Weekday call in fp_SetDate that
        ' counts with FirstDayOfWeek.Sunday; any other name gives "1".
        Select Case fs_FirstDayStr
            Case "MONDAY"
                fs_FirstDay = "2"
            Case "TUESDAY"
                fs_FirstDay = "3"
            Case "WEDNESDAY"
                fs_FirstDay = "4"
            Case "THURSDAY"
                fs_FirstDay = "5"
            Case "FRIDAY"
                fs_FirstDay = "6"
            Case "SATURDAY"
                fs_FirstDay = "7"
            Case Else
                fs_FirstDay = "1"
        End Select
    End Sub
#End Region

#Region " SET DATE CONTROLS VIABILITY "
    '-------------------------------------------------------------------------------'
    ' ROUTINE:  fp_SetDate()                                                        '
    '                                                                               '
    ' DESCRIPTION:  Sets the visible properties of the dates and drills down the    '
    '               date.                                                           '
    '-------------------------------------------------------------------------------'
    Private Sub fp_SetDate()
        ' The selected frame is matched after trimming and upper-casing; single-period frames show
        ' only the from date, while custom, bi-weekly and semi-monthly show both dates.
        Select Case cmbTimeFrame.Text.Trim().ToUpper
            Case "DAY"
                lblTo.Visible = False
                dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "WEEK"
                lblTo.Visible = False
                dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "MONTH"
                lblTo.Visible = False
                dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "ALL"
                lblTo.Visible = False
                dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "YEAR"
                lblTo.Visible = False
                dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            ' Custom only shows the to date and leaves both dates as the user typed them.
            Case "CUSTOM"
                lblTo.Visible = True
                dateTo.Visible = True
                lblFrom.Text = "Period From:"
            ' Moves the from date back to the start of its week by fs_FirstDay and makes the range
            ' fourteen days long.
            Case "BI-WEEKLY"
                Dim ls_CheckDate As String
                Dim l_Offset As Short

                ' The text is concatenated with "" so a Nothing Text compares as an empty string
                ' instead of failing.
                ls_CheckDate = ""
                lblTo.Visible = True
                dateTo.Visible = True
                lblFrom.Text = "Period From:"

                ' Default today's date if they hit bi-weekly without having a date.
                If (dateFrom.Text & "") <> "" Then
                    ls_CheckDate = dateFrom.Text.Trim()
                End If

                ' With no from date entered, today is used as the starting point.
                If ls_CheckDate = "" Then ls_CheckDate = Today.ToShortDateString()

                ' Change the day away from first day
                If Weekday(CDate(ls_CheckDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(fs_FirstDay) Then
                    ' With Monday as the first day ("2") and a Thursday date (weekday 5), the
                    ' offset is -(5 - 2) = -3, which lands on that Monday.
                    l_Offset = -1 * (Weekday(CDate(ls_CheckDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(fs_FirstDay))

                    ls_CheckDate = DateAdd(DateInterval.Day, l_Offset, CDate(ls_CheckDate))
                    ' A positive offset happens only when the date falls before the first day in
                    ' Sunday-based order; e.g. a Sunday gives +1, the following Monday, so seven
                    ' days are taken off to reach the Monday before.
                    If l_Offset > 0 Then ls_CheckDate = DateAdd(DateInterval.Day, -7, CDate(ls_CheckDate))
                End If
                dateFrom.Text = ls_CheckDate
                ' Adding 13 days gives an inclusive two-week range, e.g. Monday the 1st to Sunday
                ' the 14th.
                dateTo.Text = DateAdd("d", 13, CDate(ls_CheckDate))

            ' Splits each month into the 1st to the 15th and the 16th to the month's last day,
            ' according to which half the from date is in.
            Case "SEMI-MONTHLY"
                Dim ldt_FromDate As Date
                Dim ldt_ToDate As Date

                lblTo.Visible = True
                dateTo.Visible = True
                lblFrom.Text = "Period From:"
                ' An empty from date defaults to today before parsing, since Parse fails on an
                ' empty string.
                If dateFrom.Text.Trim() = "" Then
                    dateFrom.Text = Today.ToShortDateString()
                End If
                ldt_FromDate = DateTime.Parse(dateFrom.Text.Trim())

                ' get the semi-monthly dates.
                If ldt_FromDate.Day > 15 Then
                    ' A day after 15 moves to the 16th, e.g. day 20 plus (16 - 20) gives the 16th.
                    ldt_FromDate = ldt_FromDate.AddDays(16 - ldt_FromDate.Day)
                    ldt_ToDate = ldt_FromDate
                    ' Adding a month and then taking off 16 days gives the month's last day
                    ' whatever its length: 16 January becomes 16 February, then 31 January; 16
                    ' February becomes 16 March, then 28 February in a non-leap year.
                    ldt_ToDate = ldt_ToDate.AddMonths(1)
                    ldt_ToDate = ldt_ToDate.AddDays(-16)
                Else
                    ' Days 1 to 15 move to the 1st, e.g. day 7 plus (1 - 7); the range then ends
                    ' 14 days later on the 15th.
                    ldt_FromDate = ldt_FromDate.AddDays(1 - ldt_FromDate.Day)
                    ldt_ToDate = ldt_FromDate.AddDays(14)
                End If
                ' The dates are written back through implicit conversion, so the text follows the
                ' server's culture format.
                dateFrom.Text = ldt_FromDate
                dateTo.Text = ldt_ToDate
        End Select
    End Sub
#End Region

#Region " SHOW DETAILS IN THE GRID "
    ''' <summary>
    ''' Defaults load first because fp_SetDate reads fs_FirstDay; the grid reloads only after the
    ''' dates are adjusted, so it queries the new range.
    ''' </summary>
    Protected Sub cmbTimeFrame_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTimeFrame.SelectedIndexChanged
        ' Selection changed in the timeframe combo box, get our defaults.
        fp_GetDefaults()
        ' now set the date
        fp_SetDate()
        ' get the option when user chnage it from any time option like week,month etc
        fp_getDetailsInGrid(False, "", False, Nothing)

    End Sub
#End Region

End Class
