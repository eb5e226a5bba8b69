#Region "Imports"

Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI.WebControls
Imports BQVTDALHelper
Imports BQVTDALHelper.BusinessHelper

#End Region 'Imports

Partial Public Class Reviewer
    Inherits BasePage

    'Controls on page 
#Region "Upgrade Support"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Marks the checked grid rows as billed ("P") or unbilled ("N") in TimeEntry or ExpenseLog,
    ''' chosen by each row's type label and pSetBilledFlag. A row is skipped if it is dated on or
    ''' before the session closing date, if unbilling is not allowed for its type, or if it is being
    ''' billed while its hidden approval value is "0". Any skip raises one warning at the end. The
    ''' grid is reloaded on its current page after success or failure.
    ''' </summary>
    Private Sub fp_MarkTEEL_BilledOrUnBilled(pSetBilledFlag As ApprovalTypes)
        Try
            Dim lCheckBox As CheckBox
            Dim lTEType As String = String.Empty
            Dim strsql_TE As String = String.Empty
            Dim strsql_EX As String = String.Empty
            Dim strsql_TE_UnBill As String = String.Empty
            Dim strsql_EX_UnBill As String = String.Empty
            Dim lblnTimeItemSkipped As Boolean = False
            Dim lblnExpItemSkipped As Boolean = False
            Dim lblnClosingDateCheck As Boolean = False
            Dim lintApproval As ApprovalTypes

            lintApproval = pSetBilledFlag

            For i As Integer = 0 To grdReviewer.Items.Count - 1
                lCheckBox = grdReviewer.Items.Item(i).FindControl("chkSelected")
                ' A row without the checkbox ends the whole scan, not just that row, so later rows
                ' are never examined.
                If lCheckBox Is Nothing Then
                    Exit For
                End If
                If Not lCheckBox.Checked Then
                    Continue For
                End If

                ' The check only runs when a closing date is stored in the session. A date equal
                ' to the closing date also counts as closed: with a closing date of 31 Jan, a row
                ' dated 31 Jan is skipped.
                If Not IsNothing(Session("gs_ClosingDate")) Then
                    If CDate(grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "dDate")).Text.Trim) <= Session("gs_ClosingDate") Then
                        lblnClosingDateCheck = True
                        Continue For
                    End If
                End If

                lTEType = CType(grdReviewer.Items.Item(i).FindControl("LBLType"), Label).Text.Trim

                ' The unbilling permission is checked before the type switch. Time rows use the
                ' time-entry flag, and every other type uses the expense-log flag.
                If lintApproval = ApprovalTypes.UnBilled Then
                    If lTEType = "Time" Then
                        If Session("gi_TEAllowBilledEdit") = False Then
                            lblnTimeItemSkipped = True
                            Continue For
                        End If
                    Else
                        If Session("gi_ELAllowBilledEdit") = False Then
                            lblnExpItemSkipped = True
                            Continue For
                        End If
                    End If
                End If

                Select Case lTEType
                    Case "Time"
                        Select Case lintApproval
                            Case ApprovalTypes.Billed
                                ' A hidden value of "0" blocks billing only. Unbilling never reads
                                ' it, and the final message reports these rows as unapproved.
                                If (CType(grdReviewer.Items.Item(i).FindControl("HdnApprovalSatusValue"), System.Web.UI.WebControls.HiddenField).Value = "0") Then
                                    lblnTimeItemSkipped = True
                                    Continue For
                                End If
                                ' Rows already at "P" build no statement. Each assignment replaces
                                ' the statement built for an earlier row, so the one executed is
                                ' the last qualifying row's, with its ID list taken from
                                ' ff_getSelectedTEID.
                                If grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "BillStatus")).Text.Trim <> "P" Then
                                    strsql_TE = "UPDATE TimeEntry SET TEBillStatus = 'P' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ID")).Text, "Time", ApprovalTypes.Billed) & " )"
                                End If
                            Case ApprovalTypes.UnBilled

                                ' Only rows with no invoice number can be unbilled. The "&nbsp;" a
                                ' DataGrid renders for an empty cell is removed before the
                                ' comparison, and rows already at "N" are left alone.
                                If grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "InvNum")).Text.Replace("&nbsp;", "") = "" Then
                                    If grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "BillStatus")).Text.Trim <> "N" Then
                                        strsql_TE_UnBill = "UPDATE TimeEntry SET TEBillStatus  = 'N' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ID")).Text, "Time", ApprovalTypes.UnBilled) & " )"
                                    End If
                                End If
                        End Select
                    ' The expense branch mirrors the time branch but updates ExpenseLog.ELBilled.
                    ' Types other than "Time" or "Expense" match neither case and change nothing.
                    Case "Expense"
                        Select Case lintApproval
                            Case ApprovalTypes.Billed
                                If (CType(grdReviewer.Items.Item(i).FindControl("HdnApprovalSatusValue"), System.Web.UI.WebControls.HiddenField).Value = "0") Then
                                    lblnExpItemSkipped = True
                                    Continue For
                                End If
                                If grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "BillStatus")).Text.Trim <> "P" Then
                                    strsql_EX = "UPDATE ExpenseLog SET ELBilled = 'P' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ID")).Text, "Expense", ApprovalTypes.Billed) & " )"
                                End If
                            Case ApprovalTypes.UnBilled
                                If grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "InvNum")).Text.Replace("&nbsp;", "") = "" Then
                                    If grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "BillStatus")).Text.Trim <> "N" Then
                                        strsql_EX_UnBill = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items.Item(i).Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ID")).Text, "Expense", ApprovalTypes.UnBilled) & " )"
                                    End If
                                End If
                        End Select
                End Select
            Next

            ' Each statement is cut at its last comma and closed again, which drops a trailing
            ' comma from the ID list. For example, "... IN ( 5,7, )" becomes "... IN ( 5,7" and
            ' then "... IN ( 5,7 )".
            If Not String.IsNullOrEmpty(strsql_TE) Then
                strsql_TE = Mid(strsql_TE, 1, strsql_TE.LastIndexOf(",")) & " )"
            End If

            If Not String.IsNullOrEmpty(strsql_TE_UnBill) Then
                strsql_TE_UnBill = Mid(strsql_TE_UnBill, 1, strsql_TE_UnBill.LastIndexOf(",")) & " )"
            End If

            If Not String.IsNullOrEmpty(strsql_EX) Then
                strsql_EX = Mid(strsql_EX, 1, strsql_EX.LastIndexOf(",")) & " )"
            End If

            If Not String.IsNullOrEmpty(strsql_EX_UnBill) Then
                strsql_EX_UnBill = Mid(strsql_EX_UnBill, 1, strsql_EX_UnBill.LastIndexOf(",")) & " )"
            End If

            ' The statements run one at a time in this order. If one throws, the earlier ones stay
            ' applied, the later ones and the skip warning are bypassed, and the catch shows the
            ' failure message.
            If Not String.IsNullOrEmpty(strsql_TE) Then
                gf_ExecuteQuery(Session("cnGlobal"), strsql_TE)
            End If

            If Not String.IsNullOrEmpty(strsql_TE_UnBill) Then
                gf_ExecuteQuery(Session("cnGlobal"), strsql_TE_UnBill)
            End If


            If Not String.IsNullOrEmpty(strsql_EX) Then
                gf_ExecuteQuery(Session("cnGlobal"), strsql_EX)
            End If

            If Not String.IsNullOrEmpty(strsql_EX_UnBill) Then
                gf_ExecuteQuery(Session("cnGlobal"), strsql_EX_UnBill)
            End If

            ' One combined warning covers all three skip reasons, so the user is not told which
            ' rows were skipped or why.
            If (lblnTimeItemSkipped Or lblnExpItemSkipped Or lblnClosingDateCheck) Then
                Alert.Show("Some entries were skipped,due to your settings\nor they were found unapproved.", "", False, "", Page.Title)
            End If
        Catch ex As Exception
            Alert.Show("The selected entries could not be updated.", "", False, "", Page.Title)
        End Try

        ' This sits outside the Try, so the grid is refreshed after both success and failure,
        ' keeping the current page index so the user stays where they were.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub

    ''' <summary>
    ''' Clears the row selection, reloads from the first page, saves the display settings and
    ''' returns focus to the From box.
    ''' </summary>
    Private Sub fp_Refresh()
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, True)
        fp_SaveDisplaySettings()
        txtFrom.Focus()
    End Sub

    ''' <summary>
    ''' The sort expression becomes "Approved" only for a Sort command with argument SortApproved.
    ''' Every other command, including other sorts, clears it. Because And evaluates both operands,
    ''' CommandArgument is always compared.
    ''' </summary>
    Protected Sub grdReviewer_ItemCommand(source As Object, e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdReviewer.ItemCommand
        If e.CommandName = "Sort" And e.CommandArgument = "SortApproved" Then
            ViewState("SortExpression") = "Approved"
        Else
            ViewState("SortExpression") = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Header tooltips are set each time the header row is created. Columns found by name keep the
    ''' right tooltip if columns move, but the fixed indexes depend on the current column order, so
    ''' inserting a column shifts those tooltips onto the wrong cells.
    ''' </summary>
    Private Sub grdReviewer_ItemCreated(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemCreated

        If e.Item.ItemType = ListItemType.Header Then
            'ToolTips to display on the grid header
            e.Item.Cells(0).ToolTip = "click to select all"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "dDate")).ToolTip = "Time / Expense Date"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "EmployeeID")).ToolTip = "Employee ID"
            ' The project tooltips use the session's custom project label. For example, a label of
            ' "Job" gives "Job ID" and "Job Name".
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ProjectID")).ToolTip = Session("gs_Project_CusLabels_0") & " ID"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ProjectName")).ToolTip = Session("gs_Project_CusLabels_0") & " Name"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ItemID")).ToolTip = "Service / Expense ID"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "Description")).ToolTip = "Description"
            e.Item.Cells(7).ToolTip = "Hrs./ Units"
            e.Item.Cells(8).ToolTip = "Bill Rate"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "InvNum")).ToolTip = "Invoice Number"
            e.Item.Cells(11).ToolTip = "Charge Amount"
            e.Item.Cells(12).ToolTip = "Cost Amount"
            e.Item.Cells(13).ToolTip = "Type (Time or Expense)"
            e.Item.Cells(14).ToolTip = "Approval Status"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "BillStatus")).ToolTip = "Bill Status"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ID")).ToolTip = "TEEXPID"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "ApprovedBy")).ToolTip = "Approved By"
            e.Item.Cells(18).ToolTip = "Approved Entries"
            e.Item.Cells(19).ToolTip = "Approved By"
            e.Item.Cells(20).ToolTip = "Memo On Notes"
            e.Item.Cells(21).ToolTip = "Vendor Bill"
            e.Item.Cells(22).ToolTip = "Cost Amount"
            e.Item.Cells(23).ToolTip = "Attachments2"
            e.Item.Cells(24).ToolTip = "Save your memo"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "Other1")).ToolTip = "Other 1"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "Other2")).ToolTip = "Other 2"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "Other3")).ToolTip = "Other 3"
            e.Item.Cells(28).ToolTip = "Mark Up / Write Up Write Down"
            e.Item.Cells(29).ToolTip = "Xtra"
            ' Fixed indexes 30, 33 and 34 get no tooltip here unless one of the name lookups
            ' resolves to them.
            e.Item.Cells(32).ToolTip = "Over Time"
            e.Item.Cells(31).ToolTip = "Comp Time"
            e.Item.Cells(35).ToolTip = "Created On Date"
            e.Item.Cells(36).ToolTip = "Link File attached if any"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "Classification")).ToolTip = "Classification"
            e.Item.Cells.Item(GetDataGridBoundColumnIndexByName(grdReviewer, "aHours")).ToolTip = "aHours"
            ' Cell 39 is the highest fixed index, so the header needs at least 40 cells or this
            ' line throws.
            e.Item.Cells(39).ToolTip = "Click the Blue icon to view more details"

        End If
    End Sub


#End Region

End Class
