Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQAPP.BQSupport
Imports BQAPP.BQCalendar
Imports System.Web.Mail

Partial Public Class frmVendorBills
    Inherits BasePage

    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport("Accounting\VendorBills.rpt")
    End Sub
    Protected Sub fp_ClearLineItem()
        txtProj.Text = ""
        txtActivity.Text = ""
        TxtDescription.Text = ""
        txtUnits.Text = "1"
        txtrate.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""
        txtClassification.Text = ""
        chkdServiceOrExp.Checked = False
        chkXtra.Checked = False
        chkBillable.Checked = False
    End Sub

    ''' <summary>
    ''' Runs whenever the vendor changes, and is also re-run by the popup buttons below. It checks
    ''' in turn for received PO items that have no bill, then for approved unbilled time and expense
    ''' entries, and shows at most one prompt panel per pass. After that it always refills the list
    ''' and defaults the bill's term, due date and payables account for the vendor.
    ''' </summary>
    Protected Sub txtVendorID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVendorID.TextChanged
        ' The approval status is cleared on every vendor change, before the permission check, so
        ' even a user who cannot add still gets the reset.
        Session("ApprovalStatusVB") = ""
        If Session("giVB_AllowAddNew") = False Then Exit Sub
        Dim blnItemReceivedWithoutBill As Boolean
        Dim unbilledTE As Boolean
        ' When this check fails, the function returns False, because the Catch does not return a
        ' value and the Boolean default applies.
        blnItemReceivedWithoutBill = fp_ItemReceivedWithoutBill(txtVendorID.Text)

        If blnItemReceivedWithoutBill = True Then
            ' hdnCancel is 0 until one of the popup handlers sets it to 1 and calls this method
            ' again. That keeps the received-items prompt from reopening on the re-run.
            If hdnCancel.Value = 0 Then
                Panel3.Style.Add("top", "170px")
                Panel3.Style.Add("left", "246px")
                Panel3.Visible = True
                Panel1.Enabled = False
                pnlVBItemDetails.Enabled = False
                pnlBottom.Enabled = False
                PnlUnbilledTes.Visible = False
            Else
                ' The prompt is suppressed here, and the flag stays 1 so later passes skip it as
                ' well.
                hdnCancel.Value = 1
            End If
        Else
            txtBillNo.Focus()
        End If

        Dim i As String
        ' The unbilled time and expense check runs only when the received-items prompt is hidden,
        ' so the two popups never open together.
        If Panel3.Visible = False Then
            unbilledTE = ff_unbilledTE(txtVendorID.Text)
            If unbilledTE = True Then
                i = ""
                ' The message is assembled from three session custom labels, so the wording
                ' follows whatever names are configured for time entries, expense logs and
                ' vendors.
                i = "There are approved and unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel") & " Entries for this " & Session("VNDRCustonLabel") & "."
                i &= " Would you like to review and include them?"
                LblMsgUnbilledTendEl.Text = i
                ' hdnCancel2 plays the same role for this popup that hdnCancel plays for Panel3: a
                ' value of 0 shows it, and any other value only records that it was skipped.
                If hdnCancel2.Value = 0 Then
                    PnlUnbilledTes.Style.Add("top", "170px")
                    PnlUnbilledTes.Style.Add("left", "270px")
                    PnlUnbilledTes.Visible = True
                    Panel1.Enabled = False
                    ' A hidden item grid means the detail section was never shown, so it is made
                    ' visible behind the disabled popup.
                    If gridVendorBillsItems.Style("display") = "none" Then
                        pnlVBItemDetails.Style.Add("display", "block")
                    End If
                    pnlVBItemDetails.Enabled = False
                    pnlBottom.Enabled = False
                    Panel3.Visible = False
                Else
                    hdnCancel2.Value = 1
                End If
            Else
                txtBillNo.Focus()
            End If
        End If

        ' With no prompt open, the line-item detail area and its header are revealed if the grid
        ' is still hidden.
        If Panel3.Visible = False And PnlUnbilledTes.Visible = False Then
            If gridVendorBillsItems.Style("display") = "none" Then
                pnlVBItemDetails.Style.Add("display", "block")
                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")
            End If
        End If

        fp_FillList()

        txtProj.Text = ""

        '***************
        'Auto-populate Terms and Accounts Payable associated with the vendor
        '***************
        Dim setShow As String = fp_GetTermAssociatedWithVendor()

        ' An empty result means the vendor has no stored term.
        If setShow <> String.Empty Then
            ddVBTerm.SelectedValue = setShow
            ' The due date is the bill date plus the term's grace days. For example, a term with
            ' 10 grace days gives a date ten days after txtDate. CDate throws if txtDate does not
            ' hold a date.
            txtDueDate.Text = DateAdd(DateInterval.Day, gf_GetGraceDays(setShow), CDate(txtDate.Text))
        Else
            ddVBTerm.SelectedIndex = 0
            ' Without a term, the due date is 30 days from today, not from the bill date, and the
            ' first term in the list is selected.
            txtDueDate.Text = DateAdd(DateInterval.Day, 30, Today)
        End If
        fp_SetGraceDays()

        'Get the account payable assocaited with a particular vendor.
        Dim setDefault As String = mdlGProc.gf_GetAccountsPayableAssociatedWithVendor(txtVendorID.Text)
        ' This follows the same fallback pattern as the term: the vendor's stored payables account
        ' if there is one, otherwise the first entry in the list.
        If setDefault <> String.Empty Then
            ddAcctPayable.SelectedValue = setDefault
        Else
            ddAcctPayable.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Reads the term directly from txtVendorID rather than from a parameter. Single quotes are
    ''' doubled so the ID stays inside the SQL literal.
    ''' </summary>
    Private Function fp_GetTermAssociatedWithVendor() As String

        Dim strSQL As String = String.Empty
        ' Only an Employee row whose IsSub is -1 can match. A vendor with no such row yields an
        ' empty result, which the caller treats as no term.
        strSQL = "SELECT TermID FROM Employee WHERE EmployeeID='" & Replace(txtVendorID.Text.Trim(), "'", "''") & "' AND IsSub=-1;"

        Return gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))


    End Function

    ''' <summary>
    ''' Returns True when the vendor has at least one posted time entry or expense log that is not
    ''' on any vendor bill and is not locked. It first resets locked entries so they are counted
    ''' again.
    ''' </summary>
    Private Function ff_unbilledTE(ByVal _vendorID As String) As Boolean
        'check if there are time entries or expense logs assigned to the vendor Bill
        '*********************
        ' When TE/EL is removed from unpaid Bill becomes Lock ,need also considerin in query
        '*********************
        Try

            Dim Cnt As Int32
            Dim strSQL As String
            strSQL = ""
            'Update the Te and EL status -- will help in removing unwanted TE and EL
            strSQL = "UPDATE TimeEntry SET TEBillStatus = 'N' WHERE "
            strSQL &= "TimeEntry.EmployeeID='" & Replace(txtVendorID.Text, "'", "''") & "' AND (TimeEntry.TEBillStatus='L') "
            strSQL &= "AND TimeEntry.TEPosted<>0 AND TimeEntry.VendorBillID IS NULL"
            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

            ' This is the same reset for expense logs. It runs before the count, so the reset rows
            ' are included in it.
            strSQL = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE "
            strSQL &= "ExpenseLog.EmployeeID ='" & Replace(txtVendorID.Text, "'", "''") & "' "
            strSQL &= " AND (ExpenseLog.ELBilled='L')"
            strSQL &= " AND ExpenseLog.ELPosted<>0 "
            strSQL &= " AND ExpenseLog.VendorBillID is null ;"

            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

            'if there are any TE and EL that were unassesed(Removed from Unpaid Vendor Bills) take THEM into calculation in Left Pane
            ' also add Billed As READY (N,NULL,'') is already available with unassesed TE and EL so don't take VENDOR BILL ID into WHere Condition in This Check
            strSQL = "SELECT COUNT(*) FROM  (SELECT ExpenseLog.ELID as gID "
            strSQL &= "FROM ExpenseLog "
            strSQL &= "WHERE ExpenseLog.EmployeeID ='" & Replace(_vendorID, "'", "''") & "' AND (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            strSQL &= "UNION ALL "
            strSQL &= "SELECT TimeEntry.TEID as gID FROM  "
            strSQL &= "TimeEntry "
            strSQL &= "WHERE TimeEntry.EmployeeID ='" & Replace(_vendorID, "'", "''") & "' AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null)  as temp"

            ' The scalar is fetched as a Double and narrowed into the Int32 count.
            Cnt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If Cnt = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the vendor has at least one purchase order with received units that no
    ''' vendor bill has claimed. Any exception is handled and the function returns False.
    ''' </summary>
    Private Function fp_ItemReceivedWithoutBill(ByVal _vendorID As String) As Boolean
        'Check Items received without Bill - Needed for PO Receiving
        Dim Cnt As Int32
        Dim strSQL As String
        Try
            strSQL = ""
            ' Receipts are summed per PO detail and bill, and only groups with no bill and a
            ' nonzero sum count. Receipts of 5 and 3 units give 8 and qualify, while +2 and -2
            ' give 0 and do not.
            strSQL = "SELECT Count(*) FROM PurchaseOrder WHERE  PurchaseOrder.POID in (Select PurchaseOrderDetail.POID from PurchaseOrderDetail LEFT JOIN  " & _
            " (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID,VendorBillID  FROM PurchaseOrderReceived GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable" & _
            " ON   PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  WHERE ( (myPurchaseOrderReceivedTable.RecievedUnits<>0)  AND (myPurchaseOrderReceivedTable.VendorBillID  is null))) and PurchaseOrder.VendorID='" & Replace(_vendorID, "'", "''") & "';"

            Cnt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If Cnt = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Builds bill lines from the selected purchase orders, with one row per PO detail holding its
    ''' total unbilled received units. It then makes sure the bill header exists, adds the lines,
    ''' and refreshes the item grid.
    ''' </summary>
    Private Sub fp_fillItemReceivedWithoutBill(ByVal POIDsSelected As String)

        Try
            Dim VendorBillID As String, VendorBillguid As String
            VendorBillguid = ""
            Dim strSQL As String
            strSQL = ""
            ' POIDsSelected is placed verbatim inside IN (...), so it must already be a
            ' comma-separated list of ID literals the backend accepts. The constant columns give
            ' each row the shape that fp_AddtoTable reads.
            strSQL = "SELECT [PurchaseOrderDetail].[PODetailID],'NULL' AS gID, [PurchaseOrderDetail].[ItemID] AS ItemID, [PurchaseOrderDetail].[ProjectID], [PurchaseOrderDetail].[Description], [PurchaseOrderDetail].[Rate] AS cost, '' AS dDate, myPurchaseOrderReceivedTable.RecievedUnits AS Units, '0' AS BillNumber, 'NULL' AS VendorBillID, '' AS bMemo ,'' as IsService,0 AS Xtra, ItemType as Type, 1 as ApprovalStatus,'' as BillStatus,'' as ApprovedBy, '' as approved,'' as EmployeeID" & _
                " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID, VendorBillID FROM PurchaseOrderReceived where PurchaseOrderReceived.VendorBillID is NULL GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable" & _
                " ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID where PurchaseOrderDetail.POID in (" & POIDsSelected & ") AND RecievedUnits <> 0 "

            Dim rsTwo As DataTable = gf_GetDataTable(Session("cnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)

            Dim AmountStr As String
            AmountStr = "Units*Cost"
            ' Amount is an expression column computed from each row. For example, Units 4 at Cost
            ' 12.5 gives 50.
            Dim tempColumn As New DataColumn("Amount", System.Type.GetType("System.Double"), AmountStr)

            rsTwo.Columns.Add(tempColumn)

            ' The header step must run before the lines are added, because each line update reads
            ' VendorBillGuidID_AsString from ViewState. A closed bill stops the method before any
            ' line is added.
            fp_GetVendorBillIDJetSql("")
            Me.fp_AddinVendorBillTable(False)
            If blnIsClosed = True Then Exit Sub
            ' The False flag makes fp_AddtoTable mark receipts by column 0, which in this query is
            ' PODetailID.
            fp_AddtoTable(rsTwo, False)

            txtVendorID.Enabled = False
            ' Once lines are attached, the vendor box and its picker are locked so the bill cannot
            ' switch vendors.
            imgListVendorID.Attributes.Add("onclick", "javascript:return false;")

            VendorBillID = Me.ViewState("VendorBillGuidID_AsString")
            fp_fillGridVendorBillItems(VendorBillID, 0)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' For each row, fills the line-item controls and memo, then calls the expense or time-entry
    ''' add routine. Afterwards it tags the matching PurchaseOrderReceived rows with the current
    ''' bill. Type 0 rows become expense lines, type 1 rows become time entries, and rows of any
    ''' other type are skipped.
    ''' </summary>
    Private Sub fp_AddtoTable(ByVal dt As DataTable, Optional ByVal IsDetailLevel As Boolean = False)
        Dim ItemType As Integer
        Dim count As Integer

        Dim POreceiveGUID As String = ""
        For count = 0 To (dt.Rows.Count - 1)
            ' Type drives the branch. It comes from ItemType, which is 0 for expense items and 1
            ' for activity items in the detail query's UNION.
            ItemType = dt.Rows(count).Item("Type")
            If ItemType = 0 Then
                txtActivity.Text = (dt.Rows(count).Item("ItemID"))
                TxtDescription.Text = dt.Rows(count).Item("Description")
                txtrate.Text = dt.Rows(count).Item("cost")
                txtMarkUp.Text = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", txtActivity.Text)
                ' A null unit count is written back into the row as 0, so the text box and the
                ' Amount column both show zero.
                If dt.Rows(count).Item("Units") Is DBNull.Value Then dt.Rows(count).Item("Units") = 0
                txtUnits.Text = (dt.Rows(count).Item("Units"))
                txtProj.Text = (dt.Rows(count).Item("ProjectID"))

                Dim ExpenseContract As String
                Dim strContractSql As String

                ' If the project includes expenses in its contract ("-1"), the line is never
                ' marked extra. Otherwise, extra follows the expense's billable status for that
                ' project.
                strContractSql = "SELECT ExpPartofContract FROM PROJECT WHERE PROJECTID='" & Replace(txtProj.Text, "'", "''") & "'"
                ExpenseContract = gf_ExecuteQueryScalar(strContractSql, Session("CnGlobal"))

                If ExpenseContract = "-1" Then
                    chkXtra.Checked = False
                ElseIf fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text) Then
                    chkXtra.Checked = True
                Else
                    chkXtra.Checked = False
                End If

                ' Billable is evaluated separately from extra, so a contract project can give a
                ' billable line that is not extra.
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)


                ' The memo is loaded into txtNewMemo before the add call, so each line carries its
                ' own PO detail memo.
                fp_getPOLineItemMemo(dt.Rows(count).Item("PODetailID").ToString)
                fp_AddNew2EL(False)


                Dim strSQL As String = ""
                Dim POreceive As String
                Try
                    Dim VBID As String = gf_GetBackendCompatibleGuidString(Me.ViewState("VendorBillGuidID_AsString"))
                    ' At detail level, exactly one receipt is tagged by POReceiveID. Otherwise,
                    ' column 0 (PODetailID) tags every still-unbilled receipt of that PO detail.
                    If IsDetailLevel = True Then
                        POreceive = dt.Rows(count).Item("POReceiveID").ToString
                        POreceiveGUID = gf_GetBackendCompatibleGuidString(POreceive)
                        ' The "VendorBillID is NULL" condition leaves receipts already on another
                        ' bill untouched, so a repeat run does not move them.
                        strSQL = "UPDATE PurchaseOrderReceived SET VendorBillID=" & VBID & " WHERE POReceiveID=" & POreceiveGUID & " AND VendorBillID is NULL"
                        gf_ExecuteQuery(Session("CnGlobal"), strSQL)
                    Else
                        POreceive = dt.Rows(count).Item(0).ToString
                        POreceiveGUID = gf_GetBackendCompatibleGuidString(POreceive)
                        strSQL = "UPDATE PurchaseOrderReceived SET VendorBillID=" & VBID & " WHERE PODetailID=" & POreceiveGUID & " AND VendorBillID is NULL"
                        gf_ExecuteQuery(Session("CnGlobal"), strSQL)
                    End If
                Catch ex As Exception
                    ' A failed tag is handled inside the loop, so the remaining rows are still
                    ' processed.
                    gp_ExceptionHandler(ex, False, "")
                Finally
                End Try

            ElseIf ItemType = 1 Then
                ' This is the time-entry branch. Extra is always cleared, and billable comes from
                ' the activity rather than the expense.
                txtActivity.Text = (dt.Rows(count).Item("ItemID"))
                TxtDescription.Text = dt.Rows(count).Item("Description")
                txtrate.Text = dt.Rows(count).Item("cost")
                If dt.Rows(count).Item("Units") Is DBNull.Value Then dt.Rows(count).Item("Units") = 0
                txtUnits.Text = (dt.Rows(count).Item("Units"))
                txtProj.Text = (dt.Rows(count).Item("ProjectID"))
                chkXtra.Checked = False
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Activity", txtProj.Text)

                fp_getPOLineItemMemo(dt.Rows(count).Item("PODetailID").ToString)
                fp_AddNew2TE(False)
                Dim strSQL As String = ""
                Dim POreceive As String
                Try
                    Dim VBID As String = gf_GetBackendCompatibleGuidString(Me.ViewState("VendorBillGuidID_AsString"))
                    If IsDetailLevel = True Then
                        POreceive = dt.Rows(count).Item("POReceiveID").ToString
                        POreceiveGUID = gf_GetBackendCompatibleGuidString(POreceive)
                        strSQL = "UPDATE PurchaseOrderReceived SET VendorBillID=" & VBID & " WHERE POReceiveID=" & POreceiveGUID & " AND VendorBillID is  NULL"
                        gf_ExecuteQuery(Session("CnGlobal"), strSQL)
                    Else
                        POreceive = dt.Rows(count).Item(0).ToString
                        POreceiveGUID = gf_GetBackendCompatibleGuidString(POreceive)
                        strSQL = "UPDATE PurchaseOrderReceived SET VendorBillID=" & VBID & " WHERE PODetailID=" & POreceiveGUID & " AND VendorBillID is  NULL"
                        gf_ExecuteQuery(Session("CnGlobal"), strSQL)
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                Finally
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' The receipt-level version of fp_fillItemReceivedWithoutBill. Each selected receipt becomes
    ''' one line, and the new bill is posted to the payables tables when ViewState holds NewVBID.
    ''' </summary>
    Private Sub fp_fillDetailsItemReceivedWithoutBill(ByVal PODetailIDsSelected As String, Optional ByVal isDetailLevel As Boolean = False)
        Try
            Dim VendorBillID As String
            Dim strSQL As String
            strSQL = ""

            ' PODetailIDsSelected is matched against POReceiveID, so it must hold receipt IDs.
            ' Activity rows (ItemType 1) join Activity and expense rows (ItemType 0) join Expense
            ' to pick up the billable flag. An ItemID missing from its table drops that receipt.
            strSQL = "SELECT PurchaseOrderDetail.PODetailID, 'NULL' AS gID, PurchaseOrderDetail.ItemID AS ItemID, " & _
                "PurchaseOrderDetail.ProjectID, PurchaseOrderDetail.Description, PurchaseOrderDetail.Rate AS cost, '' AS dDate, " & _
                "myPurchaseOrderReceivedTable.ReceivedUnits AS Units, '0' AS BillNumber, 'NULL' AS VendorBillID, PODMemo AS bMemo, " & _
                "0 AS Xtra, PurchaseOrderDetail.ItemType AS Type, 0 AS ApprovalStatus, '' AS BillStatus, '' AS ApprovedBy, " & _
                "'' AS approved, '' AS EmployeeID, Activity.ActivityBillable as Billable, '' AS Classification, 0 AS Markup, " & _
                "IncomeAccountID, ExpenseAccountID, myPurchaseOrderReceivedTable.POReceiveID,ClassID " & _
                "FROM (PurchaseOrderDetail LEFT JOIN " & _
                "(SELECT UnitsReceived as ReceivedUnits, PODetailID, VendorBillID, POReceiveID " & _
                "FROM PurchaseOrderReceived " & _
                "where PurchaseOrderReceived.VendorBillID is NULL " & _
                ")  AS myPurchaseOrderReceivedTable " & _
                "ON PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID) " & _
                "INNER JOIN Activity ON PurchaseOrderDetail.ItemID = Activity.ActivityID " & _
                "WHERE myPurchaseOrderReceivedTable.POReceiveID in (" & PODetailIDsSelected & ") " & _
                "AND ReceivedUnits <> 0 AND ItemType = 1 " & _
                "UNION ALL " & _
                "SELECT PurchaseOrderDetail.PODetailID, 'NULL' AS gID, PurchaseOrderDetail.ItemID AS ItemID, " & _
                "PurchaseOrderDetail.ProjectID, PurchaseOrderDetail.Description, PurchaseOrderDetail.Rate AS cost, " & _
                "'' AS dDate, myPurchaseOrderReceivedTable.ReceivedUnits AS Units, '0' AS BillNumber, 'NULL' AS VendorBillID, " & _
                "PODMemo AS bMemo, 0 AS Xtra, PurchaseOrderDetail.ItemType AS Type, 0 AS ApprovalStatus, '' AS BillStatus, " & _
                "'' AS ApprovedBy, '' AS approved, '' AS EmployeeID, Expense.ExpBillable as Billable, '' AS Classification, " & _
                "0 As Markup, IncomeAccountID, ExpenseAccountID, myPurchaseOrderReceivedTable.POReceiveID,ClassID " & _
                "FROM (PurchaseOrderDetail LEFT JOIN " & _
                "(SELECT UnitsReceived as ReceivedUnits, PODetailID, VendorBillID, POReceiveID " & _
                "FROM PurchaseOrderReceived where PurchaseOrderReceived.VendorBillID is NULL " & _
                ")  AS myPurchaseOrderReceivedTable " & _
                "ON PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID) " & _
                "INNER JOIN Expense ON PurchaseOrderDetail.ItemID = Expense.ExpID " & _
                "WHERE myPurchaseOrderReceivedTable.POReceiveID in (" & PODetailIDsSelected & ") " & _
                "AND ReceivedUnits <> 0 AND ItemType = 0 "

            Dim rsTwo As DataTable = gf_GetDataTable(Session("cnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)
            Dim AmountStr As String = String.Empty
            AmountStr = "Units*Cost"
            ' This adds the same Units*Cost expression column as the summary path, for example 3
            ' units at 20 giving 60.
            Dim tempColumn As New DataColumn("Amount", System.Type.GetType("System.Double"), AmountStr)
            rsTwo.Columns.Add(tempColumn)
            fp_GetVendorBillIDJetSql("")
            Me.fp_AddinVendorBillTable(False)
            If blnIsClosed = True Then
                Exit Sub
            End If
            ' The caller chooses the level. Left at False, tagging falls back to PODetailID and
            ' can claim the detail's other unbilled receipts as well.
            fp_AddtoTable(rsTwo, isDetailLevel)
            ' NewVBID is checked for Nothing, so the payables posting runs only when ViewState
            ' holds that value.
            If Not Me.ViewState("NewVBID") Is Nothing Then
                gp_InsertVBIntoAPTables(Me.ViewState("NewVBID"), PayeeType.VENDOR)
            End If
            txtVendorID.Enabled = False
            imgListVendorID.Attributes.Add("onclick", "javascript:return false;")
            VendorBillID = Me.ViewState("VendorBillGuidID_AsString")
            fp_fillGridVendorBillItems(VendorBillID, 0)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a PO detail's memo into txtNewMemo, converted by CRTF2Text. The memo box is left empty
    ''' when the detail has no memo.
    ''' </summary>
    Private Sub fp_getPOLineItemMemo(ByVal pPODetailId As String)
        Dim sqlstr As String = String.Empty
        Dim compStr As String = String.Empty
        Dim pomemo As String = String.Empty
        Try
            ' JET needs the {guid {...}} literal form, while other providers take the braced ID as
            ' a quoted string.
            If Session("gs_DataProvider") = "JET" Then
                compStr = " {guid {" & pPODetailId & "}}"
            Else
                compStr = "'{" & pPODetailId & "}'"
            End If

            ' The memo box is cleared before the lookup so a row without a memo does not keep the
            ' previous row's text.
            txtNewMemo.Text = ""
            pomemo = gf_ExecuteQueryScalar("select podmemo from purchaseorderdetail where PODetailID=" & compStr & "", Session("CnGlobal"))

            ' Appending "" turns a Nothing result into an empty string before the comparison.
            If (pomemo & "") <> "" Then

                txtNewMemo.Text = mdlGProc.CRTF2Text(pomemo)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Accepting the received-items prompt swaps it for the PO details panel. The rest of the form
    ''' stays disabled while the vendor's unbilled receipts are listed.
    ''' </summary>
    Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPnlOk.Click
        pnlPODetails.Style.Add("top", "130px")
        pnlPODetails.Style.Add("left", "105px")
        Panel3.Visible = False
        pnlPODetails.Visible = True
        Panel1.Enabled = False
        pnlVBItemDetails.Enabled = False
        pnlBottom.Enabled = False
        ' The vendor ID is passed as the filter value for the received-items lists.
        fp_displayReceivedItems(txtVendorID.Text)
        ' Setting the flag before re-running the vendor handler keeps Panel3 closed. The handler
        ' can still raise the unbilled time and expense prompt.
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Binds one of two grids for the vendor in POIDsSelected. One lists purchase orders with
    ''' unbilled receipts, the other lists each unbilled receipt, and the hidden grid is the one not
    ''' bound.
    ''' </summary>
    Private Sub fp_displayReceivedItems(ByVal POIDsSelected As String)
        Dim strSQL As String = ""
        Dim rs As DataTable
        ' When unchecked, the PO-level list uses the same grouped receipt test as
        ' fp_ItemReceivedWithoutBill, so the two agree on which orders qualify.
        If chkShowItemLevelDetails.Checked = False Then
            strSQL = "SELECT [PurchaseOrder].[POID],[PurchaseOrder].[PODate], " & _
                " [PurchaseOrder].[PONumber], [PurchaseOrder].[ClientID],[PurchaseOrder].[DueDate]" & _
                " FROM PurchaseOrder WHERE  PurchaseOrder.POID IN " & _
                "(SELECT PurchaseOrderDetail.POID " & _
                " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) " & _
                " AS RecievedUnits, PODetailID,VendorBillID  FROM" & _
                " PurchaseOrderReceived  GROUP BY PODetailID,VendorBillID) AS" & _
                " myPurchaseOrderReceivedTable  ON  " & _
                " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID " & _
                " WHERE ( (myPurchaseOrderReceivedTable.RecievedUnits<>0) " & _
                " AND  (myPurchaseOrderReceivedTable.VendorBillID IS NULL))) " & _
                "AND  PurchaseOrder.VendorID='" & Replace(POIDsSelected, "'", "''") & "';"
            rs = gf_GetDataTable(Session("cnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)
            gridPORecv.DataSource = rs
            gridPORecv.DataBind()
            gridPORecv.Visible = True
            gridPORecvItemDetails.Visible = False

        Else
            ' The item-level list reads individual receipts with no bill and nonzero units. The
            ' receipt date is shown in the PODate column.
            strSQL = "SELECT POD.POID,  POR.DateReceived as PODate, Po.PONumber, "
            strSQL &= "POR.UnitsReceived as Units, POD.ItemID, POD.Description, "
            ' Amount is computed in SQL as units received times rate, for example 3 × 20 = 60.
            strSQL &= "POD.Rate, POR.UnitsReceived*POD.Rate as Amount, POD.ProjectID, POD.ClientID, POR.POReceiveID,PO.[DueDate],POR.POReceiveRef "
            strSQL &= "FROM (PurchaseOrderReceived POR INNER JOIN PurchaseOrderDetail POD "
            strSQL &= "ON POR.PODetailID = POD.PODetailID) "
            strSQL &= "INNER JOIN PurchaseOrder PO "
            strSQL &= "ON pOD.POID = PO.POID "
            strSQL &= "WHERE POR.UnitsReceived <> 0 "
            strSQL &= "AND POR.VendorBillID IS NULL "
            strSQL &= "AND PO.VendorID='" & Replace(POIDsSelected, "'", "''") & "';"

            rs = gf_GetDataTable(Session("cnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)
            gridPORecvItemDetails.DataSource = rs
            gridPORecvItemDetails.DataBind()
            gridPORecv.Visible = False
            gridPORecvItemDetails.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Declining the received-items prompt re-enables the form and marks the prompt as cancelled.
    ''' The vendor handler then re-runs for the remaining checks and defaults.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        ' The flag must be set before the re-run, or the handler would show Panel3 again.
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
        txtVendorID.Focus()
    End Sub

    ''' <summary>
    ''' Closing the PO details panel restores and re-enables every section. It then re-runs the
    ''' vendor handler with the prompt suppressed.
    ''' </summary>
    Protected Sub lnkPORecvClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPORecvClose.Click
        pnlVBItemDetails.Visible = True
        Panel1.Visible = True
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Creates the bill from the received items.
    ''' </summary>
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        fp_CreateVBForReceivedItems()
    End Sub
End Class
