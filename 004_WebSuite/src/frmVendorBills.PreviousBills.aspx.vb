Imports BQATB = BQTimeLock2015Netx64.TimeBill
Imports BQMGT = BQTimeLock2015Netx64.Management
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Class frmVendorBills
    Inherits BasePage
    Public Sub fp_fillGridPreviousVendorBill(Optional PageNumber As Integer = 0, Optional ByVal pfind As String = "", Optional ByVal pPageSize As Integer = 10)
        Dim dt As DataTable
        Dim dv As DataView
        Dim strR As String
        Dim strSQLQueryString As String
        Try
            ' Builds one grouped query that returns one row per vendor bill. The non-aggregated
            ' bill columns listed here must match the GROUP BY list added further down, so a
            ' column added to one list has to be added to the other.
            strSQLQueryString = "SELECT VendorBill.VendorBillID, VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, " & _
                                     "VendorBill.BillDueDate, " & _
                                     "VendorBill.BillRef, " & _
                                     "VendorBill.LastUpdated, VendorBill.QBLinkID, VendorBill.SBALinkID, " & _
                                     "VendorBill.PTLinkID, VendorBill.MYOBLinkID, VendorBill.HasLinkedFiles, VendorBill.ApprovalStatus, VendorBill.SubmittedBy, VendorBill.ApprovedBy"
            ' The Jet branch uses IIF, SWITCH and CSTR, and the other branch uses CASE and
            ' CONVERT. Both produce the same aliases: BillMemo, Linked, POID and VBAmount. Linked
            ' is 1 when any of the four link IDs is non-null and 0 when all four are null.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQLQueryString &= _
                                     ",MAX(CSTR(IIF(ISNULL(VendorBill.BillMemo),'',VendorBill.BillMemo))) AS BillMemo, " & _
                                     "MAX(SWITCH(Not (VendorBill.QBLinkID Is Null AND VendorBill.ptlinkid Is Null AND  VendorBill.MYOBLinkID Is Null AND VendorBill.SBAlinkID Is Null),1, (VendorBill.QBLinkID Is Null AND VendorBill.ptlinkid Is Null AND  VendorBill.MYOBLinkID Is Null AND VendorBill.SBAlinkID Is Null),0)) AS Linked "
                strSQLQueryString &= _
                                     ",MAX( Cstr(IIF(ISNULL(PD.POID),'',PD.POID)))  AS POID"
                ' VBAmount sums cost rate times hours over the bill's TimeExpense rows, using
                ' aHours for rows whose Datatbl is 'TE' and TEHours otherwise. For example, a 'TE'
                ' row at rate 50 with aHours 2 and another row at rate 50 with TEHours 3 give 100
                ' + 150 = 250.
                strSQLQueryString &= _
                                    ",  SUM( IIF ( Datatbl='TE' ,  TECostRate*aHours ,  TECostRate*TEHours )) AS VBAmount"
            Else
                strSQLQueryString &= _
                                     ",MAX(CONVERT(VARCHAR(8000),VendorBill.BillMemo)) AS BillMemo, " & _
                                     "Linked = MAX(CASE WHEN VendorBill.QBLinkID IS NULL AND VendorBill.ptlinkid Is Null AND  VendorBill.MYOBLinkID Is Null AND VendorBill.SBAlinkID Is Null THEN 0 ELSE 1 END) "
                strSQLQueryString &= _
                                     ",MAX(CONVERT(VARCHAR(MAX),PD.POID)) AS POID"
                strSQLQueryString &= _
                                     ",  SUM( CASE WHEN Datatbl='TE' THEN  TECostRate*aHours ELSE  TECostRate*TEHours END) AS VBAmount"
            End If
            strSQLQueryString &= _
                    ",MAX(PD.PONumber) AS PONumber "

            ' The LEFT JOIN keeps bills that have no TimeExpense rows, so such bills still appear,
            ' with no amount contributions.
            strSQLQueryString &= _
                          " FROM (VendorBill LEFT JOIN TimeExpense ON VendorBill.VendorBillID = TimeExpense.VendorBillID)"

            ' The PD subquery reduces purchase-order receipts to at most one row per bill. The
            ' inner query yields one row per bill and PO pair, and the outer query groups those
            ' rows by bill. A bill received against two different POs therefore has a count of 2,
            ' shows 'Multiple PO Linked' and has a null POID, while a single PO shows its own
            ' number and id.
            strSQLQueryString &= _
                        " LEFT JOIN (SELECT PoTemp.VendorBillID "

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQueryString &= _
                  " ,CASE WHEN Count(*)>1 THEN 'Multiple PO Linked' ELSE MAX(PoTemp.PONumber) END AS PONumber "
                strSQLQueryString &= _
                   " ,CASE WHEN Count(*)>1 THEN NULL ELSE MAX(CONVERT(VARCHAR(MAX),PoTemp.POID))END AS POID "
            Else
                strSQLQueryString &= _
                    " ,IIF ( Count(*)>1 ,'Multiple PO Linked' , MAX(PoTemp.PONumber) ) AS PONumber "
                strSQLQueryString &= _
                    " ,IIF ( Count(PoTemp.POID)>1 ,Null ,  MAX(CSTR(PoTemp.POID)))  AS POID "
            End If

            strSQLQueryString &= _
                             " FROM (SELECT POR.VendorBillID,MAX(PONumber) as PONumber,"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQueryString &= _
                               " MAX(Convert(varchar(max),PO.POID)) AS POID   "
            Else
                strSQLQueryString &= _
                                " MAX(Cstr(PO.POID)) AS POID   "
            End If

            strSQLQueryString &= " FROM (PurchaseOrderReceived POR " & _
                                 " LEFT JOIN PurchaseOrderDetail  POD " & _
                                    " ON  POR.PODetailID=POD.PODetailID" & _
                                 ")" & _
                                    " LEFT JOIN PurchaseOrder  PO " & _
                                    " ON  PO.POID=POD.POID Group By POR.VendorBillID,PO.POID ) PoTemp " & _
                                    " Group By PoTemp.VendorBillID"
            strSQLQueryString &= ") PD ON PD.VendorBillID=VendorBill.VendorBillID "

            ' Bills whose IsSystem is NULL are treated like IsSystem = 0, so only bills flagged as
            ' system bills are excluded.
            Session("PreviousVBs_WHERE") = " WHERE (VendorBill.IsSystem=0 OR VendorBill.IsSystem IS NULL)"
            strSQLQueryString += Session("PreviousVBs_WHERE")

            ' The search text comes from the query string and is merged into the WHERE clause
            ' before GROUP BY is appended, so its conditions filter bill rows rather than groups.
            ' It also switches the page to the previous-bills layout.
            Dim strTemp As String = IIf(Request.QueryString("SearchString") Is Nothing, String.Empty, Request.QueryString("SearchString"))
            If strTemp <> String.Empty Then
                strR = strSQLQueryString
                Dim clsSearchCriteria As New WebSuite.clsSearch.WSSearch(clsSearch.enModule.VendorBill)
                strR = clsSearchCriteria.AddWhereClause(strR, strTemp, True)
                strSQLQueryString = strR
                Call fp_ShowHideControlsForPreviousVBs()
            End If

            strSQLQueryString &= " GROUP BY VendorBill.VendorBillID,VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, " & _
                                     "VendorBill.BillDueDate, " & _
                                     "VendorBill.BillRef, " & _
                                     "VendorBill.LastUpdated, VendorBill.QBLinkID, VendorBill.SBALinkID, " & _
                                     "VendorBill.PTLinkID, VendorBill.MYOBLinkID, VendorBill.HasLinkedFiles, VendorBill.ApprovalStatus, VendorBill.SubmittedBy, VendorBill.ApprovedBy"

            ' Clearing the data source first means a failed query does not leave the grid bound to
            ' the old view.
            gridPreviousVBs.DataSource = Nothing

            dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQLQueryString, True)

            dv = New DataView(dt)
            ' The find text is applied in memory as a DataView RowFilter over the five listed
            ' columns, after the database query has run, so it narrows only the rows already
            ' fetched.
            Dim strFind As String = gf_GetDataViewRowFilterString(dt, (pfind), False, "BillNumber,BillDate,VendorID,BillRef,VBAmount")
            dv.RowFilter = strFind
            ' Sort field and direction come from session values that gridPreviousVBs_SortCommand
            ' maintains, for example "BillDate DESC".
            If (Session("SortPreVBField") <> Nothing) AndAlso (Session("SortPreVBField") <> "") Then
                dv.Sort = Session("SortPreVBField").ToString + " " + Session("SortPreVBOrder")
            End If
            ' The no-results alert is shown only when a find text was given and the filtered view
            ' is empty. The \n sequences stay as literal backslash-n characters inside the VB
            ' string.
            If pfind <> "" Then
                If dv IsNot Nothing Then
                    If dv.Count = 0 Then
                        Dim stStr As String = ""
                        stStr = "Your search did not return any results.\n\nApplication only returns results that contain all of the words in your search text. Make sure you have entered the correct text." & "\nTo display the data without any search criterion, leave the search box blank and click on the Find icon."

                        Alert.Show(stStr, "", False, "", Me.Page.Title)
                    End If
                End If
            End If

            ' PageSize is set before DataBind so paging uses the chosen row count. The requested
            ' page index is assigned after binding.
            gridPreviousVBs.PageSize = pPageSize
            gridPreviousVBs.DataSource = dv
            gridPreviousVBs.DataBind()
            gridPreviousVBs.CurrentPageIndex = PageNumber
            ' Status images can only be set once DataBind has created the grid items.
            Call fp_BindSubmitImages()

        Catch ex As Exception
            ' Any failure while building, running or binding is passed to gp_ExceptionHandler
            ' instead of propagating to the caller.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads each grid row's hidden approval status and sets the row's submit image and tooltip to
    ''' match. Status "2", for example, gives ~/Theme/CustomImages/2.png with tooltip "Approved". A
    ''' row without the hidden field is treated as status "0". Any other value, including an empty
    ''' string, hides the image. Exceptions are swallowed, so a failing row stops the loop without
    ''' any error being shown.
    ''' </summary>
    Private Sub fp_BindSubmitImages()
        Dim dgiItem As DataGridItem = Nothing
        Dim lintIndex As Integer
        Dim imgSubmit As Image
        Dim strApprovalStatus As String = ""
        Dim hstApprovalStatus As New Hashtable

        hstApprovalStatus.Add("0", "Un Submitted")
        hstApprovalStatus.Add("1", "Submitted")
        hstApprovalStatus.Add("2", "Approved")
        hstApprovalStatus.Add("3", "Forwarded")
        hstApprovalStatus.Add("4", "Rejected")

        Try
            For lintIndex = 0 To gridPreviousVBs.Items.Count - 1
                If gridPreviousVBs.Items.Count = lintIndex Then Exit For
                imgSubmit = gridPreviousVBs.Items(lintIndex).FindControl("imgSubmit")
                If IsNothing(CType(gridPreviousVBs.Items(lintIndex).FindControl("HdnApprovalSatusValue"), HiddenField)) Then
                    strApprovalStatus = "0"
                Else
                    strApprovalStatus = CType(gridPreviousVBs.Items(lintIndex).FindControl("HdnApprovalSatusValue"), HiddenField).Value
                End If
                ' Concatenating "" turns a Nothing value into an empty string, so the Select Case
                ' always compares strings.
                Select Case (strApprovalStatus & "")
                    Case "1", "2", "3", "4", "0"

                        If imgSubmit IsNot Nothing Then
                            imgSubmit.ImageUrl = "~/Theme/CustomImages/" & CStr(strApprovalStatus) & ".png"
                            imgSubmit.ToolTip = CStr(hstApprovalStatus.Item(strApprovalStatus))
                        End If
                    Case Else
                        If imgSubmit IsNot Nothing Then
                            CType(gridPreviousVBs.Items(lintIndex).FindControl("imgSubmit"), System.Web.UI.WebControls.Image).Visible = False
                        End If

                End Select
            Next lintIndex
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Switches to the previous-bills tab. In pnlBottom only lnkClose, lnkHelp and ddRows stay
    ''' enabled, lnkViewjournal keeps whatever state it had, and every other WebControl is disabled.
    ''' The grid is then reloaded at its current page with the row count from ddRows.
    ''' </summary>
    Private Sub lnkEPreviousBillsTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEPreviousBillsTab.Click
        Dim obj As Control
        Dim objWebCtrl As WebControl
        fp_ShowHideControlsForPreviousVBs()
        For Each obj In pnlBottom.Controls
            If TypeOf (obj) Is WebControl Then
                objWebCtrl = CType(obj, WebControl)
                If obj.ID.Equals("lnkClose") Or obj.ID.Equals("lnkHelp") Or obj.ID.Equals("ddRows") Then
                    objWebCtrl.Enabled = True
                    lnkClose.ToolTip = "Close"
                    lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Vendor_Bills_-_View_Previous_Bills_Tab.htm',false)")
                ElseIf obj.ID.Equals("lnkViewjournal") Then
                Else
                    objWebCtrl.Enabled = False
                End If
            End If
        Next
        Call fp_fillGridPreviousVendorBill(gridPreviousVBs.CurrentPageIndex, "", CInt(ddRows.SelectedItem.Value))
    End Sub
    ''' <summary>
    ''' Hides the bill detail panels and the items grid with display:none, so they stay in the
    ''' markup but are not shown. It shows the previous-bills grid and the row selector, and records
    ''' the active tab in hdnCurrentTab. lnkNew is removed with Visible instead of a style.
    ''' </summary>
    Private Sub fp_ShowHideControlsForPreviousVBs()
        lnkNew.Visible = False
        hdnCurrentTab.Value = "lnkEPreviousBillsTab"
        pnlVBItemDetails.Style.Add("display", "none")
        LblDetails.Style.Add("display", "none")
        hrDetails.Style.Add("display", "none")
        Panel1.Style.Add("display", "none")
        gridVendorBillsItems.Style.Add("display", "none")
        pnlGridPreviousVBs.Style.Add("display", "block")
        lblRows.Style.Add("display", "inline-block")
        ddRows.Style.Add("display", "inline-block")
    End Sub
    ''' <summary>
    ''' Returns to the general tab. Resetting the counter to 0 makes the next grid selection take
    ''' the first-time path in gridPreviousVBs_SelectedIndexChanged. The New, Import and Submit
    ''' links follow the permission flags stored in session.
    ''' </summary>
    Private Sub lnkViewGeneralTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewGeneralTab.Click
        hdnCurrentTab.Value = "lnkViewGeneralTab"
        ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
        Dim obj As Control
        Dim objWebCtrl As WebControl
        pnlBottom.Enabled = True
        lnkWorkFlow.Enabled = True
        lnkHelp.Enabled = True
        lnkNew.Enabled = CType(Session("giVB_AllowAddNew"), Boolean)
        lnkNew.Visible = CType(Session("giVB_AllowAddNew"), Boolean)
        lnkTD.Enabled = CType(Session("giVB_AllowImport"), Boolean)
        lnkSubmit.Enabled = CType(Session("giVB_AllowSubmit"), Boolean)
        lblRows.Style.Add("display", "none")
        ddRows.Style.Add("display", "none")
        ' With no grid row selected, only Panel1 is shown. Once a bill has been picked, its items
        ' grid is shown as well.
        If gridPreviousVBs.SelectedIndex = -1 Then
            pnlGridPreviousVBs.Style.Add("display", "none")
            Panel1.Style.Add("display", "block")
        Else
            Panel1.Style.Add("display", "block")
            gridVendorBillsItems.Style.Add("display", "block")
            pnlGridPreviousVBs.Style.Add("display", "none")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Vendor_Bills_-_View_Previous_Bills_Tab.htm',false)")
        End If
    End Sub
    Private Sub gridPreviousVBs_Init(sender As Object, e As System.EventArgs) Handles gridPreviousVBs.Init
        ' Runs at Init, before any binding, so the decimal formatter on the sixth column (index 5)
        ' is in place when rows are created.
        Call mdlWebUI.gf_ApplyDecimalFormatterToGridColumn(New Object() {gridPreviousVBs.Columns(5)}, New Object() {"Amount"}, False)
    End Sub
    Private Sub gridPreviousVBs_ItemCreated(sender As Object, e As DataGridItemEventArgs) Handles gridPreviousVBs.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = "Vendor Bill Number"
            e.Item.Cells(3).ToolTip = "Vendor Bill Date"
            e.Item.Cells(4).ToolTip = "Vendor ID"
        End If
    End Sub
    Private Sub gridPreviousVBs_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPreviousVBs.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' Cell 8 holds the PO number and cell 9 holds the POID. Empty cells render as
            ' "&nbsp;", so that entity is stripped before the emptiness test. Only a single linked
            ' PO gets a click handler that opens the purchase order page in the parent frame with
            ' both values in its query string. 'Multiple PO Linked' has no single POID, so it gets
            ' no link.
            If e.Item.Cells(8).Text.Replace("&nbsp;", "").Trim <> "" AndAlso e.Item.Cells(8).Text <> "Multiple PO Linked" Then
                e.Item.Cells(8).Attributes.Add("onclick", "javascript:parent.pageLoadfromTabs('PurchaseOrder/PurchaseOrder.aspx?RedirectedFrom=VendorBill&PONumber=" & e.Item.Cells(8).Text & "&POID=" & e.Item.Cells(9).Text & "','ts_accounting','Purchase Orders','tab_purchaseorder')")
                e.Item.Cells(8).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(8).ToolTip = "Open Purchase Order"
            Else
                ' Removing the attributes clears any handler left on a reused cell, so a row
                ' without a single PO is not clickable.
                e.Item.Cells(8).Attributes.Remove("onclick")
                e.Item.Cells(8).Attributes.Remove("onMouseOver")
                e.Item.Cells(8).ToolTip = ""
            End If
        End If
    End Sub

    Private Sub gridPreviousVBs_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridPreviousVBs.PageIndexChanged
        gridPreviousVBs.CurrentPageIndex = e.NewPageIndex

        ' The grid is rebuilt from the database for the new page, keeping the current row count
        ' and passing an empty find text.
        Call fp_fillGridPreviousVendorBill(e.NewPageIndex, "", CInt(ddRows.SelectedItem.Value))
    End Sub

    Protected Sub gridPreviousVBs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridPreviousVBs.SelectedIndexChanged
        lnkNew.Enabled = CType(Session("giVB_AllowAddNew"), Boolean)
        lnkNew.Visible = CType(Session("giVB_AllowAddNew"), Boolean)
        pnlBottom.Enabled = True
        lnkWorkFlow.Enabled = True
        lnkHelp.Enabled = True
        lblRows.Style.Add("display", "none")
        ddRows.Style.Add("display", "none")
        lnkUpdateVB.Visible = True
        lnkUpdateVB.Enabled = True

        ' ViewState returns Nothing before the first increment, and late-bound Nothing + 1 gives
        ' 1. A page that never visited the general tab therefore also takes the first-time path,
        ' which loads the bill through LnkBtnViewVB_Click. Later selections reload it through
        ' txtBillNo_TextChanged.
        ViewState("CheckPreviousTab_IsClickedFirstTime") = ViewState("CheckPreviousTab_IsClickedFirstTime") + 1
        If ViewState("CheckPreviousTab_IsClickedFirstTime") = 1 Then
            ' The bill number is read from the LnkBillNumber link in the selected row and kept in
            ' ViewState alongside the textbox.
            txtBillNo.Text = CType(gridPreviousVBs.SelectedItem.FindControl("LnkBillNumber"), LinkButton).Text
            ViewState("txtBillNo") = txtBillNo.Text
            LnkBtnViewVB_Click(Nothing, Nothing)
            Panel1.Style.Add("display", "block")
            pnlGridPreviousVBs.Style.Add("display", "none")
        Else
            Panel1.Style.Add("display", "block")
            pnlGridPreviousVBs.Style.Add("display", "none")
            txtBillNo.Text = CType(gridPreviousVBs.SelectedItem.FindControl("LnkBillNumber"), LinkButton).Text
            ViewState("txtBillNo") = txtBillNo.Text
            txtBillNo_TextChanged(Nothing, Nothing)
            lnkNew.Enabled = CType(Session("giVB_AllowAddNew"), Boolean)
        End If
        hdnCurrentTab.Value = "lnkViewGeneralTab"
        fp_SetGraceDays()
    End Sub
    Private Sub gridPORecv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPORecv.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            If e.Item.FindControl("chkSelAll") IsNot Nothing Then
                ' Wires the header checkbox to the client-side selectAllChk function, passing its
                ' own client id, the row checkbox id 'chkSel', the grid name and 2.
                CType(e.Item.FindControl("chkSelAll"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & CType(e.Item.FindControl("chkSelAll"), CheckBox).ClientID & "','chkSel','gridPORecv',2);")
            End If
        End If
    End Sub
    Private Sub grdFrmTE_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdFrmTE.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            If e.Item.FindControl("chkSelAll") IsNot Nothing Then
                CType(e.Item.FindControl("chkSelAll"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & CType(e.Item.FindControl("chkSelAll"), CheckBox).ClientID & "','chkSel','grdFrmTE',2);")
            End If
        End If
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        ' Refresh reuses the lnkTD_Click handler, called with null arguments.
        lnkTD_Click(Nothing, Nothing)
    End Sub

    Private Sub gridPreviousVBs_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridPreviousVBs.SortCommand
        ' Clicking the current sort field toggles between ASC and DESC, and clicking a new field
        ' starts at ASC. Clicking BillDate twice, for example, sorts ascending and then
        ' descending. The values live in session, so fp_fillGridPreviousVendorBill applies them on
        ' every reload.
        If (Session("SortPreVBField") = e.SortExpression) Then
            If (Session("SortPreVBOrder") = "ASC") Then
                Session("SortPreVBOrder") = "DESC"
            Else
                Session("SortPreVBOrder") = "ASC"
            End If
        Else
            Session("SortPreVBField") = e.SortExpression
            Session("SortPreVBOrder") = "ASC"
        End If
        Call fp_fillGridPreviousVendorBill(gridPreviousVBs.CurrentPageIndex, "", CInt(ddRows.SelectedItem.Value))
    End Sub
    Private Sub txtDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged
        Dim dtdue As Date
        ' The due date is recomputed only when the entered date parses. It is the entered date
        ' plus the grace days stored in ViewState, so 15 grace days put the due date 15 days after
        ' the bill date.
        If IsDate(txtDate.Text.Trim) = True Then
            If ViewState("Previous_GraceDays") IsNot Nothing Then
                dtdue = DateAdd(DateInterval.Day, CInt(ViewState("Previous_GraceDays")), CDate(txtDate.Text.Trim))
            End If
            txtDueDate.Text = dtdue.ToShortDateString
        End If
    End Sub
    Private Function ff_IsDuplicateVBNum(ByVal NewVBNumber As String) As Boolean
        Dim lstrQuery As String = ""
        ' Single quotes in the trimmed number are doubled so the value forms a valid SQL string
        ' literal. The comparison is an exact match on BillNumber.
        lstrQuery = "SELECT COUNT(VendorBillID) FROM VendorBill WHERE BillNumber='" & Replace(Trim(NewVBNumber), "'", "''") & "';"
        Try
            ' Any count above zero raises an alert using the custom vendor label from session and
            ' reports a duplicate. If the query throws, the function returns False and the number
            ' is treated as not duplicate.
            Dim lintCount As Integer = gf_ExecuteQueryScalar(lstrQuery, Session("cnGlobal"), "Double")
            If lintCount > 0 Then
                Alert.Show(HttpContext.Current.Session("VNDRCustonLabel") & " Bill Number: " & NewVBNumber.Trim & " already exists in your company file. Please provide a different " & HttpContext.Current.Session("VNDRCustonLabel") & " Bill Number.", "", False, "", Me.Page.Title)
                Return True
            End If
            Return False
        Catch lexp As Exception
            Return False
        End Try
    End Function
    Private Sub fp_GetVBSettings()
        ' Loads this user's saved row-count choice as a dropdown index, passing the current index
        ' along. The key NUMBER_OF_ROWS_VB and the upper-cased user id match what
        ' ddRows_SelectedIndexChanged writes.
        ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_VB", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub

    Private Sub ddVBTerm_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddVBTerm.SelectedIndexChanged
        Dim dtdue As Date
        Dim intgdays As Integer

        Try
            ' Terms are applied only after grace days have been recorded in ViewState. A term with
            ' 0 grace days falls back to 30 days, which is then recorded as the current grace
            ' period.
            If ViewState("Previous_GraceDays") IsNot Nothing Then
                intgdays = gf_GetGraceDays(ddVBTerm.SelectedItem.Value)
                If intgdays = 0 Then
                    txtDueDate.Text = DateAdd(DateInterval.Day, 30, CDate(txtDate.Text.Trim))
                    ViewState("Previous_GraceDays") = 30
                Else
                    ' The due date moves only if its current gap from the bill date still equals
                    ' the previous grace days, so a manually edited due date is kept. With
                    ' previous grace 30, a due date 30 days out and a new term of 45, the due date
                    ' becomes bill date + 45 and 45 is stored. A due date 40 days out is left
                    ' unchanged. Parse errors are swallowed and leave both fields as they were.
                    If DateDiff(DateInterval.Day, CDate(txtDate.Text.Trim), CDate(txtDueDate.Text)) = ViewState("Previous_GraceDays") Then
                        dtdue = DateAdd(DateInterval.Day, intgdays, CDate(txtDate.Text.Trim))
                        txtDueDate.Text = dtdue
                        ViewState("Previous_GraceDays") = intgdays
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ddRows_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRows.SelectedIndexChanged
        ' The chosen index is saved per user before reloading. Resetting to page 0 keeps the page
        ' index in range when pages get larger: 50 rows viewed on page 5 of a 10-row layout make a
        ' single page at 50 rows.
        Call gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_VB", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        gridPreviousVBs.CurrentPageIndex = 0
        Call fp_fillGridPreviousVendorBill(gridPreviousVBs.CurrentPageIndex, "", CInt(ddRows.SelectedItem.Value))
    End Sub

End Class
