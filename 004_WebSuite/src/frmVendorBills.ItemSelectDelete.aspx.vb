' Drives the line-item grid of the vendor bill page: row binding, paging, copying a selected row
' into the edit form, and deleting either one line item or the whole bill. Selecting a row stores
' its entry GUID and bill GUID in Session("ls_GridGuid") and Session("ls_GridVBGuid"), and
' fp_DeleteLineItem later reads them, so a row must be selected before its delete runs. The bill's
' own GUID is kept in ViewState("VendorBillGuidID_AsString"), which paging, refilling and
' fp_DeleteBill all use. Deletes are built as SQL text in two literal styles chosen by
' Session("gs_DataProvider"), and the Session("giVB_Allow...") flags gate each action.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports WebChart
Imports System.Web.UI.DataVisualization.Charting

Imports System.IO
Imports System.Data
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System
Imports System.Security

Imports BQTimeLock2015Netx64
Imports Microsoft.Exchange.WebServices
Imports Microsoft.Exchange.WebServices.Data

Partial Public Class frmVendorBills
    Inherits BasePage


    ''' <summary>
    ''' Only rows with a DataItem are touched, so the header and footer are skipped. When deletes
    ''' are allowed and column 19 holds "P" or "L", the btnDel2 onclick is replaced by a script that
    ''' shows an alert and returns false, so that row's delete link never posts back. Removing the
    ''' attribute before adding it leaves a single onclick handler on the link.
    ''' </summary>
    Private Sub gridVendorBillsItems_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridVendorBillsItems.ItemDataBound
        If Not e.Item.DataItem Is Nothing Then
            If (Session("giVB_AllowDelete") = True) AndAlso (e.Item.Cells(19).Text <> "" AndAlso (e.Item.Cells(19).Text = "P" _
             Or e.Item.Cells(19).Text = "L")) Then
                CType(e.Item.FindControl("btnDel2"), LinkButton).Attributes.Remove("onclick")
                CType(e.Item.FindControl("btnDel2"), LinkButton).Attributes.Remove("onclick")
                CType(e.Item.FindControl("btnDel2"), LinkButton).Attributes.Add("onclick", "Javascipt: BRINOMEXShowModalAlert('" & Page.Title & "','Some of the entries have already been billed and will not be deleted.');return false;")
            End If
        End If
    End Sub


    ''' <summary>
    ''' The new page index is stored before the refill because fp_fillGridVendorBillItems is handed
    ''' CurrentPageIndex. The bill GUID from ViewState picks which bill's items are reloaded.
    ''' </summary>
    Protected Sub gridVendorBillsItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridVendorBillsItems.PageIndexChanged
        gridVendorBillsItems.CurrentPageIndex = e.NewPageIndex
        Dim Vbguid As String = ViewState("VendorBillGuidID_AsString")
        fp_fillGridVendorBillItems(Vbguid, gridVendorBillsItems.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Copies the selected row into the edit controls by fixed cell index, sets the
    ''' permission-driven state of the links, and applies the pending ViewState("action") (Delete or
    ''' Select). The cell numbers must match the grid's column order.
    ''' </summary>
    Protected Sub gridVendorBillsItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridVendorBillsItems.SelectedIndexChanged
        lnkUpdateVB.Visible = False
        lnkUpdateVB.Enabled = False
        txtBillNo.Enabled = True
        txtProj.Text = gridVendorBillsItems.SelectedItem.Cells(3).Text
        txtActivity.Text = gridVendorBillsItems.SelectedItem.Cells(4).Text
        Dim bool_SecuritySettingClass As Integer
        Dim Approval_status As String = ""
        ' A service row gets a markup of 0, and both markup and purchase tax are made read-only.
        ' The form's service checkbox mirrors the row, and fp_DeleteLineItem later uses it to
        ' choose TimeEntry or ExpenseLog.
        If CType(gridVendorBillsItems.SelectedItem.FindControl("chkService"), CheckBox).Checked = True Then
            txtMarkUp.Text = 0
            txtMarkUp.ReadOnly = True

            chkdServiceOrExp.Checked = True
            chkXtra.Enabled = True
            txtPurchaseTax.ReadOnly = True
        Else
            ' A DataGrid renders an empty cell as "&nbsp;", so it is stripped or compared against
            ' before text is copied into an edit box. These cell indexes depend on the grid's
            ' column order.
            txtMarkUp.Text = gridVendorBillsItems.SelectedItem.Cells(8).Text.Replace("&nbsp;", "")
            'Detail Level Security Item 16.4 for USER DEFINED LEVEL

            Approval_status = gridVendorBillsItems.SelectedItem.Cells(19).Text & ""


            ' bool_SecuritySettingClass becomes 1 when the row status is "P" and expense-log
            ' setting 14 is off, or when column 17 is "2" and setting 15 is off. For example,
            ' status "P" with setting 14 false gives 1, so markup is locked below.
            If Approval_status = "P" AndAlso Not mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 14) Then 'Approved Line Items
                bool_SecuritySettingClass = 1
            ElseIf (gridVendorBillsItems.SelectedItem.Cells(17).Text & "") = "2" AndAlso Not mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 15) Then 'Approved Expense Items
                bool_SecuritySettingClass = 1
            Else
                bool_SecuritySettingClass = 0
            End If

            ' Markup is locked only when the class is non-zero, security is on and the user is not
            ' SUPERVISOR. The user ID is trimmed and upper-cased first, so " supervisor" still
            ' counts as SUPERVISOR.
            If bool_SecuritySettingClass <> 0 AndAlso Session("gb_SecurityOn") = True And Not Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Then
                txtMarkUp.ReadOnly = True
            Else
                txtMarkUp.ReadOnly = False
            End If

            chkXtra.Enabled = True
            chkdServiceOrExp.Checked = False
            txtPurchaseTax.ReadOnly = False
        End If

        TxtDescription.Text = gridVendorBillsItems.SelectedItem.Cells(5).Text.Replace("&nbsp;", "")
        txtUnits.Text = gridVendorBillsItems.SelectedItem.Cells(6).Text
        txtrate.Text = gridVendorBillsItems.SelectedItem.Cells(7).Text
        txtAmount.Text = gridVendorBillsItems.SelectedItem.Cells(9).Text
        ' IIf turns the grid's "&nbsp;" placeholder into an empty memo. Any other cell text is
        ' copied unchanged.
        txtNewMemo.Text = IIf(gridVendorBillsItems.SelectedItem.Cells(10).Text = "&nbsp;", "", gridVendorBillsItems.SelectedItem.Cells(10).Text)
        txtClassification.Text = gridVendorBillsItems.SelectedItem.Cells(20).Text.Replace("&nbsp;", "")

        ' Checked is compared with the strings "True" and "False", which VB converts to Boolean.
        ' Exactly one of the two branches runs.
        If CType(gridVendorBillsItems.SelectedItem.Cells(14).FindControl("chkXtrag"), CheckBox).Checked = "True" Then
            chkXtra.Checked = True
        ElseIf CType(gridVendorBillsItems.SelectedItem.Cells(14).FindControl("chkXtrag"), CheckBox).Checked = "False" Then
            chkXtra.Checked = False

        End If

        lnkDelete.Enabled = Session("giVB_AllowDelete")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")

        ' These two Session values are the keys fp_DeleteLineItem uses. It deletes by the entry
        ' GUID and recomputes AP data and refills the grid by the bill GUID.
        Session("ls_GridGuid") = gridVendorBillsItems.SelectedItem.Cells(11).Text   ' TEID OR ELID
        Session("ls_GridVBGuid") = gridVendorBillsItems.SelectedItem.Cells(12).Text   ' VBID

        lnkPrint.Enabled = Session("giVB_AllowPrint")
        lnklistProjJournal.Enabled = True
        ' The enabled state set just above is overwritten here, so the journal link follows only
        ' the update permission.
        If Session("giVB_AllowUpdate") = False Then
            lnklistProjJournal.Enabled = False
        Else
            lnklistProjJournal.Enabled = True
        End If

        If CType(gridVendorBillsItems.SelectedItem.Cells(13).FindControl("chkService"), CheckBox).Checked = "True" Then
            Session("fs_isService") = True
        ElseIf CType(gridVendorBillsItems.SelectedItem.Cells(13).FindControl("chkService"), CheckBox).Checked = "False" Then
            Session("fs_isService") = False

        End If
        CType(gridVendorBillsItems.SelectedItem.FindControl("btnDel"), ImageButton).Enabled = True

        ' Concatenating "" makes a missing label act as empty, which selects the default "Vendor
        ' Bill" wording for the confirm prompt.
        If Session("VNDRCustonLabel") & "" <> "" Then
            CType(gridVendorBillsItems.SelectedItem.FindControl("btnDel"), ImageButton).OnClientClick = _
            "return confirm('Are you sure you want to delete the existing " & Session("VNDRCustonLabel") & " Bill Time or Expense data linked to this bill?');"
        Else
            CType(gridVendorBillsItems.SelectedItem.FindControl("btnDel"), ImageButton).OnClientClick = _
        "return confirm('Are you sure you want to delete the existing Vendor Bill Time or Expense data linked to this bill?');"
        End If

        ' On an approved bill (status "2"), a user without edit-approved rights loses the journal
        ' link, and its onClick script is removed as well.
        If (Session("giVB_AllowEditApproved") = False) And (Session("ApprovalStatusVB") = "2") Then
            lnklistProjJournal.Enabled = False
            lnklistProjJournal.Attributes.Remove("onClick")
        End If

        If CType(gridVendorBillsItems.SelectedItem.Cells(15).FindControl("chkBillable"), CheckBox).Checked = "True" Then
            chkBillable.Checked = True
        ElseIf CType(gridVendorBillsItems.SelectedItem.Cells(15).FindControl("chkBillable"), CheckBox).Checked = "False" Then
            chkBillable.Checked = False

        End If

        ' In delete mode the alert panel is shown and the rest of the form is disabled until the
        ' user answers.
        If ViewState("action") = "Delete" AndAlso txtBillNo.Text <> "" Then
            lblAlertTextDesc.Text = "Are you sure you want to delete "
            lblAlertTextDesc.Text += "the existing " & Session("VNDRCustonLabel") & " Bill "
            Me.PanelAlert.Visible = True
            ' This is the same test fp_DeleteLineItem uses to decide whether removing the row
            ' deletes the whole bill. Example: 1 item on a single page gives "...Bill ?" and shows
            ' the checkbox for also deleting the linked time and expense entries. With 2 items,
            ' the prompt asks about the line item instead.
            If gridVendorBillsItems.Items.Count = 1 AndAlso gridVendorBillsItems.PageCount <= 1 Then
                lblAlertTextDesc.Text += "?"
                chk_DeleteTEndEXP_OnVendorBillDelelete.Visible = True
            Else
                lblAlertTextDesc.Text += "Line Item?"
                chk_DeleteTEndEXP_OnVendorBillDelelete.Visible = False
            End If

            Me.Panel1.Enabled = False
            Me.pnlBottom.Enabled = False
            Me.gridVendorBillsItems.Enabled = False
        End If


        txtPurchaseTax.Text = IIf(gridVendorBillsItems.SelectedItem.Cells(25).Text = "&nbsp;", "", gridVendorBillsItems.SelectedItem.Cells(25).Text)

        'Denominator mode and normal mode changes

        Dim ClassID As String = gridVendorBillsItems.SelectedItem.Cells(26).Text
        ' A class from column 26 that is found and inactive is shown by name in a read-only
        ' textbox. ReadOnly is lifted only while its text is set. An active class is selected in
        ' ddClassList. An empty or "&nbsp;" class resets the list to its first entry.
        If (ClassID <> ("&nbsp;")) And (ClassID <> "") AndAlso gf_IsClassFound(gridVendorBillsItems.SelectedItem.Cells(26).Text) Then
            If gf_IsClassInActive(ClassID) Then
                txtInactiveClass.Visible = True
                txtInactiveClass.ReadOnly = False
                txtInactiveClass.Text = gf_GetClassName(ClassID)
                txtInactiveClass.ReadOnly = True
            Else
                gf_HandleMissingComboItem(Me.ddClassList, ClassID, False, True)
                txtInactiveClass.Visible = False
                txtInactiveClass.ReadOnly = True
            End If
        Else
            ddClassList.SelectedIndex = 0
        End If

        ' In Select mode the grid is hidden and the close link reads "Return".
        If ViewState("action") = "Select" Then
            HideControls("Hide Grid")
            lnkClose.Text = "Return"
        End If
        fp_FillList()
        fp_FillActExpItems()
    End Sub


#Region "used to Delete  Entries"

    ''' <summary>
    ''' When update rights are off, disables the btnDel2 link on every row of the current page.
    ''' Otherwise the links are left as they are.
    ''' </summary>
    Private Sub fp_DisableDeleteImages()
        Dim idx As Integer
        Dim ls_billedY As String = ""
        For idx = 0 To gridVendorBillsItems.Items.Count - 1
            If Session("giVB_AllowUpdate") = False Then
                CType(gridVendorBillsItems.Items(idx).FindControl("btnDel2"), LinkButton).Enabled = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' The bill number is captured after fp_DeleteBill but before fp_ClearControls empties it, so
    ''' the event log still gets the number. If the bill-list query throws, ldt_VendorBill stays
    ''' Nothing, no log entry is written, and the page switches to "Create New Bill".
    ''' </summary>
    Private Sub fp_DeleteWholeBill()
        fp_DeleteBill()
        Dim ls_DeletedBillNo As String = txtBillNo.Text
        fp_ClearControls()
        txtBillNo.Text = ""
        Dim ls_err As String = ""

        Dim ldt_VendorBill As DataTable
        Dim ls_Sql As String = ""
        Try
            ls_Sql = "SELECT BillNumber as ID"
            ls_Sql = ls_Sql & " FROM VendorBill  "
            ls_Sql = ls_Sql & " ORDER BY BillNumber;"

            ldt_VendorBill = gf_GetDataTable(Session("cnGlobal"), ls_Sql, 1, 10, 1000, True)
            ' The refreshed list of bill numbers replaces Session("VendorBillsID") before the view
            ' handler runs.
            Session("VendorBillsID") = ldt_VendorBill

            WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "Delete", ls_DeletedBillNo)
        Catch Ex As Exception
            gp_ExceptionHandler(Ex, False, "")
        End Try


        ' If any bills remain, the page moves to the previous-bills view, otherwise to a new bill.
        ' In both cases the click handler is called directly with Nothing arguments.
        If Not ldt_VendorBill Is Nothing AndAlso ldt_VendorBill.Rows.Count > 0 Then
            LnkBtnViewVB.Text = "View Previous Bills"
            LnkBtnViewVB_Click(Nothing, Nothing)
        Else
            LnkBtnViewVB.Text = "Create New Bill"
            LnkBtnViewVB_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Removes the bill whose GUID is in ViewState in a fixed order: time entries, then expense
    ''' entries, then purchase-order receipts, then the VendorBill row. The AP-table reset, workflow
    ''' removal and ID-history record run only when that last DELETE affected at least one row.
    ''' </summary>
    Protected Sub fp_DeleteBill()

        Dim ls_SQL As String = ""
        Dim ls_Err As String = ""
        Dim ls_VendorBillGuidID_AsString As String
        Dim bool_ExpLogSecASVisible As Boolean
        Dim bool_TmEntrySecASVisible As Boolean
        Dim li_FileCount As Integer

        Try
            'Get the GUID for the vendor bill number
            ls_VendorBillGuidID_AsString = ViewState("VendorBillGuidID_AsString")

            ' An empty result from gf_IsGuidMalformed marks the ID as missing or malformed, and
            ' nothing is deleted.
            If gf_IsGuidMalformed(ViewState("VendorBillGuidID_AsString")) = "" Then
                'ID is either NULL or in q malformed format
                Exit Sub
            End If

            'When deleting a Vendor Bill and there is an open Time Entry, Expense Log,  Purchase Order Received Item linked.

            Try
                ' If these lookups throw, both flags stay False. The checked-box path then deletes
                ' no entries and only detaches them.
                bool_TmEntrySecASVisible = gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 2)
                bool_ExpLogSecASVisible = gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 2)
            Catch exp As Exception

            End Try


            ' The "SQL" provider gets quoted '{guid}' strings and a quoted date. Every other
            ' provider gets {guid {...}} literals and a #date#.
            If Session("gs_DataProvider") = "SQL" Then
                If chk_DeleteTEndEXP_OnVendorBillDelelete.Checked = True Then

                    ' Only entries without a TransactionID are deleted, so entries already tied to
                    ' a transaction survive.
                    If bool_TmEntrySecASVisible = True Then
                        ls_SQL = "DELETE FROM TimeEntry "
                        ls_SQL = ls_SQL & "WHERE VendorBillID = "
                        ls_SQL = ls_SQL & "'" & "{" & ls_VendorBillGuidID_AsString & "}' "
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    End If

                    'Set all Time Entries on this Vendor Bill to NULL
                    ls_SQL = "UPDATE TimeEntry SET VendorBillID=NULL WHERE VendorBillID ='" & "{" & ls_VendorBillGuidID_AsString & "}';"
                    ' This runs after the delete, so the surviving entries are detached from the
                    ' bill instead of being left pointing at a removed VendorBill row.
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                    If bool_ExpLogSecASVisible = True Then
                        ls_SQL = "DELETE FROM ExpenseLog "
                        ls_SQL = ls_SQL & "WHERE VendorBillID = "
                        ls_SQL = ls_SQL & "'" & "{" & ls_VendorBillGuidID_AsString & "}' "
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    End If


                    'Set all Expense Entries on this Vendor Bill to NULL
                    ls_SQL = "UPDATE ExpenseLog SET VendorBillID=NULL WHERE VendorBillID ='" & "{" & ls_VendorBillGuidID_AsString & "}';"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                Else
                    'Set all Time Entries on this Vendor Bill to NULL
                    ls_SQL = "UPDATE TimeEntry SET VendorBillID=NULL WHERE VendorBillID ='" & "{" & ls_VendorBillGuidID_AsString & "}';"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                    'Set all Expense Entries on this Vendor Bill to NULL
                    ls_SQL = "UPDATE ExpenseLog SET VendorBillID=NULL WHERE VendorBillID ='" & "{" & ls_VendorBillGuidID_AsString & "}';"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                End If

                'Set all Purchase Order Received items on this Vendor Bill to NULL
                ls_SQL = "UPDATE PurchaseOrderReceived SET VendorBillID=NULL, LastUpdated='" & MakeUSDATE(System.DateTime.UtcNow, True) & "' " & _
                         "WHERE VendorBillID ='" & "{" & ls_VendorBillGuidID_AsString & "}';"
                ' Receipts are detached, and LastUpdated is stamped from the current UTC time
                ' through MakeUSDATE.
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                'delete the vendor bill
                ls_SQL = "DELETE FROM VendorBill "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "
                ls_SQL = ls_SQL & "'" & "{" & ls_VendorBillGuidID_AsString & "}' "

                ' A count of 0 means no VendorBill row matched, and the follow-up clean-up is
                ' skipped.
                If gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL) > 0 Then
                    'Vendor bill status should reset when the bill is deleted
                    gp_DeleteVBFromAPTables(ls_VendorBillGuidID_AsString)
                    'Delete approvals
                    gf_DeleteFromWorkFlow(ls_VendorBillGuidID_AsString, True, Nothing, 11)

                    gp_ChangeIDHistoryAddRecord(1, "VendorBill", ls_VendorBillGuidID_AsString, ls_VendorBillGuidID_AsString, Session("gs_UserID").ToString)
                End If
            Else
                ' Same sequence as the SQL branch, with the other literal style.
                If chk_DeleteTEndEXP_OnVendorBillDelelete.Checked = True Then

                    'Do not delete TEs if they have been invoiced.
                    If bool_TmEntrySecASVisible = True Then
                        ls_SQL = "DELETE FROM TimeEntry "
                        ls_SQL = ls_SQL & "WHERE VendorBillID = "
                        ls_SQL = ls_SQL & "{guid {" & ls_VendorBillGuidID_AsString & "}} "
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    End If

                    'Set all Time Entries on this Vendor Bill to NULL
                    ls_SQL = "UPDATE TimeEntry SET VendorBillID=NULL WHERE VendorBillID = " _
                        & "{" & "guid {" & ls_VendorBillGuidID_AsString & "}" & "}" & ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                    If bool_ExpLogSecASVisible = True Then
                        'Do not delete EEs if they have been invoiced.
                        ls_SQL = "DELETE FROM ExpenseLog "
                        ls_SQL = ls_SQL & "WHERE VendorBillID = "
                        ls_SQL = ls_SQL & "{guid {" & ls_VendorBillGuidID_AsString & "}} "
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    End If

                    'Set all Expense Entries on this Vendor Bill to NULL
                    ls_SQL = _
                        "UPDATE ExpenseLog SET VendorBillID=NULL WHERE VendorBillID =" & "{guid " & "{" & ls_VendorBillGuidID_AsString & "}" & "}" & ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                Else
                    'Set all Time Entries on this Vendor Bill to NULL
                    ls_SQL = "UPDATE TimeEntry SET VendorBillID=NULL WHERE VendorBillID = " _
                        & "{" & "guid {" & ls_VendorBillGuidID_AsString & "}" & "}" & ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                    'Set all Expense Entries on this Vendor Bill to NULL
                    ls_SQL = _
                        "UPDATE ExpenseLog SET VendorBillID=NULL WHERE VendorBillID =" & "{guid " & "{" & ls_VendorBillGuidID_AsString & "}" & "}" & ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                End If
                'Set all Purchase Order Received items on this Vendor Bill to NULL
                ls_SQL = "UPDATE PurchaseOrderReceived SET VendorBillID=NULL, LastUpdated=#" & MakeUSDATE(System.DateTime.UtcNow, True) & "# " & _
                         " WHERE VendorBillID = " & "{guid {" & ls_VendorBillGuidID_AsString & "}" & "}" & ";"
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

                'delete the vendor bill
                ls_SQL = "DELETE FROM VendorBill "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "
                ls_SQL = ls_SQL & "{guid {" & ls_VendorBillGuidID_AsString & "}} "

                If gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_SQL) > 0 Then
                    'Vendor bill status should reset when the bill is deleted
                    gp_DeleteVBFromAPTables(ls_VendorBillGuidID_AsString)
                    'Delete approvals
                    gf_DeleteFromWorkFlow(ls_VendorBillGuidID_AsString, True, Nothing, 11)

                    gp_ChangeIDHistoryAddRecord(1, "VendorBill", ls_VendorBillGuidID_AsString, ls_VendorBillGuidID_AsString, Session("gs_UserID").ToString)
                End If
            End If

            ' The deleted GUID is kept in ViewState. If files are still linked to the bill, a
            ' client confirm is registered with "hid_f" to say the links will be removed.
            ViewState("VBNumberDeletd") = ls_VendorBillGuidID_AsString
            gf_GetLinkFilesCount(FileAttachmentEntryType.VendorBill, ls_VendorBillGuidID_AsString, li_FileCount)
            If li_FileCount > 0 Then
                BQJavaScriptGlobalLib.Confirm("There are one or more files linked." & "\n" & "The links to the file(s) will be removed. ", "hid_f")
            End If
        Catch Ex As Exception
            gp_ExceptionHandler(Ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Concatenating "" makes a Nothing result count as empty. When any bill exists the
    ''' previous-bills mode is used, otherwise a new bill is started.
    ''' </summary>
    Private Sub fp_setPreviousOrNewModeOnBillNODelete()
        Dim ls_ChkTEorEE As String = ""
        ls_ChkTEorEE = gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal"))
        If ls_ChkTEorEE & "" <> "" Then
            fp_SetPreviousMode()
        Else
            lnkNew_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The approved-bill check comes first, so a user with update rights still cannot delete items
    ''' from an approved bill ("2") without edit-approved rights.
    ''' </summary>
    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        'get the currently selected row into the form controls
        If (Session("giVB_AllowEditApproved") = False) And (Session("ApprovalStatusVB") = "2") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have permission to delete items, please contact your Administrator'); </script>")
            Return
        End If
        If Session("giVB_AllowUpdate") = True Then
            fp_DeleteLineItem()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have permission to delete items, please contact your Administrator'); </script>")
        End If
        Return
    End Sub

    ''' <summary>
    ''' Deletes the selected entry. When it is the bill's only item, deletes the whole bill instead.
    ''' Nothing happens if no row has been selected, because Session("ls_GridGuid") is then Nothing.
    ''' </summary>
    Protected Sub fp_DeleteLineItem()
        'get the currently selected row into the form controls



        Dim lboolean_Billed As Boolean

        Try
            If Session("ls_GridGuid") Is Nothing Then
                Exit Sub
            End If
            Dim ls_Err As String = ""
            Dim ls_SQL As String = ""
            ' The only item on a single-page grid takes the whole bill with it. The bill date must
            ' be after the closing date: a bill dated on the closing date itself is refused
            ' because the test is <=.
            If gridVendorBillsItems.Items.Count = 1 AndAlso gridVendorBillsItems.PageCount <= 1 Then
                'The Bill Number will be deleted.
                If CType(Session("ls_VbDate"), Date) <= Session("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Vendor Bill with date prior to the closing date cannot be deleted..'); </script>")
                    Exit Sub
                End If
                'Security filtering , no admin,, deletable , no delete on this screen
                If Session("giVB_AllowDelete") = False Then Exit Sub

                'no line_item handling, first time in db update.

                fp_DeleteBill()
                ' The grid is refilled for the deleted bill, and the header fields are cleared so
                ' nothing refers to it.
                Dim VbNumbr As String = ViewState("VendorBillGuidID_AsString")
                fp_fillGridVendorBillItems(VbNumbr, gridVendorBillsItems.CurrentPageIndex)
                fp_ClearLineItem()
                txtBillNo.Text = ""
                txtVendorID.Text = ""
                txtMemo.Text = ""
                txtReference.Text = ""
                txtBillNo.Enabled = False
                Exit Sub

            End If
            ' Column 18 holds the line date. Text that is not a date makes CType throw, and the
            ' outer Catch reports it.
            If CType(gridVendorBillsItems.SelectedItem.Cells(18).Text.Trim, Date) <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Line item with date prior to the closing date cannot be deleted..'); </script>")
                Exit Sub
            End If

            Try

                lboolean_Billed = False
                ' Users other than SUPERVISOR cannot delete rows whose status is "P" or "L". The
                ' ID here is compared exactly, without trimming or upper-casing.
                If Session("gs_UserID") <> "SUPERVISOR" Then
                    If gridVendorBillsItems.SelectedItem.Cells(19).Text.Trim <> "" _
                    AndAlso (gridVendorBillsItems.SelectedItem.Cells(19).Text.Trim = "P" _
                    Or gridVendorBillsItems.SelectedItem.Cells(19).Text.Trim = "L") Then
                        lboolean_Billed = True
                    End If
                    If lboolean_Billed Then
                        Dim ls_Alert_Message As String = _
                            "You cannot delete billed Line Item,Please! contact administrator."
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('Vendor Bill','" & ls_Alert_Message & "'); </script>")
                        Exit Sub
                    End If
                End If
            Catch exp_Billed As Exception
                gp_ExceptionHandler(exp_Billed, False, "")
            End Try

            ' As in fp_DeleteBill, an empty result means the GUID is unusable and nothing is
            ' deleted.
            ls_Err = gf_IsGuidMalformed(Session("ls_GridGuid"))
            If ls_Err = "" Then
                Exit Sub
            Else
                Dim ls_LogTable As String = ""
                ' The table follows the service checkbox that SelectedIndexChanged copied from the
                ' row.
                If chkdServiceOrExp.Checked = True Then
                    ls_LogTable = "TimeEntry"
                    ' Here only "JET" gets {guid {...}} literals. Every other provider gets the
                    ' quoted form.
                    If Session("gs_DataProvider") = "JET" Then
                        ls_SQL = "DELETE FROM TimeEntry WHERE TEID="
                        ls_SQL = ls_SQL & "{guid {" & Session("ls_GridGuid").ToString & "}} "
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                    Else
                        ls_SQL = "DELETE FROM TimeEntry WHERE TEID="
                        ls_SQL = ls_SQL & "'" & "{" & Session("ls_GridGuid").ToString & "}" & "'"
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                    End If
                ElseIf chkdServiceOrExp.Checked = False Then
                    ls_LogTable = "ExpenseLog"
                    If Session("gs_DataProvider") = "JET" Then
                        ls_SQL = "DELETE FROM ExpenseLog WHERE ELID="
                        ls_SQL = ls_SQL & "{guid {" & Session("ls_GridGuid").ToString & "}} "
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                    Else
                        ls_SQL = "DELETE FROM ExpenseLog WHERE ELID="
                        ls_SQL = ls_SQL & "'" & "{" & Session("ls_GridGuid").ToString & "}" & "'"
                        ls_SQL = ls_SQL & " AND (TransactionID IS NULL);"
                    End If
                End If
                '=== Do the delete. Only if GuidID value is not blank.
                If gf_ExecuteQuery(Session("CnGlobal"), ls_SQL) > 0 Then
                    ' AP data for the bill is rebuilt only when a row was actually removed. Rows
                    ' with a TransactionID are not matched.
                    gp_InsertVBIntoAPTables(Session("ls_GridVBGuid"), PayeeType.VENDOR)
                End If

                ' The ID history entry is written whether or not a row was deleted.
                gp_ChangeIDHistoryAddRecord(1, ls_LogTable, Session("ls_GridGuid").ToString, Session("ls_GridGuid").ToString, Session("gs_UserID").ToString)

                Dim li_Vb As String = Session("ls_GridVBGuid")
                ' Items.Count is still the count before the refill. If the deleted row was alone
                ' on a later page, the grid steps back a page. Example: 1 item on page index 2
                ' refills page index 1.
                fp_fillGridVendorBillItems(li_Vb, If(gridVendorBillsItems.Items.Count = 1 AndAlso gridVendorBillsItems.CurrentPageIndex > 0, gridVendorBillsItems.CurrentPageIndex - 1, gridVendorBillsItems.CurrentPageIndex))

                fp_ClearLineItem()
                txtBillNo.Enabled = False
                WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "Delete", txtBillNo.Text)
            End If

        Catch Ex As Exception
            gp_ExceptionHandler(Ex, False, "")
        End Try
    End Sub
#End Region

#Region "used by New, Delete and Cancel buttons to Clear Controls"

    ''' <summary>
    ''' Resets the form for a new line item: the service flag and selected bill GUID are emptied,
    ''' the grid is hidden and the update link is hidden and disabled.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Session("fs_isService") = ""
        txtProj.Focus()
        fp_ClearLineItem()
        Session("ls_GridVBGuid") = ""
        HideControls("Hide Grid")
        txtBillNo.Enabled = False
        lnkUpdateVB.Visible = False
        lnkUpdateVB.Enabled = False
    End Sub



#End Region

End Class
