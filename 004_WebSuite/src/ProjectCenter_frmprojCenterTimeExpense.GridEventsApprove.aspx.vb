Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage

#Region "Form Events"

    ''' <summary>
    ''' Sets a tooltip on each header cell by position, so the grid's column order in the markup
    ''' must match these indexes (for example, cell 16 is the TEEXPID column that fp_ApproveTEEL
    ''' reads).
    ''' </summary>
    Private Sub grdReviewer_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "click to select all"
            e.Item.Cells(1).ToolTip = "Time / Expense Date"
            e.Item.Cells(2).ToolTip = "Employee ID"
            e.Item.Cells(3).ToolTip = "Project ID"
            e.Item.Cells(4).ToolTip = "Service / Expense ID"
            e.Item.Cells(5).ToolTip = "Description"
            e.Item.Cells(6).ToolTip = "Hrs./ Units"
            e.Item.Cells(7).ToolTip = "Cost Rate"
            e.Item.Cells(8).ToolTip = "Bill Rate"
            e.Item.Cells(9).ToolTip = "Invoice Number"
            e.Item.Cells(10).ToolTip = "Amount"
            e.Item.Cells(11).ToolTip = "Billable"
            e.Item.Cells(12).ToolTip = "Memo Status"
            e.Item.Cells(13).ToolTip = "Type (Time or Expense)"
            e.Item.Cells(14).ToolTip = "Approval Status"
            e.Item.Cells(15).ToolTip = "Bill Status"
            e.Item.Cells(16).ToolTip = "TEEXPID"
            e.Item.Cells(17).ToolTip = "Approved By"
            e.Item.Cells(18).ToolTip = "Approved Entries"
            e.Item.Cells(19).ToolTip = "Memo On Invoice"
            e.Item.Cells(20).ToolTip = "Memo On Notes"
            e.Item.Cells(21).ToolTip = "Vendor Bill"
            e.Item.Cells(22).ToolTip = "Cost Amount"
            e.Item.Cells(23).ToolTip = "Save your memo"
            e.Item.Cells(24).ToolTip = "Other 1"
            e.Item.Cells(25).ToolTip = "Other 2"
            e.Item.Cells(26).ToolTip = "Other 3"
            e.Item.Cells(27).ToolTip = "Mark Up / Write Up Write Down"
            e.Item.Cells(28).ToolTip = "Xtra"
            e.Item.Cells(29).ToolTip = "Over Time"
            e.Item.Cells(30).ToolTip = "Comp Time"
            e.Item.Cells(31).ToolTip = "Flag 1"
            e.Item.Cells(32).ToolTip = "Flag 2"
            e.Item.Cells(33).ToolTip = "Flag 3"
            e.Item.Cells(34).ToolTip = "Created On Date"
            e.Item.Cells(35).ToolTip = "Link File attached if any"
            e.Item.Cells(36).ToolTip = "Classification"
            e.Item.Cells(37).ToolTip = "aHours"
            e.Item.Cells(38).ToolTip = "Click the Blue icon to view more details"


        End If
    End Sub

    ''' <summary>
    ''' Header rows get client-side select-all handlers. Each data row adds its values to page-level
    ''' totals that the footer case prints, since the footer is bound after all items. Each data row
    ''' is also formatted and coloured by bill status.
    ''' </summary>
    Protected Sub grdReviewer_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemDataBound
        Dim blnBilled As Boolean = True
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then
                    ' The header checkbox passes its own client ID, the id of the row checkboxes
                    ' (chkSelected) and the grid name to selectAllChk.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", _
                                       "javascript:selectAllChk('" & _
                                       (CType(e.Item.FindControl("chkSelectHeader"), CheckBox)).ClientID & _
                                       "','" & "chkSelected" & "','" & "grdReviewer" & "',3)")

                End If

                ' The approve-all header also calls fp_setRowHdnApprovalStatus_OnSelectAll with
                ' the same arguments plus the row hidden field name HdnApprovalSatus, so one click
                ' sets both the checkboxes and their hidden fields on the client.
                If e.Item.FindControl("chkSelectHeaderApprove") IsNot Nothing Then
                    CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).Attributes.Add("onclick", _
                                "javascript:selectAllChk('" & _
                                (CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox)).ClientID & _
                                "','" & "chkApproved" & "','" & "grdReviewer" & "',3);" & _
                                "fp_setRowHdnApprovalStatus_OnSelectAll('" & (CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox)).ClientID & "','" & "chkApproved" & "','" & "grdReviewer" & "',3,'HdnApprovalSatus');")
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem

                Dim chkSelectFromApproved As CheckBox = DirectCast(e.Item.FindControl("chkApproved"), CheckBox)
                ' The checkbox's bound state is written into the script as the text True or False,
                ' and the handler's return value decides whether the click goes through.
                chkSelectFromApproved.Attributes.Add("onclick", "javascript:return fp_setRowHdnApprovalStatus_OnCheckChange(this,'" & chkSelectFromApproved.Checked & "')")

                ' Only Time rows add to TotHrsTE and only Expense rows add to TotUnitsEL; a row of
                ' any other type adds to neither. The label text is converted implicitly when it
                ' is added. The memo link is passed the session flag for memos, plus the text of
                ' cell 3, which holds the Project ID per the header tooltips.
                If CType(e.Item.FindControl("LBLType"), Label).Text = "Time" Then
                    TotHrsTE = TotHrsTE + CType(e.Item.FindControl("lblHrs"), Label).Text
                    If CBool(Session("giTEAllowMemoPC")) Then
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" & e.Item.Cells(3).Text & "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" & e.Item.Cells(3).Text & "')")
                    End If


                ElseIf CType(e.Item.FindControl("LBLType"), Label).Text = "Expense" Then
                    TotUnitsEL = TotUnitsEL + CType(e.Item.FindControl("lblHrs"), Label).Text
                    If CBool(Session("giELAllowMemoPC")) Then
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" & e.Item.Cells(3).Text & "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" & e.Item.Cells(3).Text & "')")
                    End If


                End If


                ' A failed conversion anywhere in this block skips the rest of it for that row,
                ' including the row colouring below, and the row is still shown.
                Try
                    ' Labels are reformatted as currency first, so the CDbl calls below read this
                    ' formatted text back.
                    CType(e.Item.FindControl("LblCostRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblCostRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblBillRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblBillRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblChrgAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblChrgAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    CType(e.Item.FindControl("lblCostAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("lblCostAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    ' These running totals build up across every data row bound in this pass.
                    totHrs = totHrs + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("lblHrs"), Label).Text))
                    totCostRate = totCostRate + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblCostRate"), Label).Text))
                    totBillRate = totBillRate + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblBillRate"), Label).Text))
                    totCHargeAmnt = totCHargeAmnt + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblChrgAmount"), Label).Text))
                    totCostAmnt = totCostAmnt + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblCostAmount"), Label).Text))

                    totwud = totwud + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("Lblwud"), Label).Text))

                    With e
                        Dim billedChecked As Boolean = CType(.Item.FindControl("chkBilled"), CheckBox).Checked

                        ' Cell 15 is the Bill Status column. Appending an empty string turns a
                        ' null into text, and an empty value counts as N.
                        Dim strInfo As String = .Item.Cells(15).Text & ""

                        If strInfo = "" Then
                            strInfo = "N"
                        End If

                        ' B or P always shows the billed colour and Y. Any other status shows N,
                        ' with the non-billable colour when chkBilled is unchecked and the default
                        ' colour when it is checked. For example, status P with the box unchecked
                        ' gives the billed colour and Y, while status X with the box checked gives
                        ' the default colour and N.
                        If billedChecked = False Then
                            Select Case strInfo
                                Case "B", "P"
                                    .Item.ForeColor = gColor_BilledGridRowTextColor
                                    .Item.Cells(15).Text = "Y"
                                Case Else
                                    .Item.ForeColor = gColor_NonBillableGridRowTextColor
                                    .Item.Cells(15).Text = "N"
                            End Select
                        ElseIf billedChecked = blnBilled Then


                            Select Case strInfo
                                Case "B", "P"
                                    .Item.ForeColor = gColor_BilledGridRowTextColor
                                    .Item.Cells(15).Text = "Y"
                                Case Else
                                    .Item.Cells(15).Text = "N"

                                    .Item.ForeColor = gColor_DefaultGridRowTextColor
                            End Select
                        End If
                    End With
                Catch ex As Exception
                    'do nothing
                End Try


            ' Hours are shown as plain text after the Hrs= prefix, while units and money use the
            ' configured decimal places.
            Case ListItemType.Footer
                With CType(e.Item.FindControl("lblTotHrs"), Label)
                    .Text = "Hrs=" & CStr(TotHrsTE)
                End With
                With CType(e.Item.FindControl("LblTotCostRate"), Label)
                    .Text = FormatCurrency(totCostRate, gs_DecimalPlacesForRates)
                End With
                With CType(e.Item.FindControl("LblTotBillRate"), Label)
                    .Text = FormatCurrency(totBillRate, gs_DecimalPlacesForRates)
                End With
                With CType(e.Item.FindControl("LblTotChrgAmount"), Label)
                    .Text = FormatCurrency(totCHargeAmnt, gs_DecimalPlacesForAmounts)
                End With
                With CType(e.Item.FindControl("LblTotCostAmount"), Label)
                    .Text = FormatCurrency(totCostAmnt, gs_DecimalPlacesForAmounts)
                End With
                With CType(e.Item.FindControl("LblTotUnits"), Label)
                    .Text = FormatNumber(TotUnitsEL, gs_DecimalPlacesForUnits)
                End With
        End Select
    End Sub

    ''' <summary>
    ''' The new index is set before repopulating, and the selection is cleared so no row stays
    ''' highlighted on the new page.
    ''' </summary>
    Private Sub grdReviewer_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdReviewer.PageIndexChanged

        Try
            grdReviewer.CurrentPageIndex = e.NewPageIndex
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            grdReviewer.SelectedIndex = -1
        Catch Exc As Exception
            gp_ExceptionHandler(Exc, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets fs_sortField before the grid is rebuilt. A stored sort expression of Approved takes
    ''' priority over the column just clicked. In every other case the clicked column's expression
    ''' is used. The current page is kept.
    ''' </summary>
    Private Sub grdReviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdReviewer.SortCommand
        Try
            'set sort field
            If Not IsNothing(ViewState("SortExpression")) And ViewState("SortExpression") = "Approved" Then
                fs_sortField = ViewState("SortExpression")
            Else
                fs_sortField = e.SortExpression
            End If

            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)

            grdReviewer.SelectedIndex = -1

            txtFrom.Focus()

        Catch Exc As Exception
            gp_ExceptionHandler(Exc, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the dropdown's selected index, not its displayed value, under NUMBER_OF_ROWS_REVIEWER
    ''' for the upper-cased user ID. The grid is then rebuilt from page 0, because a new page size
    ''' can leave fewer pages than the current index.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Dim cn As OleDbConnection

        cn = Session("cnGlobal")

        gf_WriteSettings(cn, "NUMBER_OF_ROWS_REVIEWER", CStr(ddRows.SelectedIndex), True, UCase(Session("gs_UserID")))

        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, False)
    End Sub

#End Region


    ''' <summary>
    ''' Reads every grid row on the current page and turns its approval checkbox into an approve or
    ''' unapprove UPDATE for TimeEntry or ExpenseLog. Permission checks held in session can skip a
    ''' row. A workflow record is written per row, and the statements run only after the loop. Any
    ''' error is shown in an alert, and the grid is reloaded afterwards in every case.
    ''' </summary>
    Private Sub fp_ApproveTEEL()

        Dim chk As CheckBox
        Dim JvApprovalStatus As HiddenField


        Try
            Dim strType As String = String.Empty
            Dim strAppStatIn As String = String.Empty
            Dim strAppStatInEL As String = String.Empty
            Dim strUnAppStatIn As String = String.Empty
            Dim strUnAppStatInEL As String = String.Empty
            Dim ApprovalSatus As ApprovalTypes

            For intCnter As Integer = 0 To grdReviewer.Items.Count - 1
                ' When approving one's own entries is not allowed, a row whose Employee ID in cell
                ' 2 matches the user ID, ignoring case, is skipped. Because And evaluates both
                ' sides, both session values must be present.
                If Session("gi_TEAllowApproveOwnTimePC") = False And grdReviewer.Items(intCnter).Cells(2).Text.ToUpper = Session("gs_UserID").ToString().ToUpper Then 'this is own time entry 
                    Continue For
                End If

                chk = CType(Me.grdReviewer.Items(intCnter).FindControl("chkApproved"), CheckBox)

                ' The first row without a chkApproved control ends the whole loop, not just that
                ' row.
                If chk Is Nothing Then Exit For
                ' An unchecked row is treated as an unapprove request. The unapprove statements
                ' only change entries whose ApprovalStatus is 2.
                If chk.Checked Then
                    ApprovalSatus = ApprovalTypes.APPROVE


                Else
                    ApprovalSatus = ApprovalTypes.UNAPPROVE
                End If

                ' The value 99 in this hidden field marks that the workflow record for this row
                ' has already been written, so a second pass over the same page state does not
                ' write it again.
                JvApprovalStatus = CType(Me.grdReviewer.Items(intCnter).FindControl("HdnApprovalSatus"), HiddenField)
                strType = CType(Me.grdReviewer.Items(intCnter).FindControl("LBLType"), Label).Text.Trim()
                Select Case strType
                    Case "Expense"
                        ' Expense rows have their own own-entry check. They are also skipped
                        ' entirely unless giELAllowPostPC is set.
                        If Session("gi_ELAllowApproveOwnTime") = False And grdReviewer.Items(intCnter).Cells(2).Text.ToUpper = Session("gs_UserID").ToString().ToUpper Then 'this is own time entry 
                            Continue For
                        End If


                        If Session("giELAllowPostPC") = False Then

                            Continue For
                        End If
                        Select Case ApprovalSatus
                            Case ApprovalTypes.APPROVE
                                ' Approving sets ApprovalStatus to 2, sets ELPosted to -1 and
                                ' stores the approver, with single quotes doubled. The ID list
                                ' comes from ff_getSelectedTEID, applied to the TEEXPID in cell
                                ' 16.
                                strAppStatInEL = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, Approvedby='" & Session("gs_UserID").ToString().Replace("'", "''") & "' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(intCnter).Cells(16).Text, "Expense", ApprovalTypes.APPROVE) & " )"

                                Try
                                    If JvApprovalStatus.Value <> "99" Then
                                        ' Expense rows pass 7 to gf_WriteToWorkFlow, and approvals
                                        ' pass 2. A failure is swallowed and leaves the hidden
                                        ' field unchanged, so a later pass tries again.
                                        gf_WriteToWorkFlow(grdReviewer.Items(intCnter).Cells(16).Text, 7, 2, Session("gs_UserID"), grdReviewer.Items(intCnter).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                        JvApprovalStatus.Value = "99"
                                    End If

                                Catch ex As Exception

                                End Try
                            Case ApprovalTypes.UNAPPROVE
                                ' Unapproving resets the status and posted flag to 0 and clears
                                ' Approvedby, but only for entries that are currently at status 2.
                                strUnAppStatInEL = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='' WHERE ApprovalStatus=2 and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(intCnter).Cells(16).Text, "Expense", ApprovalTypes.UNAPPROVE) & " )"

                                Try
                                    If JvApprovalStatus.Value <> "99" Then
                                        gf_WriteToWorkFlow(grdReviewer.Items(intCnter).Cells(16).Text, 7, 5, Session("gs_UserID"), grdReviewer.Items(intCnter).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                        JvApprovalStatus.Value = "99"
                                    End If

                                Catch ex As Exception

                                End Try
                        End Select

                    Case "Time"

                        ' Time rows apply the Time own-entry flag and need giAllowToApproveTEs.
                        ' Their workflow calls pass 8 instead of 7.
                        If Session("gi_TEAllowApproveOwnTime") = False And grdReviewer.Items(intCnter).Cells(2).Text.ToUpper = Session("gs_UserID").ToString().ToUpper Then 'this is own time entry 
                            Continue For
                        End If

                        If Session("giAllowToApproveTEs") = False Then
                            Continue For
                        End If

                        Select Case ApprovalSatus
                            Case ApprovalTypes.APPROVE
                                strAppStatIn = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, Approvedby='" & Session("gs_UserID").ToString().Replace("'", "''") & "' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(intCnter).Cells(16).Text, "Time", ApprovalTypes.APPROVE) & " )"

                                Try
                                    If JvApprovalStatus.Value <> "99" Then
                                        gf_WriteToWorkFlow(grdReviewer.Items(intCnter).Cells(16).Text, 8, 2, Session("gs_UserID"), grdReviewer.Items(intCnter).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                        JvApprovalStatus.Value = "99"
                                    End If

                                Catch ex As Exception

                                End Try
                            Case ApprovalTypes.UNAPPROVE
                                strUnAppStatIn = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='' WHERE ApprovalStatus=2 and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(intCnter).Cells(16).Text, "Time", ApprovalTypes.UNAPPROVE) & " )"

                                Try
                                    If JvApprovalStatus.Value <> "99" Then
                                        gf_WriteToWorkFlow(grdReviewer.Items(intCnter).Cells(16).Text, 8, 5, Session("gs_UserID"), grdReviewer.Items(intCnter).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                        JvApprovalStatus.Value = "99"
                                    End If

                                Catch ex As Exception

                                End Try

                        End Select
                End Select
            Next

            'remove trailing comma
            If Not String.IsNullOrEmpty(strAppStatIn) Then
                ' Keeps the text before the last comma and closes the list again. For example, an
                ' ID list ending in a trailing comma, such as "IN ( 5,6, )", becomes "IN ( 5,6 )".
                strAppStatIn = Mid(strAppStatIn, 1, strAppStatIn.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(strUnAppStatIn) Then
                strUnAppStatIn = Mid(strUnAppStatIn, 1, strUnAppStatIn.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(strAppStatInEL) Then
                strAppStatInEL = Mid(strAppStatInEL, 1, strAppStatInEL.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(strUnAppStatInEL) Then
                strUnAppStatInEL = Mid(strUnAppStatInEL, 1, strUnAppStatInEL.LastIndexOf(",")) & " )"
            End If
            ' Statements run in this order: time approve, time unapprove, expense approve, expense
            ' unapprove. A negative result throws, which skips the remaining statements, but
            ' statements already run stay applied.
            If Not String.IsNullOrEmpty(strAppStatIn) AndAlso gf_ExecuteQuery(Session("cnGlobal"), strAppStatIn) < 0 Then Throw New Exception("An approval update failed.")
            If Not String.IsNullOrEmpty(strUnAppStatIn) AndAlso gf_ExecuteQuery(Session("cnGlobal"), strUnAppStatIn) < 0 Then Throw New Exception("An approval update failed.")
            If Not String.IsNullOrEmpty(strAppStatInEL) AndAlso gf_ExecuteQuery(Session("cnGlobal"), strAppStatInEL) < 0 Then Throw New Exception("An approval update failed.")
            If Not String.IsNullOrEmpty(strUnAppStatInEL) AndAlso gf_ExecuteQuery(Session("cnGlobal"), strUnAppStatInEL) < 0 Then Throw New Exception("An approval update failed.")

        Catch ex As Exception
            ' The exception message is appended after a \n escape inside the alert text.
            Alert.Show("The approval could not be saved.\n" & ex.Message, "", False, "", Me.Page.Title)
        End Try
        ' This call sits outside the Try, so the grid reloads on the current page after both
        ' success and failure. It passes True here, while the paging and sorting handlers pass
        ' False.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)

    End Sub

End Class
