' Code-behind helpers for the vendor bill page that look up single database values, switch the
' page between entering a new bill and browsing saved ones, and load a chosen bill into the form.
' The browse path is fp_SetPreviousMode or txtBillNo_TextChanged: they resolve a bill ID and store
' it in ViewState through fp_GetVendorBillIDJetSql, then call fp_VBDetails and
' fp_fillGridVendorBillItems. ViewState("txtBillNo") holds the last bill number shown, and
' ViewState("VendorBillGuidID") holds the ID of the bill being shown. The remaining lookups are
' scalar queries on the shared OleDb connection kept in Session("cnGlobal").
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits BasePage

#Region " Functions "

#Region "Not in Use Functions"

    ''' <summary>
    ''' Builds field names by plain concatenation with no separator. For example, an exempt project
    ''' with an existing bFSExists record and a changed project gives "ExemptTaxReimbChrgAmnt". A
    ''' non-exempt row with nothing changed gives "". When bFSExists is False, only a changed item
    ''' or activity adds "ReimbChrgAmnt"; a changed project alone adds nothing.
    ''' </summary>
    Private Function fp_CheckAllowUpdateTheseFileds(ByVal bFSExists As Boolean, ByVal pProjectID As String, ByVal pItemExpACTID As String,
                                                    ByVal pgridProjectID As String, ByVal pgridItemExpACTID As String,
                                                    ByVal pbProjExemptTax As Boolean) As String
        Dim sUpdateFields As String = ""
        If pbProjExemptTax Then
            sUpdateFields = "ExemptTax"
        End If
        If bFSExists And (pProjectID <> pgridProjectID Or pItemExpACTID <> pgridItemExpACTID) Then
            sUpdateFields &= "ReimbChrgAmnt"
        ElseIf bFSExists And (pItemExpACTID = pgridItemExpACTID And pItemExpACTID = pgridItemExpACTID) Then
            sUpdateFields &= ""
        ElseIf Not bFSExists And (pItemExpACTID <> pgridItemExpACTID) Then
            sUpdateFields &= "ReimbChrgAmnt"
        End If

        Return sUpdateFields
    End Function

    ''' <summary>
    ''' Table, column and key names are pasted into the SQL as given, and only the key value has its
    ''' quotes doubled. The result can only be "0" or "-1": any scalar other than "0", including an
    ''' empty one, becomes -1, which converts to "-1".
    ''' </summary>
    Private Function fp_getReimbStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim sSql As String = ""
            Dim sExecuteQueryScalar As String

            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            sExecuteQueryScalar = gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))
            ' If the handler at the end runs, the function reaches End Function without a Return,
            ' so the caller receives Nothing.
            If sExecuteQueryScalar <> "0" Then
                Return -1
            Else
                Return sExecuteQueryScalar
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Returns True for any nonzero NoTax value and False for 0.
    ''' </summary>
    Public Function ff_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean
        Try
            Dim strSQL As String
            Dim strValue As String

            strSQL = "SELECT NoTax FROM Project " & _
            "WHERE ProjectID='" & Replace(strProjectID.Trim, "'", "''") & "';"
            strValue = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))

            ' Comparing the string with 0 converts the text to a number. Text that cannot convert,
            ' such as an empty result for an unknown project, throws, and the Catch then returns
            ' the Boolean default of False.
            If strValue = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block, so database errors go to the caller. An empty result returns 0, which
    ''' converts to "0".
    ''' </summary>
    Private Function fp_getExpenseType(ByVal expID As String) As String
        Dim sSQL As String
        Dim objExpValue As Object

        sSQL = "select expType from expense where ExpID='" & Replace(expID, "'", "''") & "';"
        objExpValue = gf_ExecuteQueryScalar(sSQL, CType(Session("cnGlobal"), OleDbConnection))

        If objExpValue = System.String.Empty Then
            Return 0
        Else
            Return objExpValue
        End If
    End Function

    ''Added on 24 Dec
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim sSql As String = ""
        Dim sExecuteQueryScalar As String

        Try
            sSql = "SELECT " & returnField & " FROM " & tbl & " WHERE " & pID & "='" & Replace(value, "'", "''") & "'"
            sExecuteQueryScalar = gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))
            If returnField.Contains("Other") Then
                Return sExecuteQueryScalar
            End If
            ' Assigning 0 stores "0", so the Trim on the next check cannot meet Nothing.
            If sExecuteQueryScalar Is Nothing Then
                sExecuteQueryScalar = 0
            End If
            If sExecuteQueryScalar.Trim = "" Then
                sExecuteQueryScalar = 0
            End If
            Return sExecuteQueryScalar
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''30th jun 08
    Private Function fp_getOtherFields(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim sSql As String = ""
        Dim sExecuteQueryScalar As String
        Try
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            sExecuteQueryScalar = gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))
            If returnField.Contains("Other") Then
                Return sExecuteQueryScalar
            End If
            If sExecuteQueryScalar Is Nothing Then
                sExecuteQueryScalar = 0
            End If
            If sExecuteQueryScalar.Trim = "" Then
                sExecuteQueryScalar = 0
            End If

            Return sExecuteQueryScalar
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    '' To navigate Bills
    Private Sub fp_SetPreviousMode()
        txtVendorID.Enabled = False
        imgListVendorID.Visible = False
        lnkDelete.Enabled = CType(Session("giVB_AllowDelete"), Boolean)
        lnkSubmit.Enabled = CType(Session("giVB_AllowSubmit"), Boolean)
        lnkCancel.Enabled = False
        lnkNew.Enabled = CType(Session("giVB_AllowAddNew"), Boolean)
        lnkTD.Enabled = CType(Session("giVB_AllowImport"), Boolean)

        fp_ClearControls()
        fp_isAddNewMode("D")
        Try
            ' Stores every bill number in Session("VendorBillsID") as a data source for the bill
            ' number box.
            fp_FillVendorBillNoAjaxDT()
            txtBillNo.Focus()
            lnkPrint.Enabled = CType(Session("giVB_AllowPrint"), Boolean)
            lnkDelete.Enabled = CType(Session("giVB_AllowDelete"), Boolean)
            lnkSubmit.Enabled = CType(Session("giVB_AllowSubmit"), Boolean)
            If CType(Session("giVB_AllowUpdate"), Boolean) = True Then
                lnklistProjJournal.Enabled = True
            Else
                lnklistProjJournal.Enabled = False
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try

        ' A missing session entry also compares equal to "" here. A pending CurrentVbID takes
        ' priority and is cleared after one use.
        If Session("CurrentVbID") = "" Then
            If Not IsNothing(gridPreviousVBs.SelectedItem) Then
                txtBillNo.Text = CType(gridPreviousVBs.SelectedItem.FindControl("LnkBillNumber"), LinkButton).Text
            End If
        Else
            txtBillNo.Text = Session("CurrentVbID")
            Session("CurrentVbID") = ""
        End If

        ' A parameter that is present but empty also counts as absent, because comparing a string
        ' with Nothing treats Nothing as "".
        If Request.QueryString("VendorBillIDFrmOtherScreen") <> Nothing Then
            ''Checking for List of options provided to this screen by other screens ( PO/ VB / Task Info etc)
            Dim sVBIDFrmOtherScreen As String = Request.QueryString("VendorBillIDFrmOtherScreen")
            Dim gVBIDFrmOtherScreen As Guid
            ' Text that does not parse as a Guid is replaced by Guid.Empty's text, so the SQL
            ' below always gets a well-formed Guid.
            If Not Guid.TryParse(sVBIDFrmOtherScreen, gVBIDFrmOtherScreen) Then sVBIDFrmOtherScreen = Guid.Empty.ToString
            Dim sSql As String = "SELECT BillNumber FROM VendorBill WHERE VendorBillID= "

            ' The SQL provider takes the Guid as a quoted string. Other providers take the ODBC
            ' {guid {...}} escape.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql &= "'{" & sVBIDFrmOtherScreen & "}' "
            Else
                sSql &= "{guid {" & sVBIDFrmOtherScreen & "}} "
            End If
            txtBillNo.Text = gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))
            Call fp_GetVendorBillIDJetSql(sVBIDFrmOtherScreen)
            ' Records the number just shown, so txtBillNo_TextChanged can tell an unchanged number
            ' from a newly typed one.
            ViewState("txtBillNo") = txtBillNo.Text

            fp_VBDetails(ViewState("VendorBillGuidID"))
            fp_fillGridVendorBillItems(sVBIDFrmOtherScreen, 0)
            HideControls("Hide Edit Panel")
        ElseIf Not IsNothing(gridPreviousVBs.SelectedItem) OrElse Session("VendorBillGuidIDOnSubmit") <> "" Then
            ViewState("txtBillNo") = txtBillNo.Text

            Dim vbGuidIDOnSubmit As String = ""
            If IsNothing(gridPreviousVBs.SelectedItem) Then
                ' The saved ID may carry braces and quotes from the SQL form, so these are
                ' stripped before it is stored.
                Call fp_GetVendorBillIDJetSql(Session("VendorBillGuidIDOnSubmit").ToString.Replace("{", "").Replace("}", "").Replace("'", ""))
            Else
                Call fp_GetVendorBillIDJetSql(gridPreviousVBs.SelectedItem.Cells(1).Text)
            End If
            fp_VBDetails(ViewState("VendorBillGuidID"))
            ' Uses the ID text that fp_GetVendorBillIDJetSql has just stored, rather than the raw
            ' grid cell or session value.
            Dim vbGuidIDOnSubmitStr As String = ViewState("VendorBillGuidID_AsString")
            fp_fillGridVendorBillItems(vbGuidIDOnSubmitStr, 0)
            HideControls("Hide Edit Panel")
        End If
        ' Runs on every path, including when no bill was resolved.
        fp_FillList()
        fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Both provider branches give the same query, which lists bill numbers in ascending order
    ''' under the column alias ID.
    ''' </summary>
    Private Sub fp_FillVendorBillNoAjaxDT()
        Dim sSql As String
        Dim dt As DataTable

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSql = "SELECT BillNumber  as ID"
        Else
            sSql = "SELECT BillNumber as ID"
        End If
        sSql &= " FROM VendorBill  "
        sSql &= " ORDER BY BillNumber;"

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, 1000, True)
        Session("VendorBillsID") = dt
    End Sub

    ''' <summary>
    ''' Every caller reads the result from ViewState("VendorBillGuidID") rather than from a return
    ''' value. With no argument, the ID falls back to Guid.Empty's text. Both keys always end up
    ''' holding the same text.
    ''' </summary>
    Private Sub fp_GetVendorBillIDJetSql(Optional ByVal pTempVBGuid As String = "")
        If pTempVBGuid <> "" Then
            ViewState("VendorBillGuidID") = pTempVBGuid
        Else
            ViewState("VendorBillGuidID") = ""
            Dim strVendorBillGuidID As String
            Dim sEmpty As Guid = Guid.Empty
            strVendorBillGuidID = sEmpty.ToString

            If String.IsNullOrEmpty(ViewState("VendorBillGuidID")) Then
                ViewState("VendorBillGuidID") = strVendorBillGuidID
            End If
        End If

        ViewState("VendorBillGuidID_AsString") = ViewState("VendorBillGuidID")
    End Sub

    ''' <summary>
    ''' Works as a toggle driven by the link's own caption. fp_isAddNewMode("E") sets the caption
    ''' back to "View Previous Bills", so the next click browses again.
    ''' </summary>
    Protected Sub LnkBtnViewVB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnViewVB.Click

        If LnkBtnViewVB.Text = "View Previous Bills" Then

            ' Checks only whether any bill exists. With an empty table the result concatenates to
            ' "", and a new bill is started instead.
            If CStr(gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", CType(Session("cnGlobal"), OleDbConnection))) & "" <> "" Then
                fp_SetPreviousMode()
            Else
                lnkNew_Click(Nothing, Nothing)
            End If
        Else
            ' Removes the client-side lookup handlers from the bill number box so that typing a
            ' new number does not trigger them.
            txtBillNo.Attributes.Remove("onkeyup")
            txtBillNo.Attributes.Remove("autocomplete")
            txtBillNo.Attributes.Remove("onblur")
            txtVendorID.Enabled = True
            imgListVendorID.Visible = True
            fp_isAddNewMode("E")
            fp_ClearControls()
            fp_ClickNew()
            lnkNew.Enabled = CType(Session("giVB_AllowAddNew"), Boolean)
            lnkCancel.Enabled = True
            HideControls("Hide Grid")
            lnkClose.Text = "Close"
            pnlVBItemDetails.Style.Add("display", "none")
            LblDetails.Visible = False
            hrDetails.Style.Add("visibility", "hidden")
        End If


    End Sub

    ''' <summary>
    ''' Only "E" (entry) and "D" (display) have an effect; any other value leaves the controls
    ''' unchanged.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Dim sMode As String = sAction
        Select Case sMode
            Case "E"
                LnkBtnViewVB.Text = "View Previous Bills"
                imgBillNo.Visible = False
                lnkAttachFiles.Visible = False
            Case "D"
                lnkAttachFiles.Visible = True
        End Select
    End Sub

    '' To find Vendor Bill
    Protected Sub txtBillNo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBillNo.TextChanged
        ' A cleared box gets back the last bill number shown, and nothing is reloaded.
        If txtBillNo.Text.Trim = "" Then
            txtBillNo.Text = ViewState("txtBillNo")
            Exit Sub
        End If

        ' The text still equals the stored number when the grid's selection calls this: the bill
        ' then comes from the grid row, cell 1. A typed other number is looked up by number.
        If gridPreviousVBs.SelectedItem Is Nothing Then Exit Sub
        Dim strBillnumber As String = gridPreviousVBs.SelectedItem.Cells(1).Text
        If txtBillNo.Text.Trim <> ViewState("txtBillNo") Then
            ' A parameterized lookup. An unknown number leaves the current bill on screen and
            ' keeps the typed text.
            strBillnumber = Convert.ToString(fp_RunWithParameters(True, Nothing, "SELECT VendorBillID FROM VendorBill WHERE BillNumber=?;", txtBillNo.Text.Trim))
            If strBillnumber = "" Then Exit Sub
        End If

        Call fp_GetVendorBillIDJetSql(strBillnumber)
        fp_VBDetails(ViewState("VendorBillGuidID"))
        fp_fillGridVendorBillItems(strBillnumber, 0)
        fp_ClearLineItem()
        lnkDelete.Enabled = CType(Session("giVB_AllowDelete"), Boolean)
        lnkSubmit.Enabled = CType(Session("giVB_AllowSubmit"), Boolean)

        HideControls("Hide Edit Panel")
        txtChangeBillNo.Visible = False
        chkChangeBillNo.Visible = False
        chkChangeBillNo.Checked = False
        txtBillNo.Visible = True
        ' Stores the new number, so a postback that repeats the same text uses the grid row path.
        ViewState("txtBillNo") = txtBillNo.Text
    End Sub

    '' To Calculate Expense/Bill Balance And Total.
    Private Sub fp_getVBBalance(ByVal pVendorBillID As String, ByVal pVBAmount As Double)
        Dim strSQL As String
        Dim strWhere As String
        Dim strReturnedValue As String

        If Session("gs_DataProvider").ToUpper = "SQL" Then
            strWhere = "WHERE VendorBillID='" & pVendorBillID & "'"
        Else
            strWhere = "WHERE VendorBillID={guid {" & pVendorBillID & "}}"
        End If

        '' Total Debit amount for the given bill
        strSQL = "SELECT SUM (Amt) FROM ("
        ' Debit rows whose TransactionType is 6, 20 or 35 are left out of the amount paid.
        strSQL &= "SELECT SUM(DebitAmount)  AS Amt FROM APTransactionDetails " & strWhere &
                    "  AND TransactionType<>" & 6 &
                    " AND TransactionType<>" & 20 &
                    "   AND TransactionType<>" & 35

        ' UNION ALL keeps both partial sums even when they are equal. The outer SUM skips a NULL
        ' part, so credits alone still count: for example, 200 in credits and no debits gives 200
        ' paid.
        strSQL &= " UNION ALL "
        '' Retainer amount
        strSQL &= "SELECT SUM(Amount) AS Amt FROM APCreditUsed " & strWhere
        strSQL &= ") Q"

        strReturnedValue = ""
        strReturnedValue = CStr(gf_ExecuteQueryScalar(strSQL, CType(Session("CnGlobal"), OleDbConnection))) & ""
        If strReturnedValue <> "" Then
            ' The test needs exactly zero. Any nonzero difference, including an overpayment, shows
            ' as a currency amount with the configured number of decimal places.
            If pVBAmount - CDbl(strReturnedValue) = 0 Then
                lblBalanceValue.Visible = True
                lblBalanceDisplay.Visible = False
                lblBalanceValue.Text = "Paid"
            Else
                lblBalanceValue.Visible = True
                lblBalanceDisplay.Visible = True
                lblBalanceValue.Text = FormatCurrency(pVBAmount - CDbl(strReturnedValue), gs_DecimalPlacesForAmounts)
            End If
        Else   ''If debit non existent, retainer doesn't exist.
            lblBalanceValue.Visible = True
            lblBalanceDisplay.Visible = True
            lblBalanceValue.Text = FormatCurrency(pVBAmount, gs_DecimalPlacesForAmounts)
        End If
    End Sub

    ''' <summary>
    ''' False locks the header fields, line item panel, save button, pickers and project journal
    ''' link. True unlocks them and resets the submit and import links from the session permissions.
    ''' </summary>
    Private Sub fp_AllowApprovedEdit(ByVal Allow As Boolean)
        Dim bIsTrue As Boolean = True

        If Allow = False Then
            txtVendorID.ReadOnly = True
            txtDate.Enabled = False
            txtDueDate.Enabled = False
            txtReference.ReadOnly = True
            txtMemo.ReadOnly = True
            lnkAttachFiles.Enabled = False
            pnlVBItemDetails.Enabled = False
            lnkSave.Enabled = False
            imgListPro.Visible = False
            ImgListActivity.Visible = False
            imgListVendorID.Visible = False
            lnklistProjJournal.Enabled = False
        ElseIf Allow = bIsTrue Then
            txtVendorID.ReadOnly = False
            txtDate.Enabled = True
            txtDueDate.Enabled = True
            txtReference.ReadOnly = False
            txtMemo.ReadOnly = False
            lnkAttachFiles.Enabled = True
            pnlVBItemDetails.Enabled = True
            lnkSave.Enabled = True
            lnkSubmit.Enabled = CType(Session("giVB_AllowSubmit"), Boolean)
            lnkTD.Enabled = CType(Session("giVB_AllowImport"), Boolean)
            ' Without add-new permission, import stays disabled while the toggle caption reads
            ' "View Previous Bills", which is the caption left by entry mode.
            If Session("giVB_AllowAddNew") = False Then
                If LnkBtnViewVB.Text.Trim = "View Previous Bills" Then
                    lnkTD.Enabled = False
                End If
            End If
            imgListPro.Visible = True
            ImgListActivity.Visible = True
            imgListVendorID.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Loads one bill's header into the form. It also sets the approval icon, locks approved bills
    ''' for users without edit-approved permission, and shows the balance when a grid row is
    ''' selected.
    ''' </summary>
    Protected Sub fp_VBDetails(ByVal pVendorBillId As String)
        Dim sSql As String
        Dim oDr As IDataReader = Nothing
        Dim strBillMemo As String
        Dim dDate As DateTime
        Dim rtfMemo As String
        ' An empty result skips the whole load. The form keeps whatever values it had, and only
        ' the balance step can still run.
        Dim strVendorBillGuidID As String = gf_IsGuidMalformed(pVendorBillId)

        Try
            If strVendorBillGuidID <> "" Then
                sSql = "SELECT * FROM VendorBill WHERE VendorBillID='" & strVendorBillGuidID & "';"
                oDr = gf_ExecuteReader(sSql, CType(Session("cnGlobal"), OleDbConnection))
                If oDr.Read() Then
                    txtVendorID.Text = oDr("VendorID") & ""
                    rtfMemo = oDr("BillMemo") & ""

                    If rtfMemo.Length > 0 Then
                        ' The stored memo is rich text and is converted to plain text for the text
                        ' box.
                        txtMemo.Text = CRTF2Text(rtfMemo)
                    Else
                        txtMemo.Text = String.Empty
                    End If
                    txtReference.Text = oDr("BillRef") & ""
                    Dim tempDate As DateTime

                    If Not IsDBNull(oDr("BillDate")) Then
                        tempDate = oDr("BillDate")
                        Session("ls_VBdate") = tempDate
                        txtDate.Text = tempDate
                    End If

                    If Not IsDBNull(oDr("BillDueDate")) Then
                        tempDate = oDr("BillDueDate")
                        txtDueDate.Text = tempDate
                    End If

                    If ddVBTerm IsNot Nothing Then
                        Dim selItem As ListItem
                        ' A term is selected only if its value is in the list. Otherwise, the list
                        ' keeps its earlier selection.
                        selItem = ddVBTerm.Items.FindByValue(IIf(IsDBNull(oDr("TermID")), "", oDr("TermID").ToString))
                        If selItem IsNot Nothing Then
                            ddVBTerm.SelectedValue = IIf(IsDBNull(oDr("TermID")), "", oDr("TermID").ToString)
                        End If
                    End If

                    If Not IsDBNull(oDr("APAccountID")) Then
                        ddAcctPayable.SelectedValue = oDr("APAccountID")
                    Else
                        ddAcctPayable.SelectedIndex = 0
                    End If

                    ' Keeps the grace days of the term just loaded, for comparison when the term
                    ' is changed.
                    ViewState("Previous_GraceDays") = gf_GetGraceDays(CType(ddVBTerm.SelectedItem.Value, String))

                    fp_BindShowSubmitImageForVB(oDr("ApprovalStatus") & "")
                    Session("ApprovalStatusVB") = oDr("ApprovalStatus") & ""

                    ' Approval status "2" together with a False edit-approved permission locks the
                    ' form. Every other combination unlocks it.
                    If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
                        fp_AllowApprovedEdit(False)
                    Else
                        fp_AllowApprovedEdit(True)
                    End If
                    lnkUpdateVB.Visible = True
                    lnkUpdateVB.Enabled = True
                End If
                gp_CloseReader(oDr)
            End If
            If Not gridPreviousVBs.SelectedItem Is Nothing Then
                ' Takes the bill amount from cell 5 of the selected grid row. A bill opened from
                ' another screen with no grid row selected gets no balance update.
                fp_getVBBalance(pVendorBillId, CDbl(gridPreviousVBs.SelectedItem.Cells(5).Text))
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closing again in Finally also releases the reader when an exception stops the load
            ' early.
            gp_CloseReader(oDr)
        End Try

    End Sub

    Private Sub gridVendorBillsItems_Init(sender As Object, e As EventArgs) Handles gridVendorBillsItems.Init
        ' Applies decimal formatting to the Units, Rate and Amount columns. Indexes 6, 7 and 9
        ' must match the column order in the grid markup, which is the same order the header
        ' tooltips below use.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridVendorBillsItems.Columns(6), gridVendorBillsItems.Columns(7), gridVendorBillsItems.Columns(9)}, New Object() {"Unit", "Rate", "Amount"}, False)
    End Sub

    ''Option Commamd args & cmdname are irrelevant as they don/t carry the key value
    Protected Sub gridVendorBillsItems_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridVendorBillsItems.ItemCommand
        ''Command Extraxtion
        Dim sCommand As String = e.CommandArgument.ToString()

        ' Only records the chosen action in ViewState for later code to read. Any other argument
        ' leaves the previous action in place.
        Select Case sCommand
            Case "SelectRow"
                ViewState("action") = "Select"
            Case "DeleteRow"
                ViewState("action") = "Delete"
        End Select
    End Sub

    Private Sub gridVendorBillsItems_ItemCreated(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridVendorBillsItems.ItemCreated
        ' Runs only for the header row. Cells 1, 2 and 10 to 12 get no tooltip, so the indexes
        ' must be updated if columns are added or moved.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "Type"
            e.Item.Cells(3).ToolTip = "Project ID"
            e.Item.Cells(4).ToolTip = "Item ID ( Service or Expense)"
            e.Item.Cells(5).ToolTip = "Item Description"
            e.Item.Cells(6).ToolTip = "Units / Hours "
            e.Item.Cells(7).ToolTip = "Cost Rate"
            e.Item.Cells(8).ToolTip = "Mark Up"
            e.Item.Cells(9).ToolTip = "Amount"

            e.Item.Cells(13).ToolTip = "Is Item Service or Expense"
            e.Item.Cells(14).ToolTip = "Xtra ( Time / Expense )"
            e.Item.Cells(15).ToolTip = "Is Item Billable"
            e.Item.Cells(16).ToolTip = "Units / Amount"
            e.Item.Cells(17).ToolTip = "Submit status"

        End If
    End Sub

#End Region

#End Region

End Class
