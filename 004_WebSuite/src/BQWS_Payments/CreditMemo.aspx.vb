Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS
Namespace BQWS_Payments
Partial Public Class CreditMemo
    Inherits BasePage
    ' The details of the memo being entered, kept in the user's session: the details window
    ' (PaymentDisbursement.aspx) reads and edits the same table.
    Friend Shared Property fdt_PayDetails As DataTable
        Get
            ' Creates an empty DataTable on first read, so callers never get Nothing from this
            ' property; the columns are added later by fp_CreateDataTableForDetails, which
            ' Page_Load runs on every request before any handler touches the table.
            If HttpContext.Current.Session("CreditMemo_PayDetails") Is Nothing Then HttpContext.Current.Session("CreditMemo_PayDetails") = New DataTable
            Return HttpContext.Current.Session("CreditMemo_PayDetails")
        End Get
        Set(ByVal value As DataTable)
            ' Replaces the session copy outright; fp_GetDetails uses this to store the tables
            ' returned by the data-layer calls, so whatever object is assigned here is what the
            ' details window and SaveTEAndELDisbursements see next.
            HttpContext.Current.Session("CreditMemo_PayDetails") = value
        End Set
    End Property
    ''' <summary>
    ''' Built fresh by fp_CreatePaymentTable on each request and not kept in ViewState, so every
    ''' postback that shows invoices has to query again through fp_RetrievePaymentDetails.
    ''' </summary>
    Dim fdt_PaymentTable As DataTable
    Dim fbAllowAddNew As Boolean = True
    Dim fbInNewMode As Boolean = False
    Private sortField As String = String.Empty
    Private sortField2 As String = String.Empty
    Private Shared bToggle As Boolean
    Dim Dtemp As DataTable = Nothing
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkVoid As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPayment As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblCreditMemo As System.Web.UI.WebControls.Label
    Protected WithEvents lblReference As System.Web.UI.WebControls.Label
    Protected WithEvents lblClient_Inv_ID As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectID As System.Web.UI.WebControls.Label
    Protected WithEvents chkAutoApply As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtPaymentDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAmount As System.Web.UI.WebControls.Label
    Protected WithEvents txtReference As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListaaaa As System.Web.UI.WebControls.Image
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgbtnReference As System.Web.UI.WebControls.Image
    Protected WithEvents txtProjectID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstproject As System.Web.UI.WebControls.Image
    Protected WithEvents txtClientID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstclient As System.Web.UI.WebControls.Image
    Protected WithEvents lblReference0 As System.Web.UI.WebControls.Label
    Protected WithEvents lstbxmemo As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstbxReference As System.Web.UI.WebControls.ListBox
    Protected WithEvents txtDescCM As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShowCreditDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgbtnCreditPaymenttgrid As System.Web.UI.HtmlControls.HtmlImage
    ''' <summary>
    ''' Receives the result of GetRetainerPaymentApplied whenever a memo is selected, so client
    ''' script can read it.
    ''' </summary>
    Protected WithEvents lblJsRtn As System.Web.UI.WebControls.HiddenField
    Protected WithEvents divPreviousPayment As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents gridCmbCreditMemo As System.Web.UI.WebControls.DataGrid
    Protected WithEvents grdAppliedTo As System.Web.UI.WebControls.DataGrid
    Protected WithEvents gridP As System.Web.UI.WebControls.DataGrid
    Protected WithEvents hdnConfirm As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Cleared when an applied amount is reverted on postback and when the entry is cancelled.
    ''' </summary>
    Protected WithEvents hdnjson As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Set by fp_GetDetails to the amount typed in an invoice row just before the disbursement
    ''' details for that invoice are loaded.
    ''' </summary>
    Protected WithEvents hdnAmountAvailable As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds "True" or "False" as text; the auto-apply handler writes it and lnkSave_Click requires
    ''' it to be True before a new memo is written.
    ''' </summary>
    Protected WithEvents hdnSave As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Carries the culture's short date pattern to client script, rebuilt at the end of every
    ''' Page_Load.
    ''' </summary>
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Both data objects are created again on every request in Page_Load, and several handlers
    ''' replace them with new instances before use.
    ''' </summary>
    Protected Obj_DL_Payment As DL_Payments
    Protected Obj_BL_Payment As BL_Payments

    ''' <summary>
    ''' Order matters here: session and permission checks end the response before any database work,
    ''' the detail table gets its columns before any handler reads it, and first-load setup runs in
    ''' a fixed sequence that later steps depend on.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session ID stored at login must match the current one; on a mismatch the timeout
        ' message is written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call mdlGProc.gp_DisplaySessionTimeOutMessage("")
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If
        ' A False module permission ends the request with the permission message before any data
        ' objects are built.
        If Session("MainSecurity_Credit_Memo") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If

        Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), False)
        Obj_DL_Payment = New DL_Payments(Session("cnGlobal"), False)
        Call mdlWebUI.gp_AddGlobalClientVar(Me.Page)
        ' Runs before the IsPostBack branch because the revert call below and the details window
        ' both expect the session table to have its columns already.
        Call fp_CreateDataTableForDetails()

        If Me.IsPostBack = False Then

            ' On first load the data objects are recreated with True as the second argument,
            ' replacing the ones built just above for this request.
            Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), True)
            Obj_DL_Payment = New DL_Payments(Session("cnGlobal"), True)

            ' The autocomplete setting is read from the database only once per session; the
            ' default "0" converts to False through CBool.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
            End If
            ' The rows-per-page dropdown must be filled before any grid binding, because
            ' fp_FillGridAppliedTo and fp_RetrievePaymentDetails call CInt on its selected value.
            mdlWebUI.gp_FillNumofGridRowsDropdown(ddRows)
            ' Security runs first so that fbAllowAddNew and the other ViewState flags exist when
            ' fp_newCreditPayment checks them at the end of this block.
            Call fp_AssignSecurity()
            Call fp_CreatePaymentTable() 'Fill small grid
            Call fp_FillUnBoundCombos() 'Fill Combos and List
            Call fp_SetCustumLabels()
            ' Option 2 binds the applied-to grid to a query with WHERE 1=2, so its columns render
            ' with no rows until a memo is selected.
            Call fp_FillGridAppliedTo(2, 0)
            Call fp_AssignClientSideAttributes()
            ' Entering new mode comes last; it picks the first client and cascades to that
            ' client's projects and open invoices.
            Call fp_newCreditPayment() 'Clean fields etc.
            ViewState("SortMode") = False
        Else
            ' When the postback came from an amount-applied box in an invoice row, the session
            ' disbursement details for the event argument are reverted and the JSON hidden field
            ' is emptied.
            If Request.Form(postEventSourceID).Contains("txtAmntApp") = True Then
                Obj_DL_Payment.RevertPaymentDisbursements(fdt_PayDetails, Request.Form(postEventArgumentID))
                hdnjson.Value = ""
            End If
        End If
        ' Example: a pattern of "M/d/yyyy" becomes "m/d/yyyy" here and "m/d/yy" on the next line,
        ' giving the client a lower-case pattern with a two-digit year.
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

    Private Sub fp_SetCustumLabels()
        ' Appending an empty string makes a missing session value and an empty one both count as
        ' "no custom label", so the default header stays.
        If Session("NetBill_CustomLabel") & "" <> "" Then
            gridP.Columns(5).HeaderText = Session("NetBill_CustomLabel")
        End If
        If Session("Client_CustomLabel") & "" <> "" Then          'Alter the default label here so the user defined label will display
            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
        End If
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
            ' The column indexes here are positions in the grid markup; adding or moving columns
            ' in either grid needs these indexes to change too.
            grdAppliedTo.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"
            gridP.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"
        End If
    End Sub
    Private Sub fp_AssignClientSideAttributes()
        ' Each list box is tied to the text box whose id is passed, and the amount box is
        ' re-formatted through currencyValidate on every key release.
        lstbxmemo.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxmemo','txtMemo')")
        lstbxReference.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxReference','txtReference')")
        txtAmount.Attributes.Add("onkeyup", "javascript:document.getElementById('txtAmount').value = currencyValidate(this.value);")
    End Sub
    ''' <summary>
    ''' Builds the permission flags in ViewState: everything starts allowed, and only when security
    ''' is on and the user is not SUPERVISOR are the module 41 settings read and applied.
    ''' </summary>
    Private Sub fp_AssignSecurity()
        Dim Index As Short
        Dim Security_32 As String
        Dim SecurityPos As Short
        Dim MainLevel(7) As Byte
        Dim lblnSuperVisor As Boolean

        ' These defaults stand whenever security is off, the user is SUPERVISOR, or an exception
        ' is swallowed by the outer Catch before the flags are updated.
        ViewState("fbAllowRead") = True
        ViewState("fbAllowUpdate") = True
        ViewState("fbAllowDelete") = True
        ViewState("fbAllowPrint") = True
        ViewState("fbAllowAddNew") = True
        ViewState("fb_skipEmployeeControlCreditMemo") = True
        Try
            ' Every slot starts at 1 so that a short or partly unreadable settings string leaves
            ' the missing positions allowed.
            For SecurityPos = 0 To 7
                MainLevel(SecurityPos) = CByte("1")
            Next

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                Security_32 = mdlGProc.gf_GetSecuritySettings(41, Session("gs_UserID"), Session("cnGlobal"), True, False)
                ' Empty slots between pipes become 1; the Replace is run three times because a
                ' single pass skips overlapping pairs. Example: "|||" becomes "|1||" after one
                ' pass and "|1|1|" after the second.
                Security_32 = Security_32.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Drops the first and last characters. Example: "|1|0|1|" has length 7, so Mid
                ' from position 2 for 5 characters yields "1|0|1".
                If Left(Security_32, 1) = "|" Then Security_32 = Mid(Security_32, 2, Security_32.Length - 2)
                Index = 0

                ' Stepping by 2 reads every other character, the flags between the pipes. With
                ' "1|0|1" the positions 0, 2 and 4 give 1, 0 and 1 for slots 0, 1 and 2.
                For SecurityPos = 0 To Len(Trim(Security_32)) - 1 Step 2
                    Try
                        ' The reset to 1 keeps a non-digit flag counted as allowed, because the
                        ' CByte below then fails and is swallowed; past slot 7 both assignments
                        ' throw and are ignored.
                        MainLevel(Index) = CByte("1")
                    Catch
                    End Try
                    Try
                        MainLevel(Index) = CByte(Security_32.Substring(SecurityPos, 1))
                    Catch
                    End Try
                    Index = Index + 1
                Next

                ' A zero read flag stops the page immediately, so none of the later flags matter
                ' for such a user.
                If MainLevel(0) = 0 Then ViewState("fbAllowRead") = False
                If ViewState("fbAllowRead") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If MainLevel(1) = 0 Then
                    ViewState("fbAllowUpdate") = False
                End If
                If MainLevel(2) = 0 Then
                    ViewState("fbAllowDelete") = False
                End If
                If MainLevel(3) = 0 Then
                    ViewState("fbAllowPrint") = False
                End If
                If MainLevel(4) = 0 Then
                    ViewState("fbAllowAddNew") = False
                End If
                If MainLevel(5) = 0 Then ViewState("fb_skipEmployeeControlCreditMemo") = False
                ' In the BAS and LITE flavors the employee restriction is skipped regardless of
                ' flag 5; otherwise flag 5 alone decides it, overriding the assignment on the line
                ' above.
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    ViewState("fb_skipEmployeeControlCreditMemo") = True
                Else
                    ViewState("fb_skipEmployeeControlCreditMemo") = CBool(MainLevel(5))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fp_ApplyCustomLabels()
    End Sub
    ''' <summary>
    ''' Builds the empty invoice table and binds it at once, so gridP shows no rows until
    ''' fp_RetrievePaymentDetails adds them. Money columns are strings holding already formatted
    ''' currency.
    ''' </summary>
    Private Sub fp_CreatePaymentTable()
        fdt_PaymentTable = New DataTable

        fdt_PaymentTable.Columns.Add("ProjectID", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Inv #", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Date", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("BillAmt", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("NetBill", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Paid", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Bal", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("AmtApplied", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("ApplyTo", Type.GetType("System.Boolean"))
        fdt_PaymentTable.Columns.Add("CurrencyMulti", Type.GetType("System.String"))

        ' Retainer and discount totals are kept as numbers rather than formatted text.
        fdt_PaymentTable.Columns.Add("InvRetainerAmtApplied", Type.GetType("System.Double"))
        fdt_PaymentTable.Columns.Add("TransactionInvDiscount", Type.GetType("System.Double"))
        BindGrid(gridP, fdt_PaymentTable)
    End Sub

    Private Sub fp_FillUnBoundCombos()
        ' Clearing here means every call, including each invoice refresh from
        ' fp_RetrievePaymentDetails, wipes whatever memo and reference the user had typed.
        txtMemo.Text = "" 'We clean textboxes now because we don't want clean then when we change combos for existing payments
        txtReference.Text = ""
        Try
            ' Lists every distinct non-empty reference across all payments, not only this
            ' client's, for quick picking.
            Dim sSQL As String = "SELECT DISTINCT PayRef FROM Payment WHERE (PayRef Is Not Null AND  PayRef <> '');"
            fp_FillList(sSQL, lstbxReference, "PayRef")

            sSQL = "SELECT DISTINCT PayMemo FROM Payment WHERE (PayMemo Is Not Null AND  PayMemo <> '');"
            fp_FillList(sSQL, lstbxmemo, "PayMemo")
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Binds a list box to the rows of a single-column query, using that column as the item value;
    ''' a query failure inside gf_GetDataTable2 surfaces to the caller.
    ''' </summary>
    Private Sub fp_FillList(ByVal sSQl As String, ByVal plstbx As ListBox, ByVal plstbxDataValue As String)
        Dim Dt As DataTable

        plstbx.DataSource = Nothing

        plstbx.DataValueField = plstbxDataValue
        plstbx.DataSource = gf_GetDataTable2(Session("cnGlobal"), sSQl, True)
        plstbx.DataBind()

    End Sub

    ''' <summary>
    ''' Fills the applied-to grid: option 1 lists the transactions of the memo selected in
    ''' gridCmbCreditMemo, any other option binds an empty result. The option is stored in ViewState
    ''' so paging, sorting and row-count changes rebuild the same view.
    ''' </summary>
    Private Sub fp_FillGridAppliedTo(Optional ByVal nOption As Integer = 1, Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False, Optional ByVal psortExpression As String = "")
        Dim Dtemp As DataTable
        Dim paymentID As String
        Dim sSQL As String = String.Empty
        Try
            ViewState("nOption") = nOption
            ' With option 1 and no memo selected the query stays empty and the grid is not
            ' rebound, so it keeps whatever rows it showed before.
            If nOption = 1 Then
                If gridCmbCreditMemo.SelectedItem Is Nothing = False Then
                    ' Cell 2 of the memo grid holds the PayID that links the payment to its
                    ' transaction rows.
                    paymentID = gridCmbCreditMemo.SelectedItem.Cells(2).Text
                    sSQL = "SELECT TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionInvNum AS InvNum, "
                    sSQL = sSQL & "TransactionTable.TransactionDate AS TransDate, " & _
                        " TransactionTable.TransactionPayAmtApplied AS AmtApplied "
                    sSQL = sSQL & " FROM TransactionTable "

                    ' GUID literals differ by provider: SQL Server gets a quoted braced string,
                    ' the other provider gets the {guid {...}} form.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then   'INS 102205
                        sSQL = sSQL & "WHERE PayID='{" + paymentID.ToString + "}'" 'GUID CHANGE
                    Else
                        sSQL = sSQL & "WHERE PayID={guid {" + paymentID.ToString + "}}" 'GUID CHANGE
                    End If
                    ' Invoice number '0' marks retainer rows, which are left out of the applied-to
                    ' list.
                    sSQL = sSQL & " AND  TransactionTable.TransactionInvNum<>'0'"
                End If
            Else
                sSQL = "SELECT TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionInvNum AS InvNum, "
                sSQL = sSQL & "TransactionTable.TransactionDate AS TransDate, " & _
                " TransactionTable.TransactionPayAmtApplied AS AmtApplied "
                sSQL = sSQL & "FROM TransactionTable WHERE 1=2;"
            End If

            If sSQL <> "" Then
                ' The helper fills Dtemp with the requested page by reference; the sort helper
                ' then orders that page, defaulting to InvNum, and binds it again.
                mdlWebUI.gp_BindGridAndHandlePaging(grdAppliedTo, PageNumber, sSQL, True, CInt(ddRows.SelectedValue), True, Dtemp)
                fp_HandleGridSort(grdAppliedTo, Dtemp, psortExpression, "InvNum")
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Leaves new mode and switches the form to browsing existing memos: the invoice entry grid is
    ''' hidden, the memo list and applied-to grid are shown, and the amount becomes read-only.
    ''' </summary>
    Private Sub fp_Cancel()

        Try
            'Set view mode to false
            ViewState("fbInNewMode") = False
            lnkCancel.Enabled = False
            ' Delete and Print are re-enabled only when the stored permissions allow them; Print
            ' also loses the alert that new mode attached.
            If ViewState("fbAllowDelete") = True Then lnkDelete.Enabled = True
            If ViewState("fbAllowPrint") = True Then
                lnkPrint.Attributes.Remove("onclick")
                lnkPrint.Enabled = True
            End If
            txtProjectID.Text = ""
            ' Reloads the memo list for the current client and selects its first memo, which fills
            ' the form fields from that memo.
            fp_FillCreditMemo()
            lblProjectID.Visible = False
            lblCreditMemo.Visible = True
            imgbtnCreditPaymenttgrid.Visible = True
            imgbtnCreditPaymenttgrid.Style("visibility") = "visible"
            imgbtnCreditPaymenttgrid.Style("display") = "block"
            txtShowCreditDate.Visible = True
            txtProjectID.Visible = False
            lstproject.Visible = False
            gridP.Visible = False

            grdAppliedTo.Visible = True
            gridCmbCreditMemo.Visible = True
            chkAutoApply.Visible = False

            chkAutoApply.Enabled = False
            txtAmount.ReadOnly = True
            txtDescCM.ReadOnly = False

            ' Discards disbursement details entered for the abandoned memo; otherwise fp_AddNew
            ' would save them against the next new memo, since it reads this session table.
            If fdt_PayDetails.Rows.Count > 0 Then 'Symbol:TEandEL End
                fdt_PayDetails.Rows.Clear()
            End If

            If hdnjson.Value <> "" Then
                hdnjson.Value = ""
            End If
            ' Runs the client-change logic with new mode now off, so the applied-to grid and memo
            ' list are refreshed and the project list and first project are set up again.
            txtClientID_TextChanged(Nothing, Nothing)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the client's open invoices, optionally limited to one project, grouped by invoice and
    ''' project, and binds them to gridP with a zero applied amount on each row.
    ''' </summary>
    Private Sub fp_RetrievePaymentDetails(Optional ByVal psortExpression As String = "", Optional ByVal pPageNumber As Integer = 0)
        Dim sWhere_ClientID As String = ""
        Dim sWhere_ProjectID As String = ""
        Dim sSQL As String = ""
        Dim Dr As DataRow = Nothing
        Dim dr_New As DataRow = Nothing
        Dim Dtemp As DataTable = Nothing
        Dim iTotalRows As Integer
        Dim tempAmtApplied As Double
        ' Starts from an empty table each call so rows from an earlier query never accumulate.
        fp_CreatePaymentTable()
        fp_FillUnBoundCombos()

        Try
            If txtProjectID.Text Is Nothing = False Then
                ' A blank project means no project filter; the query then covers all of the
                ' client's projects.
                If txtProjectID.Text.Trim = "" Then 'Used in cases no project selected yet, or no IDs exist
                    sWhere_ProjectID = ""
                Else
                    ' Single quotes are doubled so names containing apostrophes still form a valid
                    ' string literal.
                    sWhere_ProjectID = " (Project.ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "') AND "
                End If

                sWhere_ClientID = sWhere_ProjectID & " (Project.ClientID = '" & txtClientID.Text.Trim.Replace("'", "''") & "')"

                sWhere_ProjectID = sWhere_ProjectID & " (Project.ClientID = '" & txtClientID.Text.Trim.Replace("'", "''") & "')"
                ' Drafts and retainer rows (invoice '0') are excluded, leaving only issued
                ' invoices.
                sWhere_ClientID = sWhere_ClientID & " AND (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0) AND TransactionTable.TransactionInvNum<>'0' "
                ' Aggregates per invoice and project: bill amounts, amounts already applied,
                ' discounts, retainer and late fees are summed; one project, pay method and client
                ' value are taken with MAX.
                sSQL = "SELECT MAX(TransactionTable.ProjectID) AS cProjectID, TransactionTable.TransactionInvNum AS " & _
                    "cTransactionInvNum, MIN(TransactionTable.InvoiceDate) AS cTransactionDate, " & _
                    "SUM(TransactionTable.TransactionInvBillAmt) AS cTransactionInvBillAmt, MAX(Payment.PayMethod) AS " & _
                     "cPayMethod, SUM(TransactionTable.TransactionPayAmtApplied) AS cTransactionPayAmtApplied, " & _
                    "SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount, " & _
                    "SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied, " & _
                    "SUM(TransactionTable.TransactionPayLateFeeRecd) AS cTransactionPayLateFeeRecd, "

                If UCase(Session("gs_DataProvider")) = "SQL" Then   'INS 102205
                    ' On SQL Server the PayID is converted to text before MAX; the other provider
                    ' takes MAX on the column directly.
                    sSQL = sSQL & "MAX(Payment.ClientID) AS cClientID, MAX(CONVERT(VARCHAR(40),TransactionTable.PayID)) AS cPayID, MAX(Project.ProjectIRate) as cProjectIRate, " 'GUID CHANGE
                Else
                    sSQL = sSQL & "MAX(Payment.ClientID) AS cClientID, MAX(TransactionTable.PayID) AS cPayID, MAX(Project.ProjectIRate) as cProjectIRate, " 'GUID CHANGE
                End If

                sSQL = sSQL & "MIN(Payment.PayRetainer) AS cPayRetainer, MAX(Project.ProjectIRateDays) AS cProjectIRateDays " & _
                    "FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) " & _
                     "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID "
                sSQL = sSQL & "WHERE ((" & sWhere_ClientID & ")) " & _
                  "GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID " & _
                  "ORDER BY TransactionTable.TransactionInvNum;"


                Dtemp = gf_GetDataTable2(Session("cnGlobal"), sSQL, True)

                If Dtemp Is Nothing = False Then
                    If Dtemp.Rows.Count > 0 Then
                        For Each Dr In Dtemp.Rows
                            Dim tAmtApplied As Double
                            ' Balance is billed minus already paid, both rounded to two places
                            ' first. Example: billed 1,200.00 and paid 450.50 give a balance of
                            ' 749.50.
                            tAmtApplied = FormatCurrency(iiif(Dr("cTransactionInvBillAmt")), 2)
                            tempAmtApplied = FormatCurrency(iiif(Dr("cTransactionPayAmtApplied")), 2)
                            tAmtApplied = tAmtApplied - tempAmtApplied
                            dr_New = fdt_PaymentTable.NewRow

                            dr_New("ProjectID") = Dr("cProjectID")
                            dr_New("Inv #") = Dr("cTransactionInvNum")
                            dr_New("Date") = CDate(Dr("cTransactionDate")).ToShortDateString
                            dr_New("BillAmt") = FormatCurrency(iiif(Dr("cTransactionInvBillAmt")), 2)
                            ' NetBill is filled with the same billed total as BillAmt.
                            dr_New("NetBill") = FormatCurrency(iiif(Dr("cTransactionInvBillAmt")), 2)
                            ' Each row starts with nothing applied and marked for applying, so
                            ' auto-apply can fill it.
                            dr_New("AmtApplied") = FormatCurrency(0, 2)
                            dr_New("ApplyTo") = True
                            dr_New("Paid") = FormatCurrency(iiif(Dr("cTransactionPayAmtApplied")), 2)
                            dr_New("Bal") = FormatCurrency(tAmtApplied, 2)
                            dr_New("InvRetainerAmtApplied") = iiif(Dr("cInvRetainerAmtApplied"))
                            dr_New("TransactionInvDiscount") = iiif(Dr("cTransactionInvDiscount"))
                            ' The first test is always true, so the row is dropped when the
                            ' absolute balance is at most 0.01. Example: billed 500.00 and paid
                            ' 499.99 leave 0.01 and the invoice is hidden; paid 499.98 leaves 0.02
                            ' and it shows.
                            If (Math.Abs(tAmtApplied) >= 0 And Math.Abs(tAmtApplied) <= 0.01) Then
                                'do nothing
                            Else
                                fdt_PaymentTable.Rows.Add(dr_New)
                            End If
                        Next
                    End If
                End If

            End If

            ' The page size follows the rows-per-page dropdown on every refresh.
            gridP.PageSize = CInt(ddRows.SelectedValue)


            iTotalRows = fdt_PaymentTable.Rows.Count

            gridP.VirtualItemCount = iTotalRows
            ' If either id is empty the method returns before binding, so gridP keeps the empty
            ' table bound by fp_CreatePaymentTable at the start.
            If txtClientID.Text = "" Or txtProjectID.Text = "" Then Return

            BindGrid(gridP, fdt_PaymentTable)

        Catch ex As Exception
            ' When the current page index has run one past the last page, for example after the
            ' row count shrank, paging restarts at the first page and the table is bound again.
            If TypeOf ex Is System.Web.HttpException AndAlso gridP.CurrentPageIndex = gridP.PageCount Then
                gridP.CurrentPageIndex = 0
                BindGrid(gridP, fdt_PaymentTable)
            End If
        Finally
            Dr = Nothing
            dr_New = Nothing
            Dtemp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Counts the full result when asked, setting the page size and virtual item count, then
    ''' fetches only the requested page. The page is bound to the grid unless the caller chooses to
    ''' bind it itself; either way it is handed back through pDT.
    ''' </summary>
    Public Sub fp_InitailizeGridPagingAttributes(ByVal pGrid As DataGrid, ByVal pCurrentPageIndex As Integer, ByVal psSQL As String, ByVal pbln_InitalizVirtCount As Boolean, ByVal pPageSize As Integer, ByVal pskipAssignDSource As Boolean, Optional ByRef pDT As DataTable = Nothing)
        'Handle paging - InitailizeGridPagingAttributes ("Snip")
        Dim adp As OleDbDataAdapter
        Dim ds As New DataSet
        Dim DTemp As DataTable
        Dim iTotalRows As Integer

        Try

            ' The whole query is run once just to count rows, which is what the grid needs to show
            ' the right number of pages.
            If pbln_InitalizVirtCount = True Then
                adp = New OleDbDataAdapter(psSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                adp.Fill(ds, "DtTemp")
                iTotalRows = ds.Tables("DtTemp").Rows.Count
                pGrid.PageSize = pPageSize
                iTotalRows = If(Not IsDBNull(iTotalRows), iTotalRows, 1)
                pGrid.VirtualItemCount = iTotalRows
            End If


            If pCurrentPageIndex = 0 Then
                pGrid.CurrentPageIndex = 0
            Else
                pGrid.CurrentPageIndex = pCurrentPageIndex
            End If

            DTemp = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), psSQL, pCurrentPageIndex, pPageSize, 10000, False)

            ' With pskipAssignDSource True the caller does the binding, as fp_FillGridAppliedTo
            ' does after sorting; otherwise the grid is bound here and left with no selection.
            If pskipAssignDSource = False Then
                BindGrid(pGrid, DTemp)

                pGrid.SelectedIndex = -1
            End If

            ' pDT keeps its reference to the table even though the local variable is cleared in
            ' Finally.
            pDT = DTemp

        Catch ex As Exception
        Finally
            DTemp = Nothing
            ds = Nothing
            adp = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Sorts a table through its default view and binds the sorted copy. An empty table is bound
    ''' as-is; without a sort expression the default field is used ascending.
    ''' </summary>
    Private Sub fp_HandleGridSort(ByVal pGrid As DataGrid, ByVal pDtempToSort As DataTable, ByVal psortExpression As String, ByVal pDefaultsortField As String, Optional ByVal pLastSortOrder As String = "Dont Save")
        Dim sAUXDIR As String = String.Empty
        If pDtempToSort.Rows.Count <= 0 Then
            pGrid.DataSource = pDtempToSort
            pGrid.DataBind()
            Return
        End If

        Dim dv As DataView = pDtempToSort.DefaultView

        dv.Sort = pDefaultsortField & " ASC "
        pLastSortOrder = pDefaultsortField & " ASC " 'default sort

        If psortExpression <> "" Then
            dv.Sort = ""
            ' Direction alternates per click through a ViewState flag. On the first click the flag
            ' is unset, CBool gives False, and the sort is DESC; the flag then flips so the next
            ' click sorts ASC.
            If CBool(ViewState("blnToggle")) = True Then
                dv.Sort = psortExpression & " ASC "
                pLastSortOrder = psortExpression & " ASC " 'sort on the clicked column
            Else
                dv.Sort = psortExpression & " DESC "
                pLastSortOrder = psortExpression & " DESC " 'sort on the clicked column
            End If
            ViewState("blnToggle") = Not CBool(ViewState("blnToggle")) 'toggle direction
        End If
        ' ToTable makes a sorted copy, since binding the original table would ignore the view's
        ' order.
        pDtempToSort = dv.ToTable
        BindGrid(pGrid, pDtempToSort)
    End Sub
    ''' <summary>
    ''' Rebinds a grid to a table. When the grid showed at most one item on a page after the first,
    ''' the page index is stepped back one; for example, removing the only row on page 3 shows page
    ''' 2.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)

        grid.DataSource = Nothing
        grid.DataSource = pTable
        ' Items.Count still refers to the previous binding at this point, which is why it shows
        ' whether the old page is about to go empty.
        If Not grid Is Nothing AndAlso grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then grid.CurrentPageIndex -= 1 'If we have less than the current page
        If pTable Is Nothing = False Then
            grid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' The table lives in the session, so its columns are added once and later requests return at
    ''' the first line.
    ''' </summary>
    Private Sub fp_CreateDataTableForDetails()
        If fdt_PayDetails IsNot Nothing AndAlso fdt_PayDetails.Columns.Count > 0 Then Exit Sub

        'Add columns
        fdt_PayDetails.Columns.Add("Date", Type.GetType("System.DateTime"))
        fdt_PayDetails.Columns.Add("ProjectID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("EmployeeID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("ActExpID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("Description", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("Amount", Type.GetType("System.Double"))

        fdt_PayDetails.Columns.Add("Paid", Type.GetType("System.Double"))

        fdt_PayDetails.Columns.Add("Balance", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("AmountApplied", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Apply", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Type", Type.GetType(" System.String"))
        fdt_PayDetails.Columns.Add("Inv #", Type.GetType("System.String"))
        ' The ID column is a Guid, matching the PayID and TransactionID keys used elsewhere on
        ' this page.
        fdt_PayDetails.Columns.Add("ID", Type.GetType("System.Guid"))
        fdt_PayDetails.Columns.Add("PreviousApplied", Type.GetType("System.Double"))
    End Sub

    ''' <summary>
    ''' Loads disbursement details for one invoice row. It requires update permission, a flavor
    ''' other than LITE, a ticked row, an enabled amount box and an applied amount above zero.
    ''' </summary>
    Private Sub fp_GetDetails(ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If ViewState("fbAllowUpdate") = False Then Exit Sub

        'Symbol:TEandEL Start
        If TimeLockRegLic.gs_ProdFlavor = "LITE" Then Exit Sub
        Try
            If CType(e.Item.FindControl("chkSel"), CheckBox).Checked = True Then

                ' These cell positions follow the gridP markup; converting cell text to Double
                ' throws on non-numeric text, and the Catch below then skips the row without
                ' telling the user.
                Dim ProId As String = e.Item.Cells(2).Text.Trim
                Dim InvNum As String = e.Item.Cells(3).Text
                Dim BillAmt As Double = e.Item.Cells(5).Text
                Dim NetBill As Double = e.Item.Cells(6).Text
                Dim Retainer As Double = e.Item.Cells(11).Text
                Dim PaidAmt As Double = e.Item.Cells(12).Text
                If txtAmount.Enabled Then
                    ' An empty applied amount becomes "0" so the numeric comparison below does not
                    ' fail on empty text.
                    If CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "" Then CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "0"
                    If CType(e.Item.FindControl("txtAmntApp"), TextBox).Text > 0 Then
                        ' The applied amount is passed to the client before the details are loaded
                        ' and the paid column is recomputed against net bill, bill amount,
                        ' retainer and paid amount.
                        hdnAmountAvailable.Value = CType(e.Item.FindControl("txtAmntApp"), TextBox).Text.Trim
                        fdt_PayDetails = Obj_DL_Payment.GetTEandELDetails(fdt_PayDetails, InvNum, ProId)
                        fdt_PayDetails = Obj_DL_Payment.UpdatePaidColumn(fdt_PayDetails, NetBill, BillAmt, Nothing, False, Retainer, PaidAmt, InvNum, ProId)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub gridP_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridP.ItemCommand
        ' Only the View_Details command is handled; other commands from gridP do nothing here.
        If e.CommandName = "View_Details" Then 'Symbol:TEandEL
            fp_GetDetails(e)
        End If
    End Sub

    Private Sub gridP_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridP.ItemDataBound
        ' Add Attributes to CheckBoxes
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                ' The details icon starts hidden on every row; it becomes visible through the
                ' onchange script below or when auto-apply fills a row.
                If e.Item.FindControl("imgDetails") IsNot Nothing Then CType(e.Item.FindControl("imgDetails"), ImageButton).Style.Add("visibility", "hidden") 'to hide details picture

                If e.Item.FindControl("txtAmntApp") IsNot Nothing Then CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")

                ' The onchange script receives the text of cell 7 and cell 3 of the row as bound
                ' here.
                If e.Item.FindControl("txtAmntApp") IsNot Nothing Then CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onchange", "javascript:ShowDetailsIcon('CreditMemo','" & e.Item.Cells(7).Text & "');ShowConfirmation(this,'" & e.Item.Cells(3).Text & "');")
        End Select
    End Sub

    Private Sub gridP_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridP.PageIndexChanged
        ' Because the invoice table is not kept between requests, changing page queries the
        ' invoices again.
        gridP.CurrentPageIndex = e.NewPageIndex
        fp_RetrievePaymentDetails()
        gridP.SelectedIndex = -1
    End Sub

    Private Sub gridP_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridP.SortCommand
        Try
            ' The sort expression is recorded in ViewState along with a flag that a sort is
            ' active.
            sortField2 = e.SortExpression

            fp_RetrievePaymentDetails(e.SortExpression)
            gridP.SelectedIndex = -1

            ViewState("SortMode") = True
            ViewState("LastSortExpression") = e.SortExpression
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Converts a database value to a number: DBNull and empty text give 0, anything else goes
    ''' through CDbl. If CDbl throws, the Catch leaves the result as Nothing. Example: "12.5" gives
    ''' 12.5.
    ''' </summary>
    Private Function iiif(ByVal ob As Object) As Object
        Try
            If ob Is DBNull.Value Then
                iiif = 0
                Exit Function
            End If
            If CStr(ob) = "" Then
                iiif = 0
                Exit Function
            End If
            iiif = CDbl(ob)
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' The text counterpart: DBNull and empty give String.Empty, any other value is returned
    ''' through CStr.
    ''' </summary>
    Private Function iiifStr(ByVal ob As Object) As Object
        Try
            If ob Is DBNull.Value Then

                iiifStr = String.Empty
                Exit Function
            End If
            If CStr(ob) = "" Then
                iiifStr = String.Empty
                Exit Function
            End If
            iiifStr = CStr(ob)
        Catch ex As Exception
        End Try

    End Function

    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        ' Any project change reloads the open invoices for the client and project now in the
        ' boxes.
        fp_RetrievePaymentDetails()
    End Sub

    ''' <summary>
    ''' Called both by the text box and directly with Nothing arguments. In browse mode it refreshes
    ''' the applied-to grid and memo list; in every mode it rebuilds the project list, clears the
    ''' project and selects the first project, which reloads invoices.
    ''' </summary>
    Protected Sub txtClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClientID.TextChanged
        If ViewState("fbInNewMode") = False Then
            fp_FillGridAppliedTo(1, 0)
            fp_FillCreditMemo()
        End If
        fp_CreateAjaxSessionForProjects()

        txtProjectID.Text = ""
        ' If the client has no projects, the project stays blank and the invoice grid is not
        ' refreshed here.
        If IsNothing(Session("CreditMemoProjects")) = False AndAlso CType(Session("CreditMemoProjects"), DataTable).Rows.Count > 0 Then
            txtProjectID.Text = CType(Session("CreditMemoProjects"), DataTable).Rows(0).Item(0)
            txtProjectID_TextChanged(Nothing, Nothing)
        End If


    End Sub
    ''' <summary>
    ''' Stores the client list in the session under the key that the autocomplete script names, so
    ''' the key string here and in the onkeyup handler must stay identical.
    ''' </summary>
    Private Sub fp_CreateAjaxSessionForClients()
        Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), False)
        Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper

        Obj_BL_Payment.SkipEmployeeControl = ViewState("fb_skipEmployeeControlCreditMemo")
        Obj_BL_Payment.ShowActiveOnly = False
        Session("CreditMemoClients") = Obj_BL_Payment.GetClients

        'Now Create autocomplete boxes attributes, must be done in any search page to work on Firefox
        txtClientID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CreditMemoClients',true)")
        txtClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientID')")
        txtClientID.Attributes.Add("autocomplete", "off")

        ' The full-list popup receives the employee-restriction flag in its query string, so the
        ' popup applies the same restriction as the session list.
        lstclient.Attributes.Add("onclick", "javascript:GetFullList('txtBx=5&ReqObj=&reqtextbxName=txtClientID&CRul=True&flts=False&SkipEmployeeControl=" & ViewState("fb_skipEmployeeControlCreditMemo") & "&ShowActiveClientsOnly=False&Submit=true','divFullList','txtClientID');")

    End Sub

    ''' <summary>
    ''' Same pattern as the client list, but for the projects of the client now in txtClientID; it
    ''' must run again whenever the client changes.
    ''' </summary>
    Private Sub fp_CreateAjaxSessionForProjects()
        Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), False)
        Obj_BL_Payment.ClientID = txtClientID.Text

        Obj_BL_Payment.RetrieveClientProjects = True
        Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper

        Obj_BL_Payment.SkipEmployeeControl = ViewState("fb_skipEmployeeControlCreditMemo")
        Obj_BL_Payment.ShowActiveOnly = False


        Session("CreditMemoProjects") = Obj_BL_Payment.GetProjects
        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CreditMemoProjects',true)")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        txtProjectID.Attributes.Add("autocomplete", "off")

        ' After a pick from the full list, the hidden HdnDoPostBack field is set to 1, and the
        ' onfocus handler added below then posts back from the project box so the chosen project
        ' reaches the server.
        lstproject.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=False&CLPS=True&status=0&SkipEmployeeControl=" & ViewState("fb_skipEmployeeControlCreditMemo") & "&ClntID='+escape('" & txtClientID.Text & "'),'divFullList','txtProjectID');document.getElementById('HdnDoPostBack').value=1")

        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('HdnDoPostBack').value==1) __doPostBack('txtProjectID','');")

    End Sub

    ''' <summary>
    ''' Loads the client's payments with method '3', the value fp_AddNew writes for new memos, into
    ''' the memo grid, then selects the first one so the form shows it.
    ''' </summary>
    Private Sub fp_FillCreditMemo(Optional ByVal pPageNumber As Integer = 0) ' Credit Memo Grid
        Dim sSQL As String
        Dim Dr As DataRow
        ' isVoid is returned as a constant 0 from the query.
        sSQL = "SELECT  Payment.PayDate, Payment.PayAmt, Payment.PayRef, Payment.PayMemo, 0 as isVoid , Payment.PayID " & _
                      "FROM Payment " & _
                      "WHERE (((Payment.ClientID)='" & txtClientID.Text.Replace("'", "''") & "') AND ((Payment.PayMethod)='3'));" 'Missing Criteria if a payment is void

        Dim dt As New DataTable

        With dt
            ' PaymentID is a running number 1, 2, 3 in query order, not a database key; PayID is
            ' the key the other methods read from cell 2.
            .Columns.Add("PaymentID", Type.GetType("System.Double"))
            .Columns.Add("PayID", Type.GetType("System.Guid"))
            .Columns.Add("PayDate", Type.GetType("System.DateTime"))
            .Columns.Add("PayAmt", Type.GetType("System.Double"))
            .Columns.Add("PayRef", Type.GetType("System.String"))
            .Columns.Add("PayMemo", Type.GetType("System.String"))
            .Columns.Add("isVoid", Type.GetType("System.Double"))
        End With
        Dim nCount As Integer = 0
        Try
            Dim tDTTemp As DataTable = gf_GetDataTable2(Session("cnGlobal"), sSQL, True)
            If tDTTemp Is Nothing = False AndAlso tDTTemp.Rows.Count > 0 Then
                For Each Dr In tDTTemp.Rows
                    nCount = nCount + 1
                    Dim NewRow As DataRow = dt.NewRow
                    NewRow("PaymentID") = nCount
                    NewRow("PayID") = Dr("PayID")
                    NewRow("PayDate") = Dr("PayDate")
                    NewRow("PayAmt") = Dr("PayAmt")
                    NewRow("PayRef") = Dr("PayRef") & ""
                    NewRow("PayMemo") = Dr("PayMemo") & ""
                    NewRow("isVoid") = Dr("isVoid") & ""
                    dt.Rows.Add(NewRow)
                Next
            End If

            gridCmbCreditMemo.DataSource = dt 'Symbol:VirtualPaging
            gridCmbCreditMemo.DataBind()

            ' With an empty list nothing is selected and the form fields keep their earlier
            ' values.
            If gridCmbCreditMemo.Items.Count > 0 Then
                gridCmbCreditMemo.SelectedIndex = 0
                gridCmbCreditMemo_SelectedIndexChanged(Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Unlike most handlers on this page, a failure here goes to the shared exception
            ' handler instead of being swallowed.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to entering a new memo: the memo list and applied-to grid are hidden, the
    ''' invoice grid is shown, fields are cleared, the date is set to today, and the first client is
    ''' picked so its projects and invoices load.
    ''' </summary>
    Private Sub fp_newCreditPayment()
        ViewState("fbInNewMode") = True 'View/Edit mode
        lnkCancel.Enabled = True

        lnkDelete.Enabled = False
        ' Print is disabled in new mode, and its click shows how to reach printing from the memo
        ' list instead.
        lnkPrint.Attributes.Add("onclick", "javascript:alert('To print an existing Credit memo,click on the Cancel button and then select the Credit Memo from the list.')")
        lnkPrint.Enabled = False
        txtProjectID.Visible = True
        lstproject.Visible = True
        txtShowCreditDate.Visible = False

        gridCmbCreditMemo.Visible = False
        chkAutoApply.Visible = True

        ' The client list must be in the session before the first client is read from it below.
        fp_CreateAjaxSessionForClients()
        lblProjectID.Visible = True
        lblCreditMemo.Visible = False
        chkAutoApply.Visible = True

        gridP.Visible = True

        grdAppliedTo.Visible = False
        imgbtnCreditPaymenttgrid.Style("visibility") = "hidden"
        imgbtnCreditPaymenttgrid.Style("display") = "none"

        lnkDelete.Enabled = False
        txtMemo.Text = ""
        txtReference.Text = ""
        txtDescCM.Text = ""
        txtAmount.Text = ""
        txtAmount.ReadOnly = False
        txtAmount.Focus()
        ' Today is converted to text using the current culture's date format.
        txtPaymentDate.Text = Today
        txtClientID.Text = "" 'Symbol:TEandEL
        txtProjectID.Text = "" 'Symbol:TEandEL
        fp_CreatePaymentTable()

        ' Inputs are enabled only with add permission; without it the user can still see the form
        ' but cannot type an amount.
        If ViewState("fbAllowAddNew") = True Then
            chkAutoApply.Enabled = True
            txtAmount.Enabled = True
            lstbxmemo.Enabled = True
            lstbxReference.Enabled = True
            txtMemo.ReadOnly = False
            txtDescCM.ReadOnly = False
        End If

        ' Both ids were cleared just above, so the first client in the session list is chosen and
        ' the client-change cascade fills projects and invoices.
        If txtClientID.Text.Trim = "" And txtProjectID.Text.Trim = "" Then
            If IsNothing(Session("CreditMemoClients")) = False Then
                If CType(Session("CreditMemoClients"), DataTable).Rows.Count > 0 Then
                    txtClientID.Text = CType(Session("CreditMemoClients"), DataTable).Rows(0).Item(0)
                    txtClientID_TextChanged(Nothing, Nothing)
                End If
            End If
        Else
            txtClientID_TextChanged(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Validates the entered amount, then spreads it across the invoice rows in grid order, filling
    ''' each balance until the amount runs out; unticking reloads the invoices and so clears every
    ''' applied amount.
    ''' </summary>
    Private Sub chkAutoApply_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoApply.CheckedChanged
        Dim i As Integer
        Dim dMaxValues() As Double
        Dim dPaymentAmount As Double  'this is the total amount user wants to apply

        Try 'chkAutoApply has been checked
            ViewState("SortMode") = False
            If chkAutoApply.Checked = True Then
                ' With no invoice rows there is nothing to apply, so the tick is left as is and
                ' the method ends.
                If gridP.Items.Count < 1 Then
                    Exit Sub '-- doen not put any payemnt amount when no InvoiceNumber
                End If
                ' A blank or zero amount unticks the box and returns focus to the amount;
                ' non-numeric text raises InvalidCastException, which the Catch handles the same
                ' way.
                If txtAmount.Text = "" Or CType(txtAmount.Text, Double) = 0 Then '-- 17668 31may2008
                    chkAutoApply.Checked = False
                    txtAmount.Focus()
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            If ex.GetType.Name = "InvalidCastException" Then
                chkAutoApply.Checked = False
                txtAmount.Focus()
                Exit Sub
            End If
        End Try


        Try
            If chkAutoApply.Checked = True Then
                dPaymentAmount = mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtAmount.Text)
                ' One slot per rendered row holds that row's balance, the most it can take.
                ReDim dMaxValues(gridP.Items.Count - 1)

                If dPaymentAmount > 0 Then txtAmount.Text = FormatCurrency(dPaymentAmount, mdlGProc.gs_DecimalPlacesForAmounts)
                For i = 0 To gridP.Items.Count - 1
                    ' Only rows whose cell 9 reads True take part; their cell 7 balance is the
                    ' cap.
                    If gridP.Items(i).Cells(9).Text = True Then
                        dMaxValues(i) = CType(gridP.Items(i).Cells(7).Text, Double)
                        If dPaymentAmount > 0 Then
                            CType(gridP.Items(i).FindControl("chkSel"), CheckBox).Checked = True
                            CType(gridP.Items(i).FindControl("chkSel"), CheckBox).Enabled = False
                            ' Example: 1,000.00 over balances 600, 300 and 250 applies 600 (400
                            ' left), 300 (100 left), then 100, leaving the third balance at 150.
                            If dPaymentAmount >= dMaxValues(i) Then
                                CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text = FormatCurrency(dMaxValues(i), mdlGProc.gs_DecimalPlacesForAmounts)
                                ' When the full balance is applied, the shown balance becomes
                                ' applied minus applied, which is zero.
                                gridP.Items(i).Cells(7).Text = FormatCurrency(CType(CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text, Double) - CType(CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text, Double), 2) 'txtAmntApp.Text=Amount Applied Bal=Old balance - amount applied
                                CType(gridP.Items(i).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "visible")

                            Else
                                CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text = FormatCurrency(dPaymentAmount, mdlGProc.gs_DecimalPlacesForAmounts)
                                ' A partial apply reduces the balance by what is left; -1 as the
                                ' digit count uses the regional default.
                                gridP.Items(i).Cells(7).Text = FormatCurrency(CType(gridP.Items(i).Cells(7).Text, Double) - dPaymentAmount, -1)
                                CType(gridP.Items(i).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "visible")
                            End If
                        End If
                        ' The cap is subtracted even when it exceeds what was left, so the
                        ' remainder turns negative and later rows are skipped by the
                        ' dPaymentAmount > 0 test.
                        dPaymentAmount = dPaymentAmount - dMaxValues(i)

                    End If
                Next
                ' A positive remainder means the amount exceeds all open balances. Example:
                ' 1,200.00 over 600, 300 and 250 leaves 50, so the tick is removed, saving is
                ' blocked and the invoices are reloaded.
                If dPaymentAmount > 0 Then
                    chkAutoApply.Checked = False
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','The Credit Amount is more than balance on open invoice(s).'); </script>")
                    hdnSave.Value = False
                    txtAmount.Focus()
                    fp_RetrievePaymentDetails()
                Else
                    hdnSave.Value = True
                End If
            Else
                fp_RetrievePaymentDetails()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Sums the applied amounts typed in every rendered invoice row, keeps the total in ViewState
    ''' and returns it; any conversion failure returns 0.
    ''' </summary>
    Private Function ff_calTotalAmt() As Double
        Dim iCount As Integer
        Dim dValTotal As Double
        Try
            For iCount = 0 To gridP.Items.Count - 1
                dValTotal = dValTotal + CType(mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(gridP.Items(iCount).FindControl("txtAmntApp"), TextBox).Text), Double)
            Next
            ViewState("fliTotAmount") = dValTotal
        Catch ex As Exception
            ff_calTotalAmt = 0
            Exit Function
        End Try
        ff_calTotalAmt = ViewState("fliTotAmount")
    End Function
    ''' <summary>
    ''' Writes a new memo: one Payment row, then one TransactionTable row per invoice with a nonzero
    ''' applied amount, each pushed into the AR records, then the session disbursement details.
    ''' Afterward lists and invoices are refreshed and the fields are cleared.
    ''' </summary>
    Private Function fp_AddNew() As Boolean
        Dim bLocSched As Short
        Dim bAutoNum As String
        Dim rs_Payment As DataSet
        Dim rs_PaymentTemp As DataSet
        Dim rs_Trans As DataSet
        Dim rs_Project As DataSet
        Dim ADP_AR As OleDbDataAdapter
        Dim ADP_Project As OleDbDataAdapter
        Dim i As Integer
        Dim iRowToAdd As Short
        Dim iColCounter As Short
        Dim Dr As DataRow
        Dim newAmount As String
        Dim nPayID As Guid
        Dim NewPayId As Guid
        Dim strSQL As String
        Dim bTotalDepositAmount As Decimal
        Dim Project_AR As String

        Dim ADP_Payment As OleDbDataAdapter

        Try
            ' A zero amount writes nothing, but the refresh and clearing after this block still
            ' run and the method returns True.
            If CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtAmount.Text)) <> 0 Then

                newAmount = txtAmount.Text

                NewPayId = Guid.NewGuid

                nPayID = Guid.NewGuid
                rs_Payment = New DataSet
                rs_Trans = New DataSet
                rs_Project = New DataSet
                rs_PaymentTemp = New DataSet

                ' Method '3' is the value fp_FillCreditMemo filters on, so new memos show up in
                ' the memo list.
                bAutoNum = "3"
                ' WHERE 1=2 returns no rows but gives the adapter the table schema, which the
                ' command builder needs to generate the INSERT.
                strSQL = "SELECT Payment.* FROM Payment Where 1 = 2;"
                ADP_Payment = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                Dim cmdBldr As New OleDbCommandBuilder(ADP_Payment)

                ADP_Payment.Fill(rs_Payment, "rsPayment")
                Dr = rs_Payment.Tables("rsPayment").NewRow()

                Dr("PayID") = nPayID
                Dr("PayDate") = Me.txtPaymentDate.Text
                Dr("PayMethod") = bAutoNum

                If txtReference.Text <> "" Then Dr("PayRef") = txtReference.Text
                If txtMemo.Text <> "" Then Dr("PayMemo") = txtMemo.Text
                ' bLocSched is not assigned anywhere above, so PayRetainer receives its default
                ' value 0.
                Dr("PayRetainer") = bLocSched
                Dr("ClientID") = txtClientID.Text + ""


                Dr("PayLastModifiedOn") = FormatDateTime(Now(), DateFormat.ShortDate)
                Dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                Dr("PayAmt") = CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtAmount.Text))
                Try
                    If txtDescCM.Text <> "" Then Dr("PayNotes") = mdlGProc.CRTF2Text(txtDescCM.Text) + "" 'Symbol:CRTF2Text
                Catch
                End Try

                rs_Payment.Tables("rsPayment").Rows.Add(Dr)

                ' The payment is inserted first so that the transaction rows written below can
                ' refer to its PayID.
                ADP_Payment.Update(rs_Payment, "rsPayment")

                Dim slogToSave As String = txtClientID.Text & ":" & txtProjectID.Text & ":" & txtAmount.Text 'Symbol:Log
                Dim nPayTableID As Guid = Dr("PayID") 'Symbol:Log

                strSQL = "SELECT * FROM TransactionTable "
                ' The retainer rows of the project are loaded only to give the adapter a schema
                ' and an INSERT command; Update sends only rows added afterward.
                strSQL = strSQL & "WHERE ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "' AND TransactionInvNum = '0';"
                ADP_AR = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                Dim cmdBldr_AR As New OleDbCommandBuilder(ADP_AR)

                ADP_AR.Fill(rs_Trans, "Transaction")

                Dim AP_Cmd As New OleDbCommandBuilder(ADP_Project)

                ' iRowToAdd is set to 0 here, so the Select below takes the per-invoice branch.
                iRowToAdd = 0 'Was txtNumRows.value - 1
                'Insert a RetainerTransaction record with a client name
                Select Case iRowToAdd
                    Case -1
                        Dr = rs_Trans.Tables("Transaction").NewRow

                        Dr("TransactionID") = NewPayId
                        Dim NewTranId As Guid = Dr("TransactionID") 'Symbol:Log
                        Dr("TransactionDate") = FormatDateTime(Now(), DateFormat.ShortDate)
                        If txtProjectID.Text = "" Then
                            Dr("ProjectID") = "{CLIENT RETAINER}"
                        Else
                            Dr("ProjectID") = txtProjectID.Text.Trim
                        End If

                        Dr("TransactionInvSendBillFlag") = "B"
                        Dr("TransactionInvNum") = "0"

                        Dr("PayID") = nPayTableID

                        Dr("TransactionPayAmtApplied") = CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtAmount.Text))
                        Dr("PaymentDate") = txtPaymentDate.Text
                        Dr("PaymentMethod") = bAutoNum
                        Dr("ClientID") = Trim(txtClientID.Text)
                        Dr("TransactionJointInv") = 0
                        Dr("TransactionManInv") = 0

                        Dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                        Dr("EmployeeID") = Session("gs_UserID")
                        Dr("IsDraft") = 0

                        rs_Trans.Tables("Transaction").Rows.Add(Dr)

                        ADP_AR.Update(rs_Trans, "Transaction")

                        Call mdlAP.gp_InsertPaymentsIntoAR(Dr("TransactionID").ToString, False, False, Nothing)


                        'INS START 18381 (06/05/2008)
                        'Update the project table :- ProjectConRetainer 
                        bTotalDepositAmount = 0.0
                        With rs_Trans.Tables("Transaction")
                            For i = 0 To .Rows.Count - 1
                                bTotalDepositAmount = bTotalDepositAmount + .Rows(i).Item("TransactionPayAmtApplied")
                            Next
                        End With
                        'Apply payment to the project
                        Project_AR = "Active"


                        strSQL = "SELECT * FROM Project WHERE ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "';"
                        ADP_Project = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                        AP_Cmd = New OleDbCommandBuilder(ADP_Project)
                        ADP_Project.Fill(rs_Project, "rsProject")
                        ADP_Project.Dispose()
                        With rs_Project.Tables("rsProject")
                            If .Rows.Count > 0 Then
                                .Rows(0).Item("ProjectConRetainer") = bTotalDepositAmount

                                Project_AR = .Rows(0).Item("ProjectStatus")
                                strSQL = "UPDATE Project SET " _
                                        & "ProjectConRetainer=" & bTotalDepositAmount & " WHERE " _
                                        & "ProjectID = '" & .Rows(0).Item("ProjectID") & "';"

                                gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                            End If
                        End With
                        'INS END 18381

                        'INS START 31668 (07/03/2009) Adjuct project retainer for phase projects
                        strSQL = "SELECT * FROM Project WHERE ProjectIsPhase = -1 AND  ParentProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "';"
                        ADP_Project = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                        ADP_Project.Fill(rs_Project, "PhaseProjectTable")
                        ADP_Project.Dispose()
                        Dim sPhasePercent As String
                        With rs_Project.Tables("PhaseProjectTable")
                            If .Rows.Count > 0 Then
                                For i = 0 To .Rows.Count - 1
                                    If IsDBNull(.Rows(i).Item("PhasePercent")) Then
                                        sPhasePercent = 0
                                    Else
                                        sPhasePercent = .Rows(i).Item("PhasePercent")
                                    End If
                                    .Rows(i).Item("ProjectConRetainer") = (bTotalDepositAmount) * (CDbl(sPhasePercent) / 100)
                                Next
                                ADP_Project.Update(rs_Project, "PhaseProjectTable")
                            End If
                        End With
                        'INS END 31668
                    Case 0
                        ' Loops over the rendered invoice rows; rows left at zero get no
                        ' transaction.
                        For iColCounter = 0 To gridP.Items.Count - 1

                            If CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(gridP.Items(iColCounter).FindControl("txtAmntApp"), TextBox).Text)) <> 0 Then
                                Dr = rs_Trans.Tables("Transaction").NewRow
                                Dr("TransactionID") = Guid.NewGuid
                                Dim NewTranId As Guid = Dr("TransactionID") 'Symbol:Log
                                Dr("TransactionDate") = FormatDateTime(Now(), DateFormat.ShortDate)
                                ' Project, invoice number and invoice date come from cells 2, 3
                                ' and 4 of the row, keeping the original invoice date on the new
                                ' transaction.
                                Dr("ProjectID") = gridP.Items(iColCounter).Cells(2).Text

                                Dr("TransactionInvSendBillFlag") = "B"
                                Dr("TransactionInvNum") = gridP.Items(iColCounter).Cells(3).Text

                                Dr("PayID") = nPayTableID

                                Dr("TransactionPayAmtApplied") = iiif(CType(gridP.Items(iColCounter).FindControl("txtAmntApp"), TextBox).Text)
                                Dr("TransactionPayLateFeeRecd") = 0
                                Dr("PaymentDate") = txtPaymentDate.Text
                                Dr("PaymentMethod") = bAutoNum
                                Dr("TransactionJointInv") = 0
                                Dr("TransactionManInv") = 0
                                Dr("ClientID") = Trim(txtClientID.Text)
                                'show the original date of the invoice
                                'instead of the payment date in the transaction table
                                Dr("InvoiceDate") = gridP.Items(iColCounter).Cells(4).Text
                                Dr("EmployeeID") = Session("gs_UserID")

                                Dim ConnObj As OleDbConnection = HttpContext.Current.Session("cnGlobal")
                                ' Account IDs are copied from the project when present; a missing
                                ' project falls back to the default AR and undeposited-funds
                                ' accounts.
                                Dim dtproject As DataTable = gf_GetDataTable2(ConnObj, "SELECT  ARAccountID,IncomeAccountID FROM PROJECT WHERE ProjectID='" & Dr("ProjectID").ToString.Replace("'", "''") & "';", True)
                                If dtproject IsNot Nothing AndAlso dtproject.Rows.Count > 0 Then
                                    If Not IsDBNull(dtproject(0)("ARAccountID")) Then Dr("ARAccountID") = dtproject(0)("ARAccountID")
                                    If Not IsDBNull(dtproject(0)("IncomeAccountID")) Then Dr("IncomeAccountID") = dtproject(0)("IncomeAccountID")
                                Else
                                    Dr("ARAccountID") = mdlGProc.cARAccount
                                    Dr("IncomeAccountID") = mdlGProc.cUnDepositedFundAccount
                                End If
                                dtproject = Nothing
                                Try
                                    ' Reference numbers are taken from the highest values already
                                    ' stored for the same invoice; a failure leaves both columns
                                    ' unset.
                                    Dr("ReferenceNum") = gf_ExecuteQueryScalar("SELECT MAX(ReferenceNum) FROM TransactionTable WHERE TransactionInvNum = '" & gridP.Items(iColCounter).Cells(3).Text.Trim.Replace("'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
                                    Dr("RFNumber") = gf_ExecuteQueryScalar("SELECT MAX(RFNumber) FROM TransactionTable WHERE TransactionInvNum = '" & gridP.Items(iColCounter).Cells(3).Text.Trim.Replace("'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
                                Catch ex2 As Exception
                                End Try

                                Dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                                rs_Trans.Tables("Transaction").Rows.Add(Dr)

                                ' Update runs per row; rows already sent are accepted by the
                                ' previous Update, so each call inserts only the row just added.
                                ADP_AR.Update(rs_Trans, "Transaction")
                                Call mdlAP.gp_InsertPaymentsIntoAR(Dr("TransactionID").ToString, False, False, Nothing)

                                'TEMPORARY TO FIX AMT APPLIED -- MAY HAVE TO UPDATE ANOTHER TABLE
                                strSQL = "UPDATE TransactionTable SET " _
                                        & "TransactionInvSendBillFlag = 'B' WHERE "

                                ' Rows of this invoice without a PayID get the 'B' send-bill flag.
                                strSQL = strSQL _
                                    & "(TransactionInvNum = '" & gridP.Items(iColCounter).Cells(3).Text.Replace("'", "''") & "' AND " _
                                    & "PayID IS Null);"
                                gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                            End If
                        Next
                End Select

                If cmdBldr_AR IsNot Nothing Then cmdBldr_AR.Dispose()
                If AP_Cmd IsNot Nothing Then AP_Cmd.Dispose()

                ' Saves the disbursement details from the session against the payment's ID;
                ' details entered for invoices before this point are stored with this memo.
                Obj_DL_Payment.SaveTEAndELDisbursements(fdt_PayDetails, nPayID.ToString)
            End If

            fp_FillUnBoundCombos()
            ' Reloading invoices also clears memo and reference through fp_FillUnBoundCombos, and
            ' invoices now fully paid drop out of the grid.
            fp_RetrievePaymentDetails()

            txtMemo.Text = ""
            txtReference.Text = ""
            txtDescCM.Text = ""
            txtAmount.Text = 0
            Return True
        Catch ex As Exception
            ' The shared handler reports the failure; rows written before the exception are not
            ' removed.
            mdlGProc.gp_ExceptionHandler(ex, True, "")
            '"* Payment Failed, Invalid Data cannot transfer.

            Return False

        End Try

    End Function


    Private Sub fp_CreateNewCreditMemo()

        Try
            ' The success message is shown only when fp_AddNew returns True.
            If fp_AddNew() = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Payment recorded successfully!','MID'); </script>")
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Updates the selected memo's date and, only when not blank, its memo, reference and notes;
    ''' the amount and applied rows are not changed. The statement runs only with update permission.
    ''' </summary>
    Private Sub fp_UpdateData()
        Dim paymentID As String
        Dim tempSQL As String
        Try

            If Not txtClientID.Text Is Nothing And Not gridCmbCreditMemo.SelectedItem Is Nothing Then
                paymentID = gridCmbCreditMemo.SelectedItem.Cells(2).Text

                If UCase(Session("gs_DataProvider")) = "SQL" Then   'INS 102205
                    ' The date is written in US form, quoted for SQL Server and wrapped in # for
                    ' the other provider.
                    tempSQL = "UPDATE Payment SET PayDate='" & mdlGProc.MakeUSDATE(CType(txtPaymentDate.Text, Date), False) & "' " 'GUID CHANGE
                Else
                    tempSQL = "UPDATE Payment SET PayDate=#" & mdlGProc.MakeUSDATE(CType(txtPaymentDate.Text, Date), False) & "# " 'GUID CHANGE
                End If

                If txtMemo.Text <> "" Then tempSQL = tempSQL & ", PayMemo='" & txtMemo.Text.Replace("'", "''") & "' "
                If txtReference.Text <> "" Then tempSQL = tempSQL & ", PayRef='" & txtReference.Text.Replace("'", "''") & "' "

                If txtDescCM.Text <> "" Then tempSQL = tempSQL & ", PayNotes='" & Replace(mdlGProc.CRTF2Text(txtDescCM.Text), "'", "''") & "' " 'Symbol:CRTF2Text
                ' Here the Jet provider is tested explicitly and any other value gets the quoted
                ' form.
                If UCase(Session("gs_DataProvider")) = "JET" Then   'INS 102205
                    tempSQL = tempSQL & "  WHERE payID={guid {" & paymentID.ToString & "}};" 'GUID CHANGE
                Else
                    tempSQL = tempSQL & "  WHERE payID='{" & paymentID.ToString & "}';" 'GUID CHANGE
                End If

                If ViewState("fbAllowUpdate") = True Then
                    gf_ExecuteQuery(Session("cnGlobal"), tempSQL)

                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Cannot update credit memo! , please check your security settings.'); </script>")
                End If
            End If
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the link for an invoice row: a non-empty invoice leads to the disbursement page with
    ''' invoice, project and the FromCreditMemo flag; an empty one leads to the payment page.
    ''' </summary>
    Protected Function GetPostBackUrl(ByVal pInvNum As String, ByVal pProject As String)
        If pInvNum <> "" Then
            Return String.Format("~/Payments/PaymentDisbursement.aspx?pInvNum={0}&FromCreditMemo=true&pProjectId={1}", pInvNum, pProject)
        Else
            Return "~/Payments/Payment.aspx"
        End If

    End Function

    ''' <summary>
    ''' Fills the form from the selected memo row, loads its notes and applied retainer, sets the
    ''' Delete and Void behavior from the closing date, and lists the memo's applied transactions.
    ''' </summary>
    Protected Sub gridCmbCreditMemo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCmbCreditMemo.SelectedIndexChanged
        'Fills fields for selected memo
        Dim sSQl As String
        Try
            ' The amount is formatted as currency and turned back into a number, so the box holds
            ' a plain value without symbols or separators.
            txtAmount.Text = Format(iiif(FormatCurrency(gridCmbCreditMemo.SelectedItem.Cells(4).Text, 2)), "")
            txtPaymentDate.Text = CDate(gridCmbCreditMemo.SelectedItem.Cells(3).Text)
            ' Empty grid cells render as &nbsp;, which is stripped so the text boxes get an empty
            ' string.
            txtMemo.Text = iiifStr(gridCmbCreditMemo.SelectedItem.Cells(6).Text.Replace("&nbsp;", ""))
            txtReference.Text = iiifStr(gridCmbCreditMemo.SelectedItem.Cells(5).Text.Replace("&nbsp;", ""))
            txtShowCreditDate.Text = gridCmbCreditMemo.SelectedItem.Cells(3).Text

            sSQl = "SELECT PayNotes FROM Payment WHERE "
            If UCase(Session("gs_DataProvider")) = "SQL" Then   'INS 102205
                sSQl = sSQl & "PayID = '{" & gridCmbCreditMemo.SelectedItem.Cells(2).Text & "}';"
            Else
                sSQl = sSQl & "PayID = {guid {" & gridCmbCreditMemo.SelectedItem.Cells(2).Text & "}};"
            End If

            txtDescCM.Text = mdlGProc.CRTF2Text(gf_ExecuteQueryScalar(sSQl, Session("cnGlobal")))

            Obj_DL_Payment = New DL_Payments(Session("cnGlobal"), False)
            Obj_DL_Payment.ViewBy = WebSuite.BQENUMS.BQWS_ViewBY.Client
            Obj_DL_Payment.ClientID = txtClientID.Text
            Obj_DL_Payment.PreviousPayId = gridCmbCreditMemo.SelectedItem.Cells(2).Text
            Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
            lblJsRtn.Value = Obj_DL_Payment.GetRetainerPaymentApplied()

            ' Memos dated on or before the closing date get Delete and Void handlers that show an
            ' alert and return false, cancelling the postback; later memos go through the
            ' confirmation script.
            If CDate(gridCmbCreditMemo.SelectedItem.Cells(3).Text) <= Session("gs_ClosingDate") Then
                lnkDelete.Attributes.Remove("onclick")
                lnkVoid.Attributes.Remove("onclick")
                lnkDelete.Attributes.Add("onclick", "javascript:alert('Credit Payments with date prior to the closing date cannot be deleted.');return false;")
                lnkVoid.Attributes.Add("onclick", "javascript:alert('Credit Payments with date prior to the closing date cannot be made Void.');return false;")
            Else
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePaymentCM(true)")
                lnkVoid.Attributes.Add("onclick", "javascript:return DeletePaymentCM(false)")
            End If

            ' Shows the transactions of the memo just selected.
            fp_FillGridAppliedTo(1, 0)
            divPreviousPayment.Style("visibility") = "hidden"
            divPreviousPayment.Style("display") = "none"

        Catch ex As Exception

        End Try

    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Call fp_newCreditPayment()
    End Sub

    Protected Sub grdAppliedTo_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdAppliedTo.PageIndexChanged
        ' Paging only applies while a memo is selected; the stored option keeps the same view.
        If Not gridCmbCreditMemo.SelectedItem Is Nothing Then
            fp_FillGridAppliedTo(ViewState("nOption"), e.NewPageIndex)
        End If
    End Sub

    Protected Sub grdAppliedTo_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdAppliedTo.SortCommand
        ' The current page index is kept, so a sort reorders the page being viewed.
        fp_FillGridAppliedTo(ViewState("nOption"), grdAppliedTo.CurrentPageIndex, , e.SortExpression)
    End Sub

    ''' <summary>
    ''' In new mode both ids must be filled; in browse mode only the client. A date on or before the
    ''' closing date is refused. Browse mode then updates the selected memo, while new mode needs
    ''' add permission, an amount, a successful auto-apply and an applied total equal to the amount.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If ViewState("fbInNewMode") = True AndAlso (txtClientID.Text.Trim = "" Or txtProjectID.Text.Trim = "") Then
            txtClientID.Focus()

            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Cannot Save! Either ClientID or ProjectID left blank.'); </script>")
            Exit Sub
        ElseIf txtClientID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Cannot Save! Either ClientID or ProjectID left blank.'); </script>")
            Exit Sub
        ElseIf txtPaymentDate.Text.Trim.Length > 0 AndAlso Session("gs_ClosingDate").ToString <> "" AndAlso CDate(txtPaymentDate.Text) <= CDate(Session("gs_ClosingDate")) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Credit Memo date cannot be older than the closing date.'); </script>")

        Else
            If ViewState("fbInNewMode") = False Then
                Call fp_UpdateData()
                Exit Sub
            End If
            If ViewState("fbAllowAddNew") = True And ViewState("fbInNewMode") = True Then
                If txtAmount.Text = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript>BQEShowModalAlert('Credit Memo','Please enter payment amount to be applied.'); </script>")
                    Exit Sub
                Else
                    If txtPaymentDate.Text.ToString Is Nothing Then
                        Exit Sub
                    Else
                        ' Both conditions must hold. Example: an amount of 1,000.00 with 600 + 300
                        ' + 99.99 applied totals 999.99, so the user is asked to apply the amount
                        ' instead.
                        If hdnSave.Value = True And ff_calTotalAmt() = (CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtAmount.Text))) Then
                            txtAmount.Focus()
                            fp_CreateNewCreditMemo()
                            ' Unticking here does not raise the checkbox handler on this request.
                            chkAutoApply.Checked = False
                        Else
                            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Please apply payment amount to invoices.'); </script>")
                        End If
                    End If
                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Cannot create new credit memo! , please check your security settings.'); </script>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Archives then removes the selected memo. It needs a selection, a memo not marked void and a
    ''' date after the closing date; deletion happens only after the copy to the archive tables
    ''' succeeds.
    ''' </summary>
    Private Sub fp_Void()
        Dim sProjectRecord As String
        Try
            If gridCmbCreditMemo.SelectedIndex = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Please select the payment you would like to Void from the Previous Payments list.'); </script>")
                Exit Sub
            Else
                'limitation: only can void once, so if two void payment need them separate, can only void one at the time

            End If

            ' Cell 7 holds the isVoid value loaded by fp_FillCreditMemo.
            If gridCmbCreditMemo.SelectedItem.Cells(7).Text = "1" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Payement already Void'); </script>")
                Exit Sub
            End If

            If Not gridCmbCreditMemo.SelectedItem Is Nothing Then
                sProjectRecord = txtClientID.Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(3).Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(4).Text & ""
            End If
            If gridCmbCreditMemo.SelectedItem Is Nothing Then
                Return
            Else
                ' The date checked is the one in the form, which the selection handler filled from
                ' the selected memo.
                If txtPaymentDate.Text.Trim.Length > 0 AndAlso Session("gs_ClosingDate").ToString <> "" AndAlso CDate(txtPaymentDate.Text) <= CDate(Session("gs_ClosingDate")) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Credit Memo with date prior to the closing date cannot be deleted.'); </script>")
                    Exit Sub
                End If

                ViewState("fb_deleteRetPay") = True
                fp_deleteRetainerPayment(True)
                ' The flag starts True and is cleared when copying to the archive fails, so no
                ' rows are deleted without a copy.
                If ff_CopyPayment() = False Then ViewState("fb_deleteRetPay") = False
                If ViewState("fb_deleteRetPay") = True Then

                    'Adding methods to delete 
                    '1)amount and balance AR record 
                    '2)entries from account.
                    fp_VoidPayment()
                    fp_FillUnBoundCombos()

                    fp_RetrievePaymentDetails()

                    ' After the memo is gone the applied-to grid is emptied and the memo list
                    ' reloaded; that reload selects and shows the first memo, but the selection is
                    ' cleared right after, so the next Void or Delete asks for a selection.
                    fp_FillGridAppliedTo(2, 0)
                    fp_FillCreditMemo()
                    gridCmbCreditMemo.SelectedIndex = -1
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected memo's Payment row, its AR transaction details and its TransactionTable
    ''' rows.
    ''' </summary>
    Private Sub fp_VoidPayment()
        Dim paymentID As String
        'Copy Payment and TransactionTable
        Dim tempSQL As String

        paymentID = gridCmbCreditMemo.SelectedItem.Cells(2).Text
        tempSQL = "DELETE FROM Payment "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            tempSQL = tempSQL & "WHERE Payment.PayID ='" & paymentID.ToString & "';" 'GUID CHANGE
        Else
            tempSQL = tempSQL & "WHERE Payment.PayID ={guid {" & paymentID.ToString & "}};" 'GUID CHANGE
        End If
        gf_ExecuteQuery(Session("cnGlobal"), tempSQL)

        'INS START 17669 (02/06/2008)
        ' Delete AR Transaction Details
        ' get the transactionID to be deleted
        tempSQL = "Select TransactionID FROM TransactionTable WHERE "
        If UCase(Session("gs_DataProvider")) = "SQL" Then   'INS 102205
            tempSQL = tempSQL & " PayID='" & paymentID.ToString & "'" 'GUID CHANGE
        Else
            tempSQL = tempSQL & " PayID={guid {" & paymentID.ToString & "}}" 'GUID CHANGE
        End If
        ' The AR details are found through the transaction IDs of this payment, so this must run
        ' before those transaction rows are deleted.
        mdlAP.gp_DeleteARTransactionDetails(tempSQL)
        'INS END 17669

        tempSQL = "DELETE FROM TransactionTable "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            tempSQL = tempSQL & "WHERE TransactionTable.PayID ='" & paymentID.ToString & "';" 'GUID CHANGE
        Else
            tempSQL = tempSQL & "WHERE TransactionTable.PayID ={guid {" & paymentID.ToString & "}};" 'GUID CHANGE
        End If
        gf_ExecuteQuery(Session("cnGlobal"), tempSQL)

    End Sub

    ''' <summary>
    ''' Copies the selected memo's transaction rows and payment row into the archive tables,
    ''' matching values by column position through ItemArray; any exception returns False, which
    ''' stops the void.
    ''' </summary>
    Private Function ff_CopyPayment() As Boolean
        Dim PaymentID As String
        Dim tempSQL As String
        Dim rs_TransTable As DataSet

        Dim objSel As OleDbDataAdapter
        Dim objUpd As OleDbDataAdapter
        Dim cmdBldr As OleDbCommandBuilder
        Dim i As Integer

        Try

            PaymentID = gridCmbCreditMemo.SelectedItem.Cells(2).Text

            'Copy Transaction Table
            If UCase(Session("gs_DataProvider")) = "SQL" Then tempSQL = "SELECT * FROM TransactionTable WHERE TransactionTable.PayID ='" & PaymentID.ToString & "';" Else tempSQL = "SELECT * FROM TransactionTable WHERE TransactionTable.PayID ={guid {" & PaymentID.ToString & "}};" 'GUID CHANGE
            rs_TransTable = New DataSet
            objSel = New OleDbDataAdapter(tempSQL, CType(Session("cnGlobal"), OleDbConnection))
            objSel.Fill(rs_TransTable, "TransactionTable")

            tempSQL = "SELECT * FROM TransactionArchive WHERE 1=2"
            objUpd = New OleDbDataAdapter(tempSQL, CType(Session("cnGlobal"), OleDbConnection))
            cmdBldr = New OleDbCommandBuilder(objUpd)
            objSel.Fill(rs_TransTable, "TransactionArchive")

            For i = 0 To rs_TransTable.Tables("TransactionTable").Rows.Count - 1
                rs_TransTable.Tables("TransactionArchive").Rows.Add(rs_TransTable.Tables("TransactionTable").Rows(i).ItemArray)
            Next
            objUpd.Update(rs_TransTable, "TransactionArchive")
            ' The dataset is cleared before the payment tables are loaded into it.
            rs_TransTable.Clear()
            'Copy Payment

            If UCase(Session("gs_DataProvider")) = "SQL" Then tempSQL = "SELECT * FROM Payment WHERE Payment.PayID ='" & PaymentID.ToString & "';" Else tempSQL = "SELECT * FROM Payment WHERE Payment.PayID ={guid {" & PaymentID.ToString & "}};" 'GUID CHANGE
            objSel = New OleDbDataAdapter(tempSQL, CType(Session("cnGlobal"), OleDbConnection))
            objSel.Fill(rs_TransTable, "Payment")

            tempSQL = "SELECT * FROM PaymentArchive WHERE 1=2"
            objUpd = New OleDbDataAdapter(tempSQL, CType(Session("cnGlobal"), OleDbConnection))
            cmdBldr = New OleDbCommandBuilder(objUpd)
            objSel.Fill(rs_TransTable, "PaymentArchive")

            For i = 0 To rs_TransTable.Tables("Payment").Rows.Count - 1
                rs_TransTable.Tables("PaymentArchive").Rows.Add(rs_TransTable.Tables("Payment").Rows(i).ItemArray)
            Next
            objUpd.Update(rs_TransTable, "PaymentArchive")

            Return True
        Catch ex As Exception
            ff_CopyPayment = False
        End Try

    End Function

    Private Function fp_deleteRetainerPayment(Optional ByVal pVoid As Boolean = False) As Boolean
        Dim deleteString As String = ""
        Dim paymentID As String = ""
        Dim newRetainerAmount As Double
        Dim insString As String = ""
        Dim clientID As String = ""
        Dim oldRetainerAmount As String = ""
        Dim tempSQL As String = ""
        ' Cell 2 of the selected memo row holds its PayID, which the query below uses to read that
        ' client's invoice-0 amount.
        oldRetainerAmount = gridCmbCreditMemo.SelectedItem.Cells(2).Text

        Try
            'Get client ID
            clientID = txtClientID.Text.Trim

            'Get Total Amount Applied
            tempSQL = "SELECT (TransactionTable.TransactionPayAmtApplied) FROM TransactionTable, Payment WHERE (TransactionTable.ClientID='" & clientID.Replace("'", "''") & "' And TransactionTable.PayID= '" & oldRetainerAmount.ToString & "' And TransactionTable.TransactionInvNum='0');" 'GUID CHANGE

            newRetainerAmount = gf_ExecuteQueryScalar(tempSQL, HttpContext.Current.Session("cnGlobal"), "Double")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Deletes the selected memo without archiving: the Payment row, AR transaction details,
    ''' TransactionTable rows and disbursement details, then adds a change-history record. Returns
    ''' False on any exception.
    ''' </summary>
    Private Function fp_DeletePayment() As Boolean
        Dim PaymentID As String
        Dim tempSQL As String
        Dim sDelete_Log As Object
        Dim sDelete_Log2 As String
        Try
            PaymentID = gridCmbCreditMemo.SelectedItem.Cells(2).Text

            tempSQL = "DELETE FROM Payment "
            If UCase(Session("gs_DataProvider")) = "SQL" Then tempSQL = tempSQL + "WHERE Payment.PayID ='{" & PaymentID.ToString & "}';" Else tempSQL = tempSQL + "WHERE Payment.PayID ={guid {" & PaymentID.ToString & "}};" 'GUID CHANGE
            gf_ExecuteQuery(Session("cnGlobal"), tempSQL)

            tempSQL = "Select TransactionID FROM TransactionTable WHERE "
            If UCase(Session("gs_DataProvider")) = "SQL" Then   'INS 102205
                tempSQL = tempSQL & " PayID='" & PaymentID.ToString & "'" 'GUID CHANGE
            Else
                tempSQL = tempSQL & " PayID={guid {" & PaymentID.ToString & "}}" 'GUID CHANGE
            End If
            ' As in fp_VoidPayment, the AR details are removed through the transaction IDs before
            ' the transaction rows themselves.
            mdlAP.gp_DeleteARTransactionDetails(tempSQL)

            tempSQL = "DELETE FROM TransactionTable "
            If UCase(Session("gs_DataProvider")) = "SQL" Then tempSQL = tempSQL + "WHERE TransactionTable.PayID ='{" & PaymentID.ToString & "}';" Else tempSQL = tempSQL + "WHERE TransactionTable.PayID ={guid {" & PaymentID.ToString & "}};" 'GUID CHANGE
            gf_ExecuteQuery(Session("cnGlobal"), tempSQL)
            '-- 17669 04may2008
            'apply the Deletion process after delete from TransactionTable as the record has already be inserted into payment archive table

            sDelete_Log = PaymentID

            ' Disbursement details linked to the payment are removed through the data layer after
            ' the transaction rows.
            Obj_DL_Payment.DeletePaymentDisbursement(PaymentID)


            sDelete_Log2 = "" & txtClientID.Text & ":" & txtAmount.Text & ""
            ' The history record uses the payment ID as both the old and the new ID.
            mdlGProc.gp_ChangeIDHistoryAddRecord(1, "Payment", PaymentID.ToString, PaymentID.ToString, Session("gs_UserID").ToString)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Requires a selected memo that has applied rows and a date after the closing date, then
    ''' deletes it and reloads the lists; a memo with no applied rows is left untouched without a
    ''' message.
    ''' </summary>
    Private Sub fp_Delete()
        Dim sSQL As String
        Dim sProjectRecord As String
        Dim sDelete_CreditMemo As String
        Try

            If gridCmbCreditMemo.SelectedIndex = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','You must select a specific Credit Memo Payment before deleting.'); </script>")
                Exit Sub
            End If

            If grdAppliedTo.Items.Count = 0 Then
                Exit Sub
            End If
            If Not gridCmbCreditMemo.SelectedItem Is Nothing Then
                sProjectRecord = txtClientID.Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(3).Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(4).Text & ""
            End If


            '-- 73054 - prevent deleting Credit Memo if credit date is prior to closing date
            If txtPaymentDate.Text.Trim.Length > 0 AndAlso Session("gs_ClosingDate").ToString <> "" AndAlso CDate(txtPaymentDate.Text) <= CDate(Session("gs_ClosingDate")) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> BQEShowModalAlert('Credit Memo','Credit Memo with date prior to the closing date cannot be deleted.'); </script>")
                Exit Sub
            End If

            If fp_DeletePayment() = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Payment deleted successfully!','MID'); </script>")
            End If
            ' Option 0 binds the applied-to grid to an empty result, and the memo list reload then
            ' selects the first remaining memo.
            fp_FillGridAppliedTo(0)
            fp_FillCreditMemo()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so for a void memo its confirmation replaces any onclick set
    ''' while the memo was being selected.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If gridCmbCreditMemo.SelectedIndex <> -1 Then
            Try
                If gridCmbCreditMemo.SelectedItem.Cells(7).Text = "1" And lnkDelete.Text = "Delete" Then
                    lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure to delete a void Credit Payment');")
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' The visible grid shows the mode: the invoice grid in new mode, the applied-to grid when
        ' browsing.
        If gridP.Visible = True Then
            fp_RetrievePaymentDetails()
        Else
            If Not Me.gridCmbCreditMemo.SelectedIndex = -1 Then 'If the combo box is not populated then this procedure will fail after being called pressing cancel button!!


                If Not gridCmbCreditMemo.SelectedItem Is Nothing Then
                    ' The stored option and page 0 rebuild the applied-to grid with the new page
                    ' size.
                    fp_FillGridAppliedTo(ViewState("nOption"))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the credit memo report for one payment by passing a PayID selection formula through
    ''' the session to the report opener.
    ''' </summary>
    Private Sub fp_PrintCreditMemo(ByVal ls_PayID As String)

        ' With And both sides are evaluated; Nothing compares equal to "" in Visual Basic, so a
        ' missing ID ends here and an empty one gets the alert below.
        If IsNothing(ls_PayID) And ls_PayID = "" Then
            Exit Sub
        End If
        If ls_PayID = "" Then
            Call Alert.Show("Payment must be of type Credit!", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        Dim ls_Report As String
        Dim ls_SelFormula As String
        Dim ls_WindowTitle As String = ""
        Dim ls_FilterPayID As String
        Dim ls_FilterPayMethod As String
        Dim ls_FilterDBType As String

        ls_Report = "Credit Memo with pay desc.rpt" '-- 83061 10/28/2019

        If ls_Report = "" Then
            Exit Sub
        End If

        ' The PayID is upper-cased and wrapped in braces inside quotes for the report's selection
        ' formula.
        ls_FilterPayID = "{TransactionTable.PayID} = '{" & UCase(ls_PayID) & "}'"


        Session("ls_SelFormula") = ls_FilterPayID
        Call mdlReports.gp_OpenReport(ls_Report, Session, Me.Page, True, False)

    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Dim sMessage As String
        sMessage = "To print an existing Credit Memo, click the Cancel button and"
        ' \n is a newline escape in the client alert text.
        sMessage = sMessage & "\n then select the Credit Memo from the list."

        ' An empty memo list, as in new mode, shows how to reach printing instead.
        If gridCmbCreditMemo.Items.Count = 0 Then
            gridCmbCreditMemo.SelectedIndex = -1
            Call Alert.Show(sMessage, "", False, "", Me.Page.Title)
            Exit Sub
        End If
        Try
            If gridCmbCreditMemo.SelectedIndex <> -1 AndAlso Not gridCmbCreditMemo.SelectedItem Is Nothing Then
                If gridCmbCreditMemo.SelectedItem.Cells(2).Text.ToString <> "" Then
                    fp_PrintCreditMemo(gridCmbCreditMemo.SelectedItem.Cells(2).Text.ToString)
                End If
            Else
                Call Alert.Show(sMessage, "", False, "", Me.Page.Title)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub lnkPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPayment.Click
        If ViewState("fbAllowUpdate") Then
            ' Opens the payment page in a new window with the project, client and amount in the
            ' query string; project and client are URL-encoded and the amount is inserted as
            ' typed. Nothing happens without update permission.
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=CreditMemo&pProjectID=" & Server.UrlEncode(txtProjectID.Text.Trim) & "&pClientID=" & Server.UrlEncode(txtClientID.Text.Trim) & "&pPayAmount=" & txtAmount.Text & "','Payment','status=0,top=200,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
        End If
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_Delete()
    End Sub

    Private Sub lnkVoid_Click(sender As Object, e As EventArgs) Handles lnkVoid.Click
        fp_Void()
    End Sub

End Class
End Namespace
