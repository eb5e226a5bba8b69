' Handles the postback events of a purchase order page: loading an order by its number, adding and
' deleting line items, sorting the line grid, locking or unlocking the inputs, opening filter and
' attachment windows, and redirecting to the receive and submit screens. Handlers share state
' through Session keys (the OleDb connection in "cnGlobal", the provider name in
' "gs_DataProvider", permission flags) and ViewState values such as "POID", "guidPOID" and
' "ApprovalStatus". They build SQL text and hand it to shared helpers to run. Receive and submit
' both take the PO number from whichever textbox the current mode uses and refuse orders whose
' IsInActive is -1.
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports WebSuite.Core2012
Imports WebSuite.BQCore2013
Imports System.Web

Partial Public Class PurchaseOrder_PurchaseOrder : Inherits BasePage
    ''' <summary>
    ''' With pDeleteWholePO and a non-empty POID, this deletes every line of
    ''' the order and exits. In every other case it deletes only the line selected in the grid, even
    ''' when pDeleteWholePO is True.
    ''' </summary>
    Private Sub fp_DeletePODetail(Optional ByVal pPOID As String = "", Optional ByVal pDeleteWholePO As Boolean = False)
        Dim lsSQLQuery As String = ""

        Try
            If pDeleteWholePO = True Then

                ' String.Concat turns a Nothing POID into an empty string, so a missing id is
                ' treated like a blank one and falls through to the single-line path.
                If String.Concat(pPOID, "") <> "" Then

                    ' Uses the connection stored in Session, so a session without "cnGlobal" fails
                    ' here, and the Catch below reports the error.
                    Dim ldbCon As OleDbConnection = Session("cnGlobal")
                    Dim ldt As DataTable
                    ' fp_GuidText throws FormatException for non-GUID text before any query runs,
                    ' so a bad POID deletes nothing. The id is then formatted for the backend by
                    ' the shared helper.
                    ldt = gf_GetDataTable2(ldbCon, "SELECT PurchaseOrderDetail.PODetailID FROM PurchaseOrderDetail WHERE POID=" & gf_GetBackendCompatibleGuidString(fp_GuidText(pPOID)) & ";", True)
                    For Each row As Object In ldt.Rows

                        ' For each detail line, the received rows are removed before the detail
                        ' row itself, so no received record is left referring to a deleted line.
                        lsSQLQuery = "DELETE FROM PurchaseOrderReceived WHERE PODetailID=" & gf_GetBackendCompatibleGuidString(row(0).ToString) & ";"

                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQLQuery)

                        lsSQLQuery = "DELETE FROM PurchaseOrderDetail WHERE PODetailID=" & gf_GetBackendCompatibleGuidString(row(0).ToString) & ";"

                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQLQuery)
                    Next

                    ' The whole-order path exits here and does not write the change-history record
                    ' that the single-line path adds at the end.
                    ldt.Dispose()
                    ldt = Nothing

                    Exit Sub

                End If

            End If

            ' Cell 1 of the selected grid row holds the detail id. With no row selected,
            ' SelectedItem is Nothing and the resulting exception goes to the handler below.
            Dim lsPODetailID As String = fp_GuidText(GridPODetail.SelectedItem.Cells(1).Text)

            lsSQLQuery = "Delete from PurchaseOrderReceived  "

            ' JET takes a GUID literal, so id X becomes WHERE PODetailID={guid {X}}. Other
            ' providers compare against the quoted text '{X}'.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSQLQuery &= "WHERE PODetailID={guid {" & lsPODetailID & "}};"
            Else
                lsSQLQuery &= "WHERE PODetailID='{" & lsPODetailID & "}';"
            End If
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQLQuery)

            lsSQLQuery = "Delete from PurchaseOrderDetail "

            ' Same provider split as for the received rows, applied to the detail row.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSQLQuery &= "WHERE PODetailID={guid {" & lsPODetailID & "}};"
            Else
                lsSQLQuery &= "WHERE PODetailID='{" & lsPODetailID & "}';"
            End If

            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQLQuery)
            ' Records the deletion under the table name and current user, passing the same grid
            ' cell text as both id arguments.
            gp_ChangeIDHistoryAddRecord(1, "PurchaseOrderDetail", CType(GridPODetail.SelectedItem.Cells(1).Text, String), CType(GridPODetail.SelectedItem.Cells(1).Text, String), Session("gs_UserID").ToString)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Only validates the text. On success it returns the input unchanged rather than a reformatted
    ''' GUID. On failure the FormatException lets each caller's Catch block stop the query before it
    ''' is built.
    ''' </summary>
    Private Shared Function fp_GuidText(ByVal pValue As String) As String
        Dim lgValue As Guid
        If Not Guid.TryParse(pValue, lgValue) Then
            Throw New FormatException("Invalid identifier.")
        End If
        Return pValue
    End Function
    ''' <summary>
    ''' Both the link and btnAdd2 go through fp_AddNewPOItem, so both buttons behave the same.
    ''' </summary>
    Protected Sub lnkAddLineItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddLineItem.Click
        fp_AddNewPOItem()

    End Sub

    Protected Sub btnAdd2_Click(sender As Object, e As EventArgs)
        fp_AddNewPOItem()

    End Sub
    ''' <summary>
    ''' Switches the page to adding a line: it clears the operation mode, stores the current order's
    ''' POID in Session, sets Save from the update permission, disables Update, puts the detail
    ''' panel into new mode, and hides the grid.
    ''' </summary>
    Private Sub fp_AddNewPOItem()
        Session("OprsnMode") = ""
        ' Apostrophes in the number are doubled, so A'1 is matched as 'A''1'. Callers later read
        ' the POID from Session("POIDFromAjxList").
        Session("POIDFromAjxList") = gf_ExecuteQueryScalar("SELECT POID FROM PurchaseOrder WHERE PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", Session("cnGlobal")).ToString()

        ' The permission value in Session is converted implicitly to Boolean, so it must hold a
        ' value that converts, such as True/False or -1/0.
        LnkSave.Enabled = Session("giPurchaseOrder_AllowUpdate")
        lnkUpdate.Enabled = False

        fp_PODetailsNewMode()

        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Loads the order whose number was entered, then switches the header to detail mode, fills the
    ''' project list from the ship-to party, and rebinds the grid.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                ' A blank number only shows a modal alert and stops before any lookup or control
                ' change.
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','PONumber cannot be left blank.'); </script>")
                Exit Sub
            End If

            ' The order of the number in the box (typed, or set from a list's pick).
            fp_FillPurchaseOrder(TxtBxAjxListPON.Text.Trim, True)

            ' Passes mode "D" to the shared mode setter before the Update link and active checkbox
            ' are adjusted.
            fp_isAddNewMode("D")

            lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
            ChkIsActive.Enabled = False
            ' Check if cmbShipTo.SelectedIndex = 0 (company) then 
            If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim() <> "" Then
                ' For the company choice, the ship-to text is used directly as the id for the
                ' project lookup. When the ship-to text is empty, the project list is left as it
                ' was.
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim())
            ElseIf cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim() <> "" Then
                ' Check if cmbShipTo.SelectedIndex = 1 (client) then 
                fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim(), "'", "''") & "'", Session("cnGlobal")))
            End If

            ' Binds page 0, so a newly loaded order always opens on the first grid page.
            fp_BindGrid(0)
            HideControls("Hide Edit Panel")
            cmbShipTo.Focus()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    ''' <summary>
    ''' False disables or hides every header and line input and the Add, Update and Save links. True
    ''' reverses this, but Update and Save are never re-enabled here, and Add Line only when the
    ''' view link reads "Create New PO".
    ''' </summary>
    Private Sub fp_AllowApprovedEdit(ByVal Allow As Boolean)
        ' [cbool] is a local set to True, so the ElseIf branch is simply Allow = True.
        Dim [cbool] As Boolean = True
        If Allow = False Then
            TxtAjxVendor.Enabled = False
            imgListVendorID.Visible = False
            txtPODate.Enabled = False
            txtShipAddress.Enabled = False
            txtShipToAjx.Enabled = False
            cmbShipTo.Enabled = False
            TxtMemmo.Enabled = False
            cmbPaymentTerm.Enabled = False
            ChkIsActive.Enabled = False
            Image1.Visible = False
            ImgListShipToAddress.Visible = False
            FilterEmpVen.Enabled = False
            FilterProjAddrs.Enabled = False
            FilterClient.Enabled = False
            txtProjectIDajxForPoDet.Enabled = False
            txtItemIDajxForPoDet.Enabled = False
            TxtDescription.Enabled = False
            txtUnits.Enabled = False
            txtrate.Enabled = False
            txtAmount.Enabled = False
            chkdServiceOrExp.Enabled = False
            lnkAttachFiles.Enabled = False
            LnkBttnPOhistory.Visible = False
            ImgListprojectForPoDet.Visible = False
            ImgListItemForPoDet.Visible = False
            FilterProject.Visible = False
            FilterAct.Enabled = False
            FilterExp.Enabled = False
            lnkAddLineItem.Enabled = False
            lnkUpdate.Enabled = False
            LnkSave.Enabled = False
        ElseIf Allow = [cbool] Then
            TxtAjxVendor.Enabled = True
            imgListVendorID.Visible = True
            txtPODate.Enabled = True
            txtShipAddress.Enabled = True
            txtShipToAjx.Enabled = True
            cmbShipTo.Enabled = True
            TxtMemmo.Enabled = True
            cmbPaymentTerm.Enabled = True
            ChkIsActive.Enabled = True
            Image1.Visible = True
            ImgListShipToAddress.Visible = True
            FilterEmpVen.Enabled = True
            FilterProjAddrs.Enabled = True
            FilterClient.Enabled = True
            txtProjectIDajxForPoDet.Enabled = True
            txtItemIDajxForPoDet.Enabled = True
            TxtDescription.Enabled = True
            txtUnits.Enabled = True
            txtrate.Enabled = True
            txtAmount.Enabled = True
            chkdServiceOrExp.Enabled = True
            lnkAttachFiles.Enabled = True
            LnkBttnPOhistory.Visible = True
            ImgListprojectForPoDet.Visible = True
            ImgListItemForPoDet.Visible = True
            FilterProject.Visible = True
            FilterAct.Enabled = True
            FilterExp.Enabled = True
            ' Add Line is re-enabled only in the mode where the view link offers "Create New PO".
            If LnkBtnViewPO.Text = "Create New PO" Then
                lnkAddLineItem.Enabled = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Keeps the sort column in a field and in Session so later rebinds reuse it. The direction
    ''' flips on every click, even when the column changes.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression
            Session("sortfield_PODetail") = sortfield
            toggle = Not toggle  ''-- Toggle the sorting order.

            ' Rebinds on the current page only when the grid has rows. Any error in this handler
            ' is discarded without a message.
            If GridPODetail.Items.Count > 0 Then
                fp_BindGrid(GridPODetail.CurrentPageIndex)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 when received rows exist for the given id, 0 when none do, and -1 on any error,
    ''' including non-GUID text rejected by fp_GuidText. The id is matched against the PODetailID
    ''' column.
    ''' </summary>
    Private Function fp_chkIfItemsReceived(ByVal POID As String) As Integer
        Try

            Dim lsSQLQuery As String
            Dim lsMessage As String
            Dim lsReceivedStatus As Integer


            ' JET gets the id wrapped in braces inside the quotes; other providers get the bare
            ' text.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSQLQuery = "SELECT Count(*) FROM PurchaseOrderReceived WHERE PODetailID='{" & fp_GuidText(POID) & "}'"
            Else
                lsSQLQuery = "SELECT Count(*) FROM PurchaseOrderReceived WHERE PODetailID='" & fp_GuidText(POID) & "'"
            End If

            lsMessage = ""
            lsReceivedStatus = gf_ExecuteQueryScalar(lsSQLQuery, Session("cnGlobal"))

            If lsReceivedStatus > 0 Then
                Return (1)

            End If
            Return (0)

        Catch ex As Exception
            Return (-1)

        End Try

    End Function


    ''' <summary>
    ''' Sets the ship-to attribute flag, then refills the lookup controls and the activity/expense
    ''' items before rebuilding the project list.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Session("SetShipToAddrs_AjxAttribs") = True
        fp_FillAjaxControls()
        fp_FillActExpItems()
        ' Check if cmbShipTo.SelectedIndex = 0 (company) then 
        If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim() <> "" Then
            fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim())
        ElseIf cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim() <> "" Then
            ' Check if cmbShipTo.SelectedIndex = 1 (client) then 
            fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim(), "'", "''") & "'", Session("cnGlobal")))
        Else
            ' Unlike the order lookup, which skips the refill, this passes a single space when no
            ' ship-to party applies.
            fp_FillProjectsForPoDetails(" ")
        End If
    End Sub

    ''' <summary>
    ''' Once both project and item are filled, the rate lookup runs. Focus ends on the item box in
    ''' every branch because the last line runs regardless.
    ''' </summary>
    Protected Sub txtProjectIDajxForPoDet_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectIDajxForPoDet.TextChanged
        If Not txtItemIDajxForPoDet.Text.Trim() = "" And Not txtProjectIDajxForPoDet.Text.Trim() = "" Then

            fp_HandleSFS_EFSRates()
            txtItemIDajxForPoDet.Focus()
        Else
            If txtProjectIDajxForPoDet.Text.Trim() <> "" Then
                txtItemIDajxForPoDet.Focus()
            End If

        End If
        txtItemIDajxForPoDet.Focus()
    End Sub

    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        ' "Return" means the edit panel is open. Clicking hides the panel and restores the "Close"
        ' caption instead of closing the window.
        If LnlClose.Text = "Return" Then
            HideControls("Hide Edit Panel")
            LnlClose.Text = "Close"
        Else
            Me.MaintainScrollPositionOnPostBack = False
            ' The client script gets true only when the query string has values and FromSubmit is
            ' present and not "true". Every other case passes false.
            If Not Request.QueryString Is Nothing AndAlso Request.QueryString.Count > 0 AndAlso Not Request.Params("FromSubmit") Is Nothing AndAlso Request.Params("FromSubmit") <> "true" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> LogoutNavigator(false); </script>")

            End If

        End If

    End Sub

    ''' <summary>
    ''' After a vendor change, the detail panel state is refreshed, focus moves to the PO number box
    ''' of the current mode, and the payment term and due date are set from the vendor.
    ''' </summary>
    Protected Sub TxtAjxVendor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtAjxVendor.TextChanged
        fp_SetDetailsPanel()

        If TxtBxAjxListPON.Visible Then
            TxtBxAjxListPON.Focus()
        Else
            TxtPONOAjx.Focus()
        End If

        ' Set the term and the due date associated with vendor

        Dim termId As String = fp_GetTermAssociatedWithVendor()
        ' With a vendor term, the due date is the PO date plus 30 days. Without one, the first
        ' term is selected and the due date is today plus 30 days.
        If termId <> String.Empty Then
            ' Set Term and Due date
            cmbPaymentTerm.SelectedValue = termId
            'Due date= PO date + 30
            txtDueDate.Text = DateAdd(DateInterval.Day, 30, ff_PODate())
        Else
            cmbPaymentTerm.SelectedIndex = 0
            txtDueDate.Text = DateAdd(DateInterval.Day, 30, Today)
        End If


    End Sub

    ''' <summary>
    ''' Looks up TermID only for employee rows with IsSub = -1, and doubles apostrophes in the
    ''' vendor id. The scalar result is returned as String.
    ''' </summary>
    Private Function fp_GetTermAssociatedWithVendor() As String
        Dim termId As String = String.Empty
        termId = "SELECT TermID FROM Employee WHERE EmployeeID='" + Replace(TxtAjxVendor.Text.Trim(), "'", "''") + "' AND IsSub=-1;"

        Return gf_ExecuteQueryScalar(termId, Session("cnGlobal"))
    End Function

    Private Sub fp_SetDetailsPanel()

        ' The detail panel is shown only when a vendor is entered, a ship-to is given or the
        ' ship-to type is Employee, and the previous-PO panel is not shown through its inline
        ' display style.
        If TxtAjxVendor.Text.Trim() <> "" And (txtShipToAjx.Text.Trim() <> "" Or cmbShipTo.SelectedValue = enumDataType.Employee) AndAlso pnlGridPreviousPOs.Style("display") <> "block" Then

            PanelEditPOdetail.Enabled = True
            ' Visible copies Enabled, so one assignment controls both states.
            PanelEditPOdetail.Visible = PanelEditPOdetail.Enabled
            ImgListprojectForPoDet.Visible = True
            ImgListItemForPoDet.Visible = True

        Else

            ImgListprojectForPoDet.Visible = False
            ImgListItemForPoDet.Visible = False
            PanelEditPOdetail.Enabled = False
            PanelEditPOdetail.Visible = PanelEditPOdetail.Enabled

        End If
    End Sub

    ''' <summary>
    ''' Each filter button clears ReturnURL and opens a filter window of one kind. The third
    ''' argument is the textbox that receives the pick.
    ''' </summary>
    Protected Sub FilterAct_Click(sender As Object, e As EventArgs) Handles FilterAct.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Me.Page, "txtItemIDajxForPoDet")
    End Sub

    Protected Sub FilterEmpVen_Click(sender As Object, e As EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "TxtAjxVendor")
    End Sub

    Protected Sub FilterExp_Click(sender As Object, e As EventArgs) Handles FilterExp.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Expense", Me.Page, "txtItemIDajxForPoDet")
    End Sub

    Protected Sub FilterProject_Click(sender As Object, e As EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Me.Page, "txtProjectIDajxForPoDet")
    End Sub

    Protected Sub FilterClient_Click(sender As Object, e As EventArgs) Handles FilterClient.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Client", Me.Page, "txtShipToAjx")
    End Sub

    Protected Sub FilterProjAddrs_Click(sender As Object, e As EventArgs) Handles FilterProjAddrs.Click
        Session("ReturnURL") = ""
        ' The Project filter also serves the ship-to box, so project ids can be picked as ship-to
        ' addresses.
        gp_OpenFilterWindow("Project", Me.Page, "txtShipToAjx")
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_OpenLinkedfile()
    End Sub
    ''' <summary>
    ''' Builds a window.open script for the attachment page using the POID from ViewState and the
    ''' order attachment type. A Nothing id compares equal to "", so no window opens without an id.
    ''' </summary>
    Private Sub fp_OpenLinkedfile()
        Dim lnkFilesID As String = ViewState("guidPOID")
        Dim url As String
        url = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & lnkFilesID
        url &= "&Type=" & FileAttachmentEntryType.Purchase_Order & "'"
        If lnkFilesID <> "" Then
            ' The window features come from Session("FileLinkingWindowsOpenParams") and are
            ' inserted into the script as they stand.
            ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "MyWin", url & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")

        End If
    End Sub


    Protected Sub LinkBtnRI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkBtnRI.Click

        '** Added to allow user to go to received item screen from unapproved PO
        Dim bReceiveUnapprvdPO As Boolean
        Dim strPONumber As String
        strPONumber = If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)
        ' The setting defaults to "0". Receiving is then allowed only when ApprovalStatus in
        ' ViewState is "2".
        bReceiveUnapprvdPO = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")


        If bReceiveUnapprvdPO = False And Me.ViewState("ApprovalStatus") <> "2" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Your settings do not allow you to \n receive items against unapproved " & Session("PurchaseOrder_CustomLabel") & "!.'); </script>")
            Exit Sub
        End If
        If strPONumber <> "" Then

            Dim lsIsInActive As Integer = gf_ExecuteQueryScalar("SELECT IsInActive FROM PurchaseOrder WHERE PONumber='" & Replace(strPONumber, "'", "''") & "'", Session("cnGlobal"))

            ' An inactive order, with IsInActive -1, only gets a tooltip change, with no alert or
            ' redirect.
            If Not ((lsIsInActive = -1)) Then

                ' These Session values let the receive page return to this order. The redirect
                ' also carries the term and the POID from Session.
                Session("PrevPONO_AfterRecieveItems") = strPONumber
                Session("FROM_PO") = True
                Response.Redirect("../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=" & strPONumber & " &ParamchkShowAll=True&TermID=" + cmbPaymentTerm.SelectedValue + "&POID=" + Session("POID").ToString())

            Else
                LinkBtnRI.ToolTip = "Cannot receive items against inactive PurchaseOrders"

            End If

        End If


    End Sub

    Protected Sub lnkSubmit_Click(sender As Object, e As EventArgs) Handles lnkSubmit.Click

        Dim strPONumber As String
        strPONumber = If(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)

        Dim sSql As String  ''For getting the forwarding person's empid
        sSql = ""
        If TxtAjxVendor.Text.Trim() <> "" Then
            ' The current user's SubmitTo employee is stored only when a vendor is entered.
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Session("gs_UserID") & "';", Session("cnGlobal"))
        End If

        If strPONumber <> "" Then


            Dim lsIsInActive As Integer = gf_ExecuteQueryScalar("Select IsInActive from PurchaseOrder where PONumber='" & Replace(strPONumber, "'", "''") & "'", Session("cnGlobal"))
            ' Inactive orders show an alert. Otherwise the redirect passes the header state kept
            ' in ViewState, URL-encoding the name fields and the vendor id.
            If Not ((lsIsInActive = -1)) Then
                Session("FrmSubmitShowtheSubmitedOne") = strPONumber
                Session("FROM_PO") = True
                Response.Redirect("../TimeExpense/SubmitForm.aspx?pPOID=" & ViewState("POID") & "&pPO_ApprovalStatus=" & ViewState("ApprovalStatus") & "&pPO_SubmittedBy=" & Server.UrlEncode(ViewState("SubmittedBy").ToString()) & "&pPO_ApprovedBy=" & Server.UrlEncode(ViewState("ApprovedBy").ToString()) & "&pShipToAdres_ProjCliOrCliCon=" & ViewState("ShipToAdres_ProjCliOrCliCon") & "&pShipToAdressTO=" & ViewState("ShipToAdressTO") & "&pPO_ClientMngr=" & Server.UrlEncode(ViewState("POClientManager").ToString()) & " &pCalledFrmPO=PO&pVendorIDPO=" & Server.UrlEncode(TxtAjxVendor.Text.Trim()) & "&pClientID=" & ViewState("pClientID") & "&pProjectID=" & ViewState("pProjectID") & "")

            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Cannot submit Inactive " & Session("PurchaseOrder_CustomLabel") & "!.'); </script>")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Refreshes the attachment label for the current order. It skips the update when
    ''' gf_IsGuidMalformed returns an empty value.
    ''' </summary>
    Private Sub fp_GetLinkFilesCount()
        Dim lsPOID As String
        lsPOID = gf_IsGuidMalformed(ViewState("guidPOID"))
        If lsPOID <> "" Then
            Dim lnkFilesToolTip As String
            Dim lnkFilesCount As Integer
            Try
                lnkFilesCount = 0
                ' The count is reset to 0 before the call, and the label shows the value it holds
                ' afterward, so three files read "Attachments [3]". The return value becomes the
                ' tooltip.
                lnkFilesToolTip = gf_GetLinkFilesCount(FileAttachmentEntryType.Purchase_Order, lsPOID.Trim, lnkFilesCount)
                lnkAttachFiles.ToolTip = lnkFilesToolTip
                lnkAttachFiles.Text = "Attachments [" & lnkFilesCount & "]"

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Closing the alert re-enables the command, edit and schedule panels and the grid, then runs
    ''' fp_Delete, so the OK click is what performs the delete.
    ''' </summary>
    Protected Sub cmdPnlAlertOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlAlertOk.Click
        PanelAlert.Visible = False
        CommandPanel.Enabled = True
        PanelEditPOdetail.Enabled = True
        pnlSchedule.Enabled = True
        GridPODetail.Enabled = True
        fp_Delete()


    End Sub

End Class
