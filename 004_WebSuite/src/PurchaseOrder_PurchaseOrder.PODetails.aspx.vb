' Manages the line items of a purchase order page: checking the required header fields, inserting
' a detail row, filling rates for a chosen item, and rendering, selecting and deleting rows in the
' detail grid. Grid events pass state through ViewState("action"): ItemCommand records whether a
' row was picked for selection or deletion, and SelectedIndexChanged then loads that row through
' fp_ProcessSessionVariables and either hides the grid or opens the delete confirmation panel.
' Session values supply the shared connection, permission flags and custom labels, and
' Session("PODETAILMODE") records whether the entry area is in NEW or EDIT mode. The grid footer
' total depends on f_totalAmount being accumulated while the item rows bind.
Imports System.Data.OleDb
Partial Class PurchaseOrder_PurchaseOrder
    Inherits BasePage
    
    ''' <summary>
    ''' Returns True only when all four arguments are non-blank after trimming; an omitted argument
    ''' defaults to "" and so counts as blank. On failure it registers a modal alert naming the
    ''' required fields and moves focus to a field.
    ''' </summary>
    Private Function ff_RequiredFieldsExists(Optional ByVal Fld1 As String = "", Optional ByVal Fld2 As String = "", Optional ByVal Fld3 As String = "", Optional ByVal Fld4 As String = "") As Boolean
        Dim VendorLabel As String = "", ProjectLabel As String = ""

        'If any parameter is passed with blank data then return FALSE
        If Trim(Fld1) = "" Or Trim(Fld2) = "" Or Trim(Fld3) = "" Or Trim(Fld4) = "" Then
            
            ' Appending "" turns a missing session value into an empty string, so the comparison
            ' does not fail on Nothing and the fixed default label is used instead.
            If Session("VNDRCustonLabel") & "" <> "" Then
                VendorLabel = Session("VNDRCustonLabel")
            Else
                VendorLabel = "Vendor ID"
            End If

            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                ProjectLabel = Session("gs_Project_CusLabels_0")
            Else
                ProjectLabel = "Project ID"
            End If
            
            ' The ship-to name is taken from lblShipTo with colons removed, so a label of "Ship
            ' To:" appears as "Ship To" in the alert text.
            Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & VendorLabel & ", " & lblShipTo.Text.Trim.Replace(":", "") & ", " & ProjectLabel & " and ItemID are required fields and cannot be left blank.'); </script>")
            'Set the focus on the first empty field
            If Trim(Fld1) = "" Then
                TxtAjxVendor.Focus()
            ElseIf Trim(Fld2) = "" Then
                txtShipToAjx.Focus()
            ElseIf Trim(Fld3) = "" Then
                txtProjectIDajxForPoDet.Focus()
            ElseIf Trim(Fld4) = "" Then
                txtItemIDajxForPoDet.Focus()
            End If

            ff_RequiredFieldsExists = False
        Else
            'Return true as all the parameters contain values
            ff_RequiredFieldsExists = True
        End If
    End Function

    ''' <summary>
    ''' Inserts one PurchaseOrderDetail row under the given POID, with its values read from the
    ''' line-item entry fields.
    ''' </summary>
    Sub SavePODeatils(ByVal POID As Object)
        Dim dtch As New DataTable
        Dim cb As OleDbCommandBuilder
        ' The "where 1=2" filter matches no rows, so Fill loads only the table schema, and the
        ' command builder derives the INSERT that Update later runs.
        Dim da As OleDbDataAdapter = New OleDbDataAdapter("select * from PurchaseOrderDetail where 1=2", CType(Session("cnGlobal"), OleDbConnection))
        Dim datRw As DataRow
        cb = New OleDbCommandBuilder(da)
        da.Fill(dtch)
        datRw = dtch.NewRow

        ' Every saved line item gets a newly generated GUID as its PODetailID.
        Dim myGUID As Guid = System.Guid.NewGuid()
        datRw("POID") = POID
        datRw("PODetailID") = myGUID
        datRw("ItemID") = txtItemIDajxForPoDet.Text
        ' ItemType is stored as 1 when the service/expense box is checked and 0 otherwise;
        ' fp_ProcessSessionVariables reads it back into the same checkbox.
        datRw("ItemType") = IIf(chkdServiceOrExp.Checked = True, 1, 0)
        datRw("Description") = TxtDescription.Text.Trim
        datRw("ProjectID") = txtProjectIDajxForPoDet.Text

        ' ClientID is looked up from the Project table for the entered project ID, with single
        ' quotes doubled so the ID stays inside the SQL literal.
        datRw("ClientID") = gf_ExecuteQueryScalar("SELECT clientid FROM Project WHERE projectid='" & txtProjectIDajxForPoDet.Text.Replace("'", "''") & "'", Session("cnGlobal"))
        ' CDbl throws on non-numeric units or rate text, and the exception leaves this method
        ' before any row is added or sent.
        datRw("Units") = CDbl(txtUnits.Text)
        datRw("Rate") = CDbl(txtrate.Text)

        datRw("PODMemo") = gf_CleanString(TxtLineItemMemo.Text.Trim)

        ' CreatedOn and LastUpdated are both stored as the current local time converted to UTC.
        datRw("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
        datRw("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
        dtch.Rows.Add(datRw)
        ' Update sends only the row added above, since the table was filled empty.
        da.Update(dtch)
    End Sub
    ''' <summary>
    ''' Resets the entry fields to new-item defaults (units 1, rate and amount 0), marks the mode as
    ''' NEW, and enables cloning only when the add-new permission flag allows it.
    ''' </summary>
    Sub fp_PODetailsNewMode()
        Session("PODETAILMODE") = "NEW"
        txtProjectIDajxForPoDet.Text = ""
        txtrate.Text = "0"
        txtUnits.Text = "1"
        txtItemIDajxForPoDet.Text = ""
        TxtDescription.Text = ""
        txtAmount.Text = "0"
        TxtLineItemMemo.Text = ""
        chkdServiceOrExp.Checked = False
        txtProjectIDajxForPoDet.Focus()

        TxtPONOAjx.Enabled = False
        ChkIsActive.Enabled = False 
        LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
    End Sub
    ''' <summary>
    ''' Rates are looked up only when both project and item IDs are present; either way the last
    ''' Focus call, on the units box, decides where focus lands.
    ''' </summary>
    Protected Sub txtItemIDajxForPoDet_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtItemIDajxForPoDet.TextChanged
        If txtProjectIDajxForPoDet.Text.Trim <> "" And txtItemIDajxForPoDet.Text.Trim <> "" Then
            fp_HandleSFS_EFSRates()
            TxtDescription.Focus()
        End If
        txtUnits.Focus()
    End Sub
    ''' <summary>
    ''' Fills txtrate from the shared rate routines, choosing time or expense rates by the checkbox,
    ''' then recomputes the amount as units times rate.
    ''' </summary>
    Private Sub fp_HandleSFS_EFSRates()
        Dim dBillRate, dBillRate2, dBillRateOvt, dBillRateDT As Double
        Dim sServiceID As String = "", sDesc As String = ""
        Dim bUseUnformattedRates As Boolean = False
        Dim iCost As Integer
        Dim bGetExpenseRatesFromExpenseAccount As Boolean = False
        Dim f_positionXX, f_positionYY As Double
        ' Checked means a service item, so time rates are fetched by vendor, item and project; the
        ' expense branch passes project, vendor and item in that different order.
        If (chkdServiceOrExp.Checked = True) Then
            Dim dBillRate1 As String = ""

            mdlTimeExpense.gp_GetCorrectTimeRates(Me.TxtAjxVendor.Text.Trim _
                               , gf_CleanString(txtItemIDajxForPoDet.Text.Trim) _
                               , Me.txtProjectIDajxForPoDet.Text.Trim() _
                               , bUseUnformattedRates _
                               , dBillRate _
                               , dBillRate2 _
                               , dBillRate1 _
                               , "" _
                               , "" _
                               , "" _
                               , 0 _
                               , -9999 _
                               , -9999 _
                               , -9999)

            ' In both branches the second rate output, dBillRate2, is the one placed in txtrate.
            dBillRate = dBillRate2
            txtrate.Text = dBillRate
        Else
            mdlTimeExpense.gp_GetCorrectExpenseRates(Me.txtProjectIDajxForPoDet.Text.Trim _
                          , Me.TxtAjxVendor.Text.Trim _
                          , gf_CleanString(txtItemIDajxForPoDet.Text.Trim) _
                          , dBillRate _
                          , dBillRate2 _
                          , dBillRateOvt _
                          , dBillRateDT _
                          , f_positionXX _
                          , f_positionYY _
                          , iCost _
                          , sServiceID _
                          , sDesc)

            txtrate.Text = dBillRate2
        End If
        ' For example, 3 units at a rate of 12.5 gives an amount of 37.5; CDbl throws if either
        ' box holds non-numeric text.
        txtAmount.Text = CDbl(txtUnits.Text) * CDbl(txtrate.Text)
    End Sub
    Private Sub GridPODetail_Init(ByVal sender As Object, ByVal e As EventArgs) Handles GridPODetail.Init
        Dim arColumns, arTitles As Object
        ' Columns 8, 9 and 10 are the units, rate and amount columns, the same indexes ItemCreated
        ' and ItemDataBound use, so moving grid columns means updating all of them together.
        arColumns = New Object() {GridPODetail.Columns(8), GridPODetail.Columns(9), GridPODetail.Columns(10)}
        arTitles = New Object() {"Unit", "Rate", "Amount"}
        gf_ApplyDecimalFormatterToGridColumn(arColumns, arTitles, False)
    End Sub
    Protected Sub GridPODetail_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.ItemCommand
        ' The argument is kept in ViewState so SelectedIndexChanged, which the DataGrid raises
        ' after ItemCommand for a select command, can tell a selection from a delete request.
        Select Case e.CommandArgument.ToString()
            Case "SelectRow"
                Me.ViewState("action") = "Select"
            Case "DeleteRow"
                Me.ViewState("action") = "Delete"
        End Select
    End Sub
    Private Sub GridPODetail_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemCreated
        ' Tooltips are set only on the header row; cell indexes 4 to 13 follow the grid's column
        ' order.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(4).ToolTip = "Project ID"
            e.Item.Cells(5).ToolTip = "Client ID"
            e.Item.Cells(6).ToolTip = "Item ID (Service or Expense) "
            e.Item.Cells(7).ToolTip = "Item Description"
            e.Item.Cells(8).ToolTip = "Units In Hand"
            e.Item.Cells(9).ToolTip = "Item Rate"
            e.Item.Cells(10).ToolTip = "Total Amount"
            e.Item.Cells(11).ToolTip = "Is item Service or Expense"
            e.Item.Cells(12).ToolTip = "Click the pencil image to edit"
            e.Item.Cells(13).ToolTip = "Click the red round icon to delete line item"
        End If
    End Sub
    ''' <summary>
    ''' For data rows it formats the amount as currency, disables the delete button when the row has
    ''' no detail ID or permissions forbid deletion, and adds the amount to f_totalAmount; the
    ''' footer then shows that total.
    ''' </summary>
    Protected Sub GridPODetail_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.Item _
    Or e.Item.ItemType = ListItemType.EditItem _
    Or e.Item.ItemType = ListItemType.AlternatingItem Then
                ' An empty bound cell renders as "&nbsp;", so it is stripped before testing for a
                ' value.
                If e.Item.Cells(10).Text.Replace("&nbsp;", "").Trim <> "" Then
                    e.Item.Cells(10).Text = FormatCurrency(e.Item.Cells(10).Text.Trim, Session("No_Decimals"))
                End If

                ' Cell 1 holds the PODetailID that fp_ProcessSessionVariables uses to load a row;
                ' a row without one gets no working delete button.
                If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                Else
                    Dim imgDeleteButton As ImageButton
                    imgDeleteButton = e.Item.FindControl("imgDeleteButton")
                    imgDeleteButton.Enabled = False
                End If

                'added the below line to disable the delete option based on the condition
                If Session("giPurchaseOrder_AllowEditApprovedPO") = False And Me.ViewState("ApprovalStatus") = "2" Then
                    Dim imgDeleteButton As ImageButton
                    imgDeleteButton = e.Item.FindControl("imgDeleteButton")
                    imgDeleteButton.Enabled = False
                    imgDeleteButton.ToolTip = "Delete disabled due to security reason"

                ElseIf Not Session("giPurchaseOrder_AllowUpdate") Then
                    Dim imgDeleteButton As ImageButton
                    imgDeleteButton = e.Item.FindControl("imgDeleteButton")
                    imgDeleteButton.Enabled = False
                    imgDeleteButton.ToolTip = "Delete disabled due to security reason"
                End If

                ' Empty amounts render as &nbsp; and are skipped, so only real values are added to
                ' the total.
                If e.Item.Cells(10).Text.Replace("&nbsp;", "").Trim <> "" Then
                    ' By this point the cell text has already been currency-formatted above, so it
                    ' is converted back to a number before being added.
                    f_totalAmount = f_totalAmount + gf_ConvertUSNumToGlobalDecimal(e.Item.Cells(10).Text)
                End If
            End If
            ' The footer binds after the item rows, so it shows the sum accumulated from them; for
            ' example, rows of 10 and 25.5 give a footer of 35.5 formatted to
            ' gs_DecimalPlacesForAmounts places.
            If e.Item.ItemType = ListItemType.Footer Then
                e.Item.Cells(10).Text = FormatCurrency(f_totalAmount, gs_DecimalPlacesForAmounts)
                e.Item.Cells(10).Style.Add("font-size", "8pt")
                e.Item.Cells(10).Style.Add("font-weight", "bold")
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the new page index and then rebinds, so the grid shows the requested page.
    ''' </summary>
    Protected Sub GridPODetail_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridPODetail.PageIndexChanged
        GridPODetail.CurrentPageIndex = e.NewPageIndex
        fp_BindGrid(GridPODetail.CurrentPageIndex)
    End Sub
  
    ''' <summary>
    ''' Loads the chosen row into the entry fields, switches to EDIT mode, applies the
    ''' approved-order lock, then prepares the delete confirmation text and applies the action
    ''' recorded by ItemCommand.
    ''' </summary>
    Protected Sub GridPODetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.SelectedIndexChanged
        lnkAddLineItem.Enabled = True
        ChkIsActive.Enabled = True
        fp_ProcessSessionVariables()
        Session("PODETAILMODE") = "EDIT"

        'if PO is in approved state and giPurchaseOrder_AllowEditApprovedPO = false then 
        fp_SetDetailsPanel()
        ' Status "2" combined with the edit-approved permission being False locks the entry
        ' fields; every other case allows editing.
        If Session("giPurchaseOrder_AllowEditApprovedPO") = False And Me.ViewState("ApprovalStatus") = "2" Then
            fp_AllowApprovedEdit(False)
        Else
            fp_AllowApprovedEdit(True)
        End If

        ' The custom label is normalised to the singular, so "Purchase Orders" and an empty label
        ' both become "Purchase Order".
        Dim lsPL As String = ""
        lsPL = Session("PurchaseOrder_CustomLabel") & ""
        If lsPL = "" Then lsPL = "Purchase Order"
        If lsPL = "Purchase Orders" Then lsPL = "Purchase Order"
        Try
            If GridPODetail.Items.Count > 0 And GridPODetail.Visible = True Then

                If (GridPODetail.SelectedIndex <> -1) Then

                    ' When items have been received, the warning about received history is shown
                    ' and the method returns early, skipping the row count and the link-file count
                    ' below.
                    If fp_chkIfItemsReceived(GridPODetail.SelectedItem.Cells(1).Text) > 0 Then

                        msg = "The " & lsPL & " you are trying to delete "
                        msg = msg + "has items received against it. Are you sure "
                        msg = msg + "you want to delete this " & lsPL & " and "
                        msg = msg + "the history of items received against it?"
                        fp_AttachMsgOnDelete(False)

                        If Me.ViewState("action") = "Select" Then
                            Call HideControls("Hide Grid")
                            LnlClose.Text = "Return"
                        End If
                        Exit Sub
                    End If

                    Dim sqlDel As String
                    Dim datPOID As String
                    Dim numORows As Integer
                    If GridPODetail.SelectedIndex <> -1 Then

                        sqlDel = ""
                        ' The PO number comes from the list box when the view link reads "Create
                        ' New PO", and from the PO number box otherwise.
                        datPOID = gf_ExecuteQueryScalar("SELECT POID FROM PurchaseOrder WHERE PONumber='" & CStr(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)).Replace("'", "''") & "'", Session("cnGlobal"))
                        ' GUID literal syntax depends on the provider: Jet takes {guid {...}},
                        ' other providers take the GUID as a quoted string in braces.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            sqlDel = "SELECT COUNT(*) FROM PurchaseorderDetail where POID=" & "{guid {" & datPOID & "}};"
                        Else
                            sqlDel = "SELECT COUNT(*) FROM PurchaseorderDetail where POID=" & "'{" & datPOID & "}';"
                        End If
                        numORows = gf_ExecuteQueryScalar(sqlDel, Session("cnGlobal"), "Double")
                        ' When the order has only one detail row, the prompt speaks of deleting
                        ' the whole order rather than a single item.
                        If numORows = 1 Then
                            lblTextDesc.Text = "Are you sure you want to delete this " & lsPL & "?"
                        Else
                            lblTextDesc.Text = "Are you sure you want to delete this Item?"
                        End If

                    End If
                End If
            End If
        Catch ex As Exception

            gp_ExceptionHandler(ex, False, "")
        End Try
        ' For a delete request every editing area is disabled and the alert panel is shown,
        ' leaving only the confirmation usable.
        If Me.ViewState("action") = "Delete" Then
            lnkUpdate.Enabled = False

            PanelAlert.Visible = True
            PanelEditPOdetail.Enabled = False
            pnlSchedule.Enabled = False
            GridPODetail.Enabled = False
            CommandPanel.Enabled = False
        End If
        If Me.ViewState("action") = "Select" Then
            Call HideControls("Hide Grid")
            LnlClose.Text = "Return"
        End If
        fp_GetLinkFilesCount()
    End Sub
    ''' <summary>
    ''' Copies the shared msg text into the confirmation label and locks the page the same way a
    ''' delete request does when the action is Delete or pDletePO is True.
    ''' </summary>
    Private Sub fp_AttachMsgOnDelete(Optional ByVal pDletePO As Boolean = False)
        lblTextDesc.Text = msg
        If Me.ViewState("action") = "Delete" Or pDletePO = True Then
            lnkUpdate.Enabled = False

            PanelAlert.Visible = True
            PanelEditPOdetail.Enabled = False
            pnlSchedule.Enabled = False
            GridPODetail.Enabled = False
            CommandPanel.Enabled = False
        End If
        
    End Sub
    ''' <summary>
    ''' Clears the entry fields, sets the update and delete links from the permission flags, then
    ''' reads the selected row by the PODetailID in grid cell 1 and fills the fields;
    ''' ViewState("PODetailID") holds that ID, or Nothing when no row matches.
    ''' </summary>
    Sub fp_ProcessSessionVariables()
        txtItemIDajxForPoDet.Text = ""
        chkdServiceOrExp.Checked = False
        TxtDescription.Text = ""
        txtItemIDajxForPoDet.Text = ""
        txtUnits.Text = ""
        txtrate.Text = ""
        TxtLineItemMemo.Text = ""

        LnkSave.Enabled = False
        lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
        lnkDelete.Enabled = Session("giPurchaseOrder_AllowDelete")

        TxtPONOAjx.Enabled = False
        Dim sSQL As String, drPO As IDataReader = Nothing
        Dim sPONum, sPOID, sProjectID As String

        sPONum = String.Empty
        sPOID = String.Empty
        sProjectID = String.Empty
        Dim units As Double
        Dim rates As Double
        units = 0
        rates = 0
        Try
            sSQL = "SELECT * FROM PurchaseOrderDetail WHERE PODetailID = '" & GridPODetail.SelectedItem.Cells(1).Text.Trim.Replace("'", "''") & "';"
            drPO = gf_ExecuteReader(sSQL, Session("cnGlobal"))
            If drPO.Read() = True Then
                Session("ClientMode22") = "Edit"

                Me.ViewState("PODetailID") = GridPODetail.SelectedItem.Cells(1).Text.Trim
                txtItemIDajxForPoDet.Text = drPO("ItemID")
                chkdServiceOrExp.Checked = drPO("ItemType")
                TxtDescription.Text = drPO("Description")
                txtProjectIDajxForPoDet.Text = drPO("ProjectID")
                ' Units and rate are formatted for display and then converted back to numbers to
                ' compute the amount, e.g. 2 units at 15 gives 30, shown as currency.
                txtUnits.Text = FormatNumber(drPO("Units"), gs_DecimalPlacesForUnits)
                txtrate.Text = FormatCurrency(drPO("Rate"), gs_DecimalPlacesForRates)

                If Not txtUnits.Text = "" Then
                    units = CDec(gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(txtUnits.Text)))
                End If
                If Not txtrate.Text = "" Then
                    rates = CDec(gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(txtrate.Text)))
                End If
                txtAmount.Text = units * rates
                TxtLineItemMemo.Text = CRTF2Text(drPO("PODMemo")) & ""
                txtAmount.Text = FormatCurrency(txtAmount.Text, mdlGProc.gs_DecimalPlacesForAmounts)

            Else
                Me.ViewState("PODetailID") = Nothing
            End If
            gp_CloseReader(drPO)
        Catch

        Finally
            ' The Finally block closes the reader whether or not the read succeeded.
            gp_CloseReader(drPO)
            sSQL = Nothing
            sPONum = Nothing
            sPOID = Nothing
            sProjectID = Nothing
        End Try
    End Sub
    Protected Sub LnkNewRecord_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkNewRecord.Click
        fp_NewPO()
    End Sub
    ''' <summary>
    ''' Clears the stored POID, shows the editable PO number box in place of the PO list box,
    ''' applies fp_NewMode, and records "new" as the operation mode in the session.
    ''' </summary>
    Private Sub fp_NewPO()
        Me.ViewState("guidPOID") = ""
        LnkClone.Enabled = False
        TxtPONOAjx.Enabled = True
        TxtPONOAjx.Visible = True
        TxtBxAjxListPON.Visible = False
        fp_NewMode()
        lnkAddLineItem.Enabled = False
        Session("OprsnMode") = "new"

    End Sub
    ''' <summary>
    ''' Delegates the whole update to fp_Update.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUpdate.Click
        fp_Update()
    End Sub

End Class
