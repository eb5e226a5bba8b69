' Handles the invoice review page's grid binding, toolbar clicks and permission loading as part of
' the InvReview page class. The grid shows the DataTable cached in Session("dtIR"). Row binding
' attaches client-side handlers, formats cells and runs scalar lookups for each row, and sorting
' rebinds from that cache and writes the sorted copy back to it. fp_GetIRSecurity turns role
' strings into Session and ViewState permission flags, which handlers such as the late fee and
' memorize links read. The filter links save display settings and set a return URL before they
' redirect.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports WebSuite.TimeLockRegLic
Imports System.Net.Mail
Imports Microsoft.Exchange.WebServices.Data

#End Region

Partial Public Class InvReview
  Inherits BasePage

  ''' <summary>
  ''' Runs once per grid row during binding. Data and edit rows get client script handlers,
  ''' formatted cells and name lookups; the header row gets select-all wiring. Cells are read by
  ''' position (4, 16, 27, 32, 33, 43, 44), so reordering the grid's columns changes what these
  ''' reads pick up.
  ''' </summary>
  Private Sub gridIR_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemDataBound
    'Check the item type and display the relevant validation method
    Select Case e.Item.ItemType
      ' EditItem is included so rows in edit mode get the same handlers and lookups as normal
      ' rows.
      Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
        If e.Item.FindControl("txtInvoiceNo") IsNot Nothing Then
          ' The ClientID is passed in because the ids rendered for controls inside a grid row are
          ' unique to each row, so the client function needs it to find this box.
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onchange", "javascript: txtIsValidInvNo('" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).ClientID & "');")
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onfocus", "javascript: txtBoxFocused('" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).ClientID & "');")
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Style.Add("width", "72px")
        End If
        ' The whole template, quantity and net amount block runs only when the row template
        ' contains the template box.
        If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox) IsNot Nothing Then
          Dim lstrPath As String = ""
          Dim lstrFile As String = ""
          ' An empty template leaves both path parts blank, so the browse popup opens with empty
          ' folder and file parameters.
          If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text <> "" Then
            lstrPath = Path.GetDirectoryName(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text)
            lstrFile = Path.GetFileName(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text)
          End If
          'Add events to textbox
          CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onkeypress", "javascript:return false;")
          ' The flag cells hold "-1" for True, which is what CStr(-1) gives. If both flags are
          ' "-1", Joint Invoice is chosen because it is tested first. If neither is, the type is
          ' Standard Invoice.
          Dim lstrTemplateType As String = String.Empty
          If e.Item.Cells(32).Text = CStr(-1) Then
            lstrTemplateType = "Joint Invoice"
          ElseIf e.Item.Cells(33).Text = CStr(-1) Then
            lstrTemplateType = "Manual Invoice"
          Else
            lstrTemplateType = "Standard Invoice"
          End If
          ' The change check runs on focus only when the hidden field holds 'true'. It passes the
          ' row's project cell text and the template type chosen above.
          CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onfocus", "javascript:if (document.getElementById('Hdn_CheckTemplateChange').value=='true'){js_CheckTemplateChange(this,'" & CType(e.Item.Cells(4).Text, String) & "','" & lstrTemplateType & "');return false;}")
          ' The popup receives the current folder and file, plus the client ids of the template
          ' box and the hidden field so it can write its result back. The trailing return false
          ' stops the ImageButton from posting back.
          CType(e.Item.FindControl("cmdBrowseInvTemplate"), ImageButton).Attributes.Add("onclick", "javascript:window.open('InvoiceTemplate.aspx?pInvoiceFolder=" & lstrPath & "&pInvoiceFile=" & System.Web.HttpUtility.UrlEncode(lstrFile) & "&pTextBox=" & CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ClientID & "&pHdn_ChkTemplateCahnge=" & Hdn_CheckTemplateChange.ClientID & "','InvoiceTempalte1','width=1000px,height=795px,status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');js_TrapTemplateChange('" & CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ClientID & "');return false;")

          ' An empty bound cell renders as "&nbsp;", so it is stripped before testing for a value.
          ' FormatNumber with 0 decimals turns "1234.7" into "1,235" in a US culture.
          If e.Item.Cells(16).Text.Replace("&nbsp;", "") <> "" Then
            e.Item.Cells(16).Text = FormatNumber(e.Item.Cells(16).Text, 0)
          End If
          'Round the amounts to the configured decimal places
          CType(e.Item.FindControl("txtEditNetAmnt"), TextBox).Text = FormatCurrency(CType(e.Item.FindControl("txtEditNetAmnt"), TextBox).Text, gs_DecimalPlacesForAmounts)
          ' The net amount box is made read-only, so the amount is shown but cannot be typed over
          ' in the grid.
          If e.Item.FindControl("txtEditNetAmnt") IsNot Nothing Then
            CType(e.Item.FindControl("txtEditNetAmnt"), TextBox).ReadOnly = True
          End If
        End If
        ' One criteria string is reused by the class lookup and the account lookup below.
        Dim lstrCriteria As String = ""
        Dim ltb As System.Web.UI.WebControls.TextBox
        ltb = CType(e.Item.FindControl("txtClassName"), TextBox)
        ' Every data row that reaches this point must contain txtClassName. The box is read-only
        ' even when the class cell is empty.
        ltb.ReadOnly = True
        If e.Item.Cells(43).Text.Replace("&nbsp;", "") <> "" Then
          Dim lguidClassID As Guid
          ' If the cell does not parse, TryParse leaves the Guid at its default value and the
          ' query still runs with it.
          Guid.TryParse(e.Item.Cells(43).Text, lguidClassID)
          lstrCriteria = "SELECT ClassName FROM ClassList "
          ' GUID literal syntax depends on the provider. The SQL provider gets a quoted, braced
          ' string, and other providers get the {guid {...}} escape form.
          If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            lstrCriteria &= "WHERE ClassID = '{" & lguidClassID.ToString & "}';"
          Else
            lstrCriteria &= "WHERE ClassID = {guid {" & lguidClassID.ToString & "}};"
          End If
          ltb.Text = gf_ExecuteQueryScalar(lstrCriteria, HttpContext.Current.Session("cnGlobal"))
          ' Names longer than nine characters are cut to nine plus "...", with the full text moved
          ' to the tooltip. For example, "Consulting Services" shows as "Consultin...".
          If ltb.Text.Length > 9 Then
            ltb.ToolTip = ltb.Text
            ltb.Text = ltb.Text.Substring(0, 9) & "..."
          End If
        End If
        ltb = Nothing
        ltb = CType(e.Item.FindControl("txtARAccountName"), TextBox)
        ltb.ReadOnly = True
        If e.Item.Cells(44).Text.Replace("&nbsp;", "") <> "" Then
          ' The result joins the account ID and name with " . ". Single quotes in the ID are
          ' doubled so they survive inside the SQL literal.
          lstrCriteria = "SELECT AccountID + ' . ' + AccountName FROM ACCOUNTLIST WHERE AccountID='" & e.Item.Cells(44).Text.Replace("'", "''") & "';"
          ltb.Text = gf_ExecuteQueryScalar(lstrCriteria, HttpContext.Current.Session("cnGlobal"))
          If ltb.Text.Length > 9 Then
            ltb.ToolTip = ltb.Text
            ltb.Text = ltb.Text.Substring(0, 9) & "..."
          End If
        End If

      Case ListItemType.Header
        If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then
          ' Clicking the header checkbox calls selectAllChk to set the chkSelected boxes in gridIR
          ' to match the header.
          CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','gridIR',3)")
        End If
    End Select
    'Checking if the invoicetemplate text field  control is nothing 
    If e.Item.DataItem IsNot Nothing Then
      ' DataItem is only set while a data row is being bound, so header and footer rows skip the
      ' tooltip wiring.
      If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox) IsNot Nothing Then
        'Adding Tooltip for Invoice Template 
        CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onmouseover", "ShowToolTip('" & (CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox)).ClientID & "', event);")
        CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onmouseout", "HideToolTip();")
      End If
    End If
    'Code to display Join Invoice tooltip
    If e.Item.DataItem IsNot Nothing Then
      ' Joint invoice rows show the ProjIDJoint value in a hover tooltip on the project cell.
      If e.Item.Cells(4).Text = "JOINT INV" Then
        e.Item.Cells(4).Attributes.Add("onmouseover", "ShowTooltipOnJOINTINV('" & CType(DataBinder.Eval(e.Item.DataItem, "ProjIDJoint").ToString, String) & "', event);")
        e.Item.Cells(4).Attributes.Add("onmouseout", "HideToolTip();")
      End If
      'Block typing into the invoice number for draft invoices
      If CType(DataBinder.Eval(e.Item.DataItem, "IsDraft").ToString, String) = "-1" Then
        ' Draft rows (IsDraft "-1") block keystrokes in the invoice number box. Any row bound here
        ' must contain txtInvoiceNo.
        CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onkeypress", "javascript:return false;")
      End If

    End If
  End Sub
  Private Sub lnkReverse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkReverse.Click
    ' Hands the reversal straight to fp_ReverseInvoice.
    fp_ReverseInvoice(False)
  End Sub
  ''' <summary>
  ''' Refreshes the session values for the newly selected row, then sets the reverse and memorize
  ''' links from the flags read below.
  ''' </summary>
  Private Sub gridIR_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridIR.SelectedIndexChanged
    'Flood Session Variables
    fp_FloodSessionVariables()
    If Session("IsVoidInv") = True Then
      lnkReverse.Enabled = False
    End If
    If Session("IR_IsManualInv") = True Then
      ' The memorize link appears only for manual invoices, and only when the MemorizedInvoices
      ' security setting allows it.
      Dim lblnAllowtoMemorize As Boolean = gf_GetSingleSecuritySetting(SecurityModuleID.MemorizedInvoices, 1)
      lnkMemorize.Visible = lblnAllowtoMemorize
      ' The count comes back as a string and is compared numerically. A value of "2" adds a
      ' confirm that says "scheduled 2 time(s)". Removing onclick otherwise clears a prompt left
      ' over from a previously selected row.
      Dim lstrDetails As String = fp_CheckScheduledMemorizedInvoices(CType(Session("IR_TransID"), String))
      If lstrDetails > 0 Then
        lnkMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & lstrDetails & " time(s). Do you want to schedule it again?');")
      Else
        lnkMemorize.Attributes.Remove("onclick")
      End If
    Else
      lnkMemorize.Visible = False
    End If
  End Sub
  Private Sub chkDraftInv_CheckedChanged(sender As Object, e As EventArgs) Handles chkDraftInv.CheckedChanged
    ' With On Error Resume Next, any statement that fails is skipped and the remaining resets
    ' still run.
    On Error Resume Next
    txtInvNo.Text = ""
    chkInv.Checked = False
    ' The draft state is kept in Session("IsDraft") so other code can see which mode the page is
    ' in.
    Session("IsDraft") = chkDraftInv.Checked
    ' Draft mode clears and disables the printed, unprinted, ISC, ISO and late fee filters, and
    ' relabels the post link "Process Inv". The combos are filled for drafts before invoices are
    ' retrieved.
    If chkDraftInv.Checked Then
      lnkVoid.Visible = False
      chkPrinted.Checked = False
      chkPrinted.Enabled = False
      chkUnprinted.Checked = False
      chkUnprinted.Enabled = False
      chkISC.Checked = False
      chkISC.Enabled = False
      chkISO.Checked = False
      chkISO.Enabled = False
      lnkMarkPrinted.Text = "Process Inv"
      lnkMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
      chkShowLateFeeInv.Checked = False
      chkShowLateFeeInv.Enabled = False
      chkLateFee.Enabled = False
      lnkCalLateFee.Enabled = False
      fp_FillInvoiceCombos(True)
      fp_RetrieveInvoices(False)
    Else
      lnkVoid.Visible = True
      chkPrinted.Enabled = True
      chkUnprinted.Enabled = True
      chkISC.Enabled = True
      chkISO.Enabled = True
      chkShowLateFeeInv.Enabled = True
      fp_RetrieveInvoices(False)
      lnkMarkPrinted.Text = "Post"
      lnkMarkPrinted.ToolTip = "Post Selected Invoices"
      ' chkDraftInv is unchecked in this branch, so only chkLateFee and the late fee permission
      ' decide whether the calculate link is enabled.
      If chkDraftInv.Checked = True Or chkLateFee.Checked = True Then
        lnkCalLateFee.Enabled = False
      Else
        lnkCalLateFee.Enabled = CType(Session("AllowCreateLateFeeInvoices_IR"), Boolean)
      End If
      fp_FillInvoiceCombos(False)
    End If
  End Sub
  Private Sub lnkUpdateInvNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdateInvNo.Click
    fp_UpdateInvNo()
  End Sub
  Private Sub lnkMarkPrinted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMarkPrinted.Click
    fp_MarkPrinted()
  End Sub
  ''' <summary>
  ''' Clicking the column that was sorted last flips its direction, and any other column starts
  ''' ascending. For example, two clicks on "Balance" give "Balance ASC" and then "Balance DESC".
  ''' </summary>
  Private Sub gridIR_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridIR.SortCommand
    'Sort the grid by the clicked column
    Dim ldv As DataView
    Dim lstrSortOder As String = String.Empty
    ldv = Nothing
    Try
      If Session("IR_LastSortField") = e.SortExpression.ToString Then
        If Session("IR_LastSortOrder") = "ASC" Then
          lstrSortOder = e.SortExpression.ToString & " DESC"
          Session("IR_LastSortOrder") = "DESC"
        Else
          lstrSortOder = e.SortExpression.ToString & " ASC"
          Session("IR_LastSortOrder") = "ASC"
        End If
      Else
        lstrSortOder = e.SortExpression.ToString & " ASC"
        Session("IR_LastSortOrder") = "ASC"
      End If
      ' The sort runs on a view over the cached table. The selection is cleared because row
      ' indexes move.
      ldv = New DataView(CType(Session("dtIR"), DataTable))
      ldv.Sort = lstrSortOder

      gridIR.SelectedIndex = -1
      gridIR.DataSource = ldv
      gridIR.DataBind()
      ' The cache is replaced with the sorted copy so later lookups by grid position match what is
      ' displayed.
      Session("dtIR") = ldv.ToTable
      Session("IR_LastSortField") = e.SortExpression.ToString
      ' Invoice numbers and color coding are applied again because DataBind recreates every row.
      fp_FillInvNoGridColumn()
      fp_ApplyColorCode()

    Catch ex As System.Exception
    Finally
      ldv.Dispose()
    End Try
  End Sub
  Private Sub lnkProjFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProjFilter.Click
    fp_projectFilters()
  End Sub
  ''' <summary>
  ''' The return URL tells the filter page where to come back to. Settings are saved first because
  ''' Response.Redirect ends the request and nothing after it runs.
  ''' </summary>
  Private Sub fp_projectFilters()
    'Set breadcrumb URL
    Session("ReturnURL") = "Billing/InvReview.aspx"
    'Call SaveDisplaySettings proc to save grid display/filter settings.
    fp_SaveDisplaySettings()

    'Goto project filter page
    Response.Redirect("../Filters/FilterPageProjectBI.aspx")
  End Sub
  Private Sub lnkClientFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClientFilters.Click
    fp_clientFilters()
  End Sub
  Private Sub fp_clientFilters()
    'Set breadcrumb URL
    Session("ReturnURL") = "Billing/InvReview.aspx"
    'Call SaveDisplaySettings proc to save grid display/filter settings.
    fp_SaveDisplaySettings()

    'Goto client filter page
    Response.Redirect("../Filters/FilterPageClient.aspx")
  End Sub
  ''' <summary>
  ''' The same pattern as the other filter links, for the employee filter page.
  ''' </summary>
  Private Sub lnkPMFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPMFilters.Click
    'Sets breadcrumb URL
    Session("ReturnURL") = "/Billing/InvReview.aspx"

    'Call SaveDisplaySettings proc to save grid display/filter settings.
    fp_SaveDisplaySettings()
    'Goto employee filter page
    Response.Redirect("../Filters/FilterPageEmployee.aspx")
  End Sub
  ''' <summary>
  ''' Toggling the filter checkbox repopulates the drop-down combos.
  ''' </summary>
  Private Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
    'Reset drop down values.
    fp_FloodDropDownCombos()
  End Sub
  Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
    'Print report with the view-as option
    Me.ViewState("ViewAs") = "VIEWER"
    ' The view mode is stored in ViewState and also passed to fp_Print as a code.
    fp_Print("PV")
  End Sub
  Private Sub lnkPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPDF.Click
    'Print report with the view-as option
    Me.ViewState("ViewAs") = "PDF"
    fp_Print("PDF")
  End Sub
  ''' <summary>
  ''' Works on the single selected grid row. With no row selected, a modal alert script is
  ''' registered and nothing is calculated.
  ''' </summary>
  Private Sub lnkCalLateFee_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCalLateFee.Click
    If gridIR.SelectedIndex < 0 Then
      Dim lstrScript As String
      lstrScript = "<script language = Javascript> " & _
                   "BRINOMEXShowModalAlert('Invoice Review','Select at least one row'); " & _
                   "</script>"
      Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", lstrScript)
    Else
      Dim ltblIRTable As DataTable = CType(Session("dtIR"), DataTable)
      ' The cell 27 value is matched against the cached table's Row column, and only the first
      ' matching DataRow is used.
      Dim larrDataRow() As DataRow = ltblIRTable.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(27).Text)
      Dim lstrLateFeeDate As String = ""
      Dim llngInvNum As Integer = 0

      Try
        ' Returns silently, with no message, when security is on, the user is not SUPERVISOR,
        ' approved invoices cannot be edited and TransactionInvSendBill is not "Y".
        If Session("AllowEditingofApprovedInvoice_IR") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" And larrDataRow(0)("TransactionInvSendBill") <> "Y" Then
          Exit Sub
        End If
        larrDataRow(0).BeginEdit()
        lstrLateFeeDate = txtLateFeeDate.Text
        ' Only balances above 0.009 count as outstanding, so a remaining 0.005 earns no fee.
        If CType(larrDataRow(0)("Balance"), Double) > 0.009 Then
          ' A fee is attempted only when both the interest days and the rate on the row are
          ' non-empty.
          If larrDataRow(0)("ProjectIRateDays") <> "" And larrDataRow(0)("ProjectIRate") <> "" Then
            Dim lstrLateFee As String = ""
            Dim lstrCriteria As String = ""
            Dim lstrRetVal As String = ""
            ' The query looks for an unpaid transaction (PayID IS NULL) with this invoice number.
            ' Joint invoices use the first project in the pipe-separated ProjIDJoint, so "P1|P2"
            ' queries P1.
            If larrDataRow(0)("Project ID") <> "JOINT INV" Then
              lstrCriteria = "SELECT TOP 1 TransactionID FROM TransactionTable WHERE "
              lstrCriteria = lstrCriteria & "ProjectID = '" & gf_CleanString(larrDataRow(0)("Project ID")) & "' "
              lstrCriteria = lstrCriteria & " AND TransactionInvNum = '" & CStr(larrDataRow(0)("Inv#") & "").Replace("'", "''") & "' "
              lstrCriteria = lstrCriteria & "AND PayID IS NULL;"
            Else
              Dim larrProjects() As String = Split(larrDataRow(0)("ProjIDJoint"), "|")
              lstrCriteria = "SELECT TOP 1 TransactionID FROM TransactionTable WHERE "
              lstrCriteria = lstrCriteria & "ProjectID = '" & gf_CleanString(larrProjects(0)) & "' "
              lstrCriteria = lstrCriteria & " AND TransactionInvNum = '" & CStr(larrDataRow(0)("Inv#") & "").Replace("'", "''") & "' "
              lstrCriteria = lstrCriteria & "AND PayID IS NULL;"
            End If
            lstrRetVal = gf_ExecuteQueryScalar(lstrCriteria, HttpContext.Current.Session("cnGlobal"))
            ' If no transaction is found, the fee stays "", IsNumeric fails and nothing is
            ' counted.
            If lstrRetVal <> "" Then
              lstrLateFee = gf_CalculateLateFee(lstrRetVal, lstrLateFeeDate, larrDataRow(0)("ProjectIRateDays"), larrDataRow(0)("ProjectIRate"), larrDataRow(0)("Balance"))
            End If
            If IsNumeric(lstrLateFee) Then
              If CType(lstrLateFee, Double) > 0 Then
                ' Only one row is processed, so the count ends at 0 or 1.
                llngInvNum = llngInvNum + 1
              End If
            End If
          End If
        End If
        ' The message wording depends on the count: singular, plural, or an explanation that no
        ' fee was earned as of the entered date.
        Dim lstrMessage As String = ""
        If llngInvNum > 0 Then
          If llngInvNum = 1 Then
            lstrMessage = "A total of " & llngInvNum & " late fee invoice was generated with\n"
            lstrMessage = lstrMessage & "the invoice date of " & lstrLateFeeDate & ". To review this\n"
            lstrMessage = lstrMessage & "invoice, check the 'Late Fee' check box\n"
            lstrMessage = lstrMessage & "and click on the 'Refresh' button.\n"
          Else
            lstrMessage = "A total of " & llngInvNum & " late fee invoices were generated with\n"
            lstrMessage = lstrMessage & "the invoice date of " & lstrLateFeeDate & ". To review these\n"
            lstrMessage = lstrMessage & "invoices, check the 'Late Fee' check box\n"
            lstrMessage = lstrMessage & "and click on the 'Refresh' button.\n"
          End If
        Else
          lstrMessage = "Late fee invoices were not created because none of the selected invoice has\n"
          lstrMessage = lstrMessage & "earned a late fee as of " & lstrLateFeeDate & ".\n"
        End If
        Alert.Show(lstrMessage, "", False, "", Me.Page.Title)
        larrDataRow(0).EndEdit()
        ' The table goes back into the session cache after EndEdit.
        Session("dtIR") = ltblIRTable
      Catch ex As System.Exception
        ' Any failure is shown to the user as an alert with the exception message.
        Alert.Show(ex.Message.ToString, "", False, "", Me.Page.Title)
      End Try
    End If
  End Sub
  ''' <summary>
  ''' Stops the response at once if the main Invoice Review permission is off. Otherwise every flag
  ''' starts as granted, and when security is on each '0' digit in the role strings revokes one
  ''' flag.
  ''' </summary>
  Private Sub fp_GetIRSecurity(ByVal UID As String)
    If Session("MainSecurity_IR") = False Then
      Me.MaintainScrollPositionOnPostBack = False
      Response.Write(gs_SecurityPermissionMessage)
      Response.End()
    End If

    Dim liSubSecIndex As Short
    Dim lstrSecuritySettings As String
    ' The array holds 21 entries (0 to 20). Entries 0 to 19 are preset to 1 so any position
    ' missing from the settings string stays granted.
    Dim lbytSecurity(20) As Byte
    'Check jobs for Account Security Access Level               
    Session("AllowRead_IR") = True
    Session("AllowUpdate_IR") = True
    Session("AllowtoReverseInvs_IR") = True
    Session("AllowtoPrintPrevInvs_IR") = True
    Session("AllowEditMemo_IR") = True
    Session("AllowRUDAllEmpData_IR") = True
    Session("AllowEmailInvoices_IR") = True
    Session("AllowPrintStatements_IR") = True
    Session("AllowChangeInvNum_IR") = True
    Session("giIR_SkipEmployeeControl") = True
    Session("AllowEditingOfPostedInvoice") = True
    Session("AllowToBill_BR") = True
    Session("AllowToPostInvoices_IR") = True
    Session("AllowApprove_IR") = True
    Session("AllowEditingofApprovedInvoice_IR") = True
    Session("AllowCreateLateFeeInvoices_IR") = True
    Me.ViewState("AllowToReverseDraftedInv_IR") = True
    Me.ViewState("AllowToReversePostedInv_IR") = True
    Me.ViewState("AllowEditNetBillAmountOnLateFee_IR") = True
    Session("AllowChangeInvoiceDate_IR") = True
    For liSubSecIndex = 0 To 19
      lbytSecurity(liSubSecIndex) = "1"
    Next liSubSecIndex
    'Get the Security String on this User
    If Session("gb_SecurityOn") = True Then
      lstrSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.InvoiceReview, UID, Session("cnGlobal"), True, False)
      ' Empty slots between pipes become "1". Replace does not catch overlapping matches, so it
      ' runs more than once. For example, "|0|||1|" becomes "|0|1||1|" and then "|0|1|1|1|".
      lstrSecuritySettings = lstrSecuritySettings.Replace("||", "|1|").ToString.Replace("||", "|1|").Replace("||", "|1|")
      ' Mid drops the first and last characters, so "|0|1|1|1|" becomes "0|1|1|1".
      If Left(lstrSecuritySettings, 1) = "|" Then lstrSecuritySettings = Mid(lstrSecuritySettings, 2, lstrSecuritySettings.Length - 2)
      liSubSecIndex = 0
      ' Each flag is read as one character at an even offset, so "0|1|1|1" yields 0, 1, 1, 1. The
      ' first Try presets a 1, so a character that cannot convert to Byte leaves that flag
      ' granted, and indexes past the array end are ignored.
      For intCounter As Short = 0 To (Len(Trim(lstrSecuritySettings)) - 1) Step 2
        Try
          lbytSecurity(liSubSecIndex) = "1"
        Catch
        End Try
        Try
          lbytSecurity(liSubSecIndex) = lstrSecuritySettings.Substring(intCounter, 1)
        Catch
        End Try
        liSubSecIndex = liSubSecIndex + 1
      Next intCounter
      'The security byte Is detailed below
      'This serves as a reminder from the tblRole access file
      'SubSection 0 - Time/ExpenseVoucher entry screen
      'SubSection 1 - Job Billing         
      'SubSection 2 - Reverse Invoices/hold investigate Invoices indicator setting
      'SubSection 3 - Print Previous Invoices
      'SubSection 4 - Edit Memo
      'SubSection 5 - Read/Update/Delete all employee data on Time/ExpVou Entry screen
      'SubSection 6 - Email Invoices
      'SubSection 7 - Print statements
      'SubSection 8 - Change the invoice number
      'SubSection 10 - Allows user to change invoice date
      'Reset the Access level accordingly
      If lbytSecurity(0) = 0 Then
        Session("AllowRead_IR") = False
      End If
      ' Without read access, the permission message is written and the response ends.
      If Session("AllowRead_IR") = False Then
        Me.MaintainScrollPositionOnPostBack = False
        Response.Write(gs_SecurityPermissionMessage)
        Response.End()
      End If
      If lbytSecurity(1) = 0 Then
        Session("AllowUpdate_IR") = False
      End If
      If lbytSecurity(2) = 0 Then
        Session("AllowtoReverseInvs_IR") = False
      End If
      If lbytSecurity(3) = 0 Then
        Session("AllowtoPrintPrevInvs_IR") = False
      End If
      If lbytSecurity(4) = 0 Then
        Session("AllowEditMemo_IR") = False
      End If
      If lbytSecurity(5) = 0 Then
        Session("AllowRUDAllEmpData_IR") = False
      End If
      If lbytSecurity(6) = 0 Then
        Session("AllowEmailInvoices_IR") = False
      End If
      If lbytSecurity(7) = 0 Then
        Session("AllowPrintStatements_IR") = False
      End If
      If lbytSecurity(8) = 0 Then
        Session("AllowChangeInvNum_IR") = False
      End If
      If lbytSecurity(10) = 0 Then
        Session("AllowChangeInvoiceDate_IR") = False
      End If
      ' The BAS and LITE flavors always skip employee control. Other flavors convert flag 11 to
      ' Boolean, where 0 is False and any other digit is True.
      If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse _
          TimeLockRegLic.gs_ProdFlavor = "LITE" Then
        Session("giIR_SkipEmployeeControl") = True
      Else
        Session("giIR_SkipEmployeeControl") = CType(lbytSecurity(11), Boolean)
      End If
      If lbytSecurity(12) = 0 Then
        Session("AllowEditingOfPostedInvoice") = False
      End If
      If lbytSecurity(13) = 0 Then
        Session("AllowToPostInvoices_IR") = False
      End If
      If lbytSecurity(14) = 0 Then
        Session("AllowApprove_IR") = False
      End If
      If lbytSecurity(15) = 0 Then
        Session("AllowEditingofApprovedInvoice_IR") = False
      End If
      If lbytSecurity(16) = 0 Then
        Session("AllowCreateLateFeeInvoices_IR") = False
      End If
      If lbytSecurity(17) = 0 Then
        Me.ViewState("AllowToReverseDraftedInv_IR") = False
      End If
      If lbytSecurity(18) = 0 Then
        Me.ViewState("AllowToReversePostedInv_IR") = False
      End If
      If lbytSecurity(19) = 0 Then
        Me.ViewState("AllowEditNetBillAmountOnLateFee_IR") = False
      End If
      'Check BillingReg for Security Level
      lstrSecuritySettings = gf_GetSecuritySettings(SecurityModuleID.BillingFunction, UID, Session("cnGlobal"), True, False)
      lstrSecuritySettings = lstrSecuritySettings.Replace("||", "|1|").ToString.Replace("||", "|1|").Replace("||", "|1|")
      If Left(lstrSecuritySettings, 1) = "|" Then lstrSecuritySettings = Mid(lstrSecuritySettings, 2, lstrSecuritySettings.Length - 2)
      liSubSecIndex = 0
      For intCounter As Short = 0 To (Len(Trim(lstrSecuritySettings)) - 1) Step 2
        Try
          lbytSecurity(liSubSecIndex) = "1"
        Catch
        End Try
        Try
          lbytSecurity(liSubSecIndex) = lstrSecuritySettings.Substring(intCounter, 1)
        Catch
        End Try
        liSubSecIndex = liSubSecIndex + 1
      Next intCounter

      If lbytSecurity(2) = 0 Then
        Session("AllowToBill_BR") = False
      End If
    End If
  End Sub
  ''' <summary>
  ''' Shows the memo dialog only when a row is selected. Both branches register their script under
  ''' the key "Alert Message", so only one of them is emitted per request.
  ''' </summary>
  Protected Sub lnkMemo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkMemo.Click
    If gridIR.SelectedIndex < 0 Then
      Dim lstrScript As String = "<script language = Javascript> " & _
                   "BRINOMEXShowModalAlert('Invoice Review','No invoice selected'); " & _
                   "</script>"
      Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", lstrScript)
    Else
      Dim lstrScript As String = "<script language=Javascript>ShowMemoIR(); </script>"
      Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", lstrScript)
    End If
  End Sub

End Class 'InvReview
