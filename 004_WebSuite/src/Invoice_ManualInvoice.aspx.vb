' Records an opening-balance (balance brought forward) invoice for the project held in session,
' with an optional invoice payment, retainer receipt and service and expense detail lines. On the
' first request Page_Load checks the session and billing rights. fp_CreateDataObjects then either
' loads the project's IsBBF rows into a DataSet and the text boxes, or builds empty tables and
' zero defaults, and keeps the DataSet in ViewState. A process click runs fp_CreateInvoice, which
' rebuilds the OleDb adapters and checks the boxes through fp_CheckValidEntries. It then edits or
' adds rows in the ViewState DataSet, writes them through fp_UpdataData and calls the AR routines
' before it shows a summary or prints. The fBBFInvNum request value steers the paths: empty for a
' new invoice, "0" for a retainer-only balance, anything else for an existing one.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WebSuite.WSExtensions

''' <summary>
''' Each request gets a fresh page instance, so the private fields below start at their defaults
''' every time. Only the ViewState entries f_DataSet, fb_AllowBill and fb_AllowEditPostedInvoice
''' carry over between postbacks.
''' </summary>
Public Class CreateManualInvoice
    Inherits BasePage

#Region "Controls"

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClear As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProcess As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ProcessAndPreview As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Container whose text boxes fp_LockTxtBoxes disables and fp_CheckValidEntries inspects by ID.
    ''' A text box moved out of it escapes both the lock and the entry flags.
    ''' </summary>
    Protected WithEvents pnlOpeningBalance As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDateAsof As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDateAsof As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblservicebilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtservicebilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblservicetaxbilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtservicetaxbilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblmstbilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtmstbilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblexpensebilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtexpensebilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblexpensetaxbilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtexpensetaxbilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblmetbilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtmetbilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbldiscountsapplied As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtdiscountsapplied As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblpaid As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' When security is on, this box stays enabled only for users with both view and delete rights
    ''' on payments. It is filled from a stored payment only with view rights. If left empty,
    ''' fp_RecalcBBF turns it into a formatted zero.
    ''' </summary>
    Protected WithEvents txtpaid As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblretainerreceived As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtretainerreceived As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblretainerapplied As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtretainerapplied As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBBF As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Shows the balance computed by fp_RecalcBBF; fp_CreateInvoice does not read it back when
    ''' saving.
    ''' </summary>
    Protected WithEvents txtBBF As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Carries the culture's short date pattern to client script, lowercased and with a two-digit
    ''' year; Page_Load sets it on every request.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

#End Region ' Controls

#Region "Local Variables"

    Private fProjectID As String = ""
    Private fClientID As String = ""
    ''' <summary>
    ''' Read from the fBBFInvNum request value on every request whose session has a ProjectID. Empty
    ''' selects a new invoice, "0" a retainer-only balance with no invoice row, and any other value
    ''' loads the project's stored IsBBF rows.
    ''' </summary>
    Private fs_InvoiceNo As String = ""
    ''' <summary>
    ''' Scratch SQL text for the next adapter or query; each step overwrites it just before use.
    ''' </summary>
    Private fs_SQL As String = ""
    ''' <summary>
    ''' The four adapters are rebuilt on every request that saves, because only the DataSet travels
    ''' in ViewState. fp_UpdataData calls Update on them against the tables TransactionTable,
    ''' ManInv, InvoicePayment and RetainerPayment.
    ''' </summary>
    Private fda_TransactionTable As OleDbDataAdapter = Nothing
    Private fda_ManInvDetail As OleDbDataAdapter = Nothing
    Private fda_InvoicePayment As OleDbDataAdapter = Nothing
    Private fda_RetainerPayment As OleDbDataAdapter = Nothing
    ''' <summary>
    ''' Filled on the first request and stored in ViewState under the same name. On postbacks the
    ''' methods read ViewState("f_DataSet") instead, so they work on the DataSet restored from the
    ''' previous response.
    ''' </summary>
    Private f_DataSet As DataSet = Nothing
    ''' <summary>
    ''' Rows of the current project, loaded in Page_Load; index 0 is read throughout for ProjectID,
    ''' ClientID, accounts and currency. Stays Nothing when the session holds no ProjectID.
    ''' </summary>
    Private fdr_CurrentProjectRow As DataRowCollection = Nothing
    ''' <summary>
    ''' These three arrays are picked from TransactionTable with DataTable.Select: the invoice row
    ''' (no PayID), the invoice payment row (a PayID and a non-zero invoice number) and the retainer
    ''' row (invoice number "0"). They stay Nothing when the project has no BBF rows.
    ''' </summary>
    Private fdr_TransactionInvoice As DataRow() = Nothing
    Private fdr_TransactionPayment As DataRow() = Nothing
    Private fdr_TransactionRetainer As DataRow() = Nothing
    ''' <summary>
    ''' Keeps fp_LockTxtBoxes from showing its message and disabling the buttons more than once
    ''' within one request.
    ''' </summary>
    Private fb_MsgShow As Boolean = False
    ''' <summary>
    ''' The HasOld flags describe rows already stored; the Has flags below describe what the current
    ''' screen values ask for. fp_CreateInvoice and fp_UpdataData compare the two sets to choose
    ''' between editing, adding or deleting a row.
    ''' </summary>
    Private fb_HasOldInvoicePayment As Boolean
    Private fb_HasOldRetainerPayment As Boolean
    Private fb_HasOldServiceLine As Boolean
    Private fb_HasOldExpenseLine As Boolean
    ''' <summary>
    ''' True once BBF rows are found for a load that is not retainer-only. It keeps the stored
    ''' TransactionID and invoice number instead of drawing new ones.
    ''' </summary>
    Private fb_IsExistingInv As Boolean
    ''' <summary>
    ''' Set when any service or expense amount, or one of their taxes, is non-zero; without it
    ''' fp_CreateInvoice refuses to save.
    ''' </summary>
    Private fb_ValidBBFEntry As Boolean
    Private fb_HasInvoicePayment As Boolean
    Private fb_HasRetainerPayment As Boolean
    Private fb_HasRetainerApplied As Boolean
    Private fb_HasManInvServiceDetail As Boolean
    Private fb_HasManInvExpDetail As Boolean
    ''' <summary>
    ''' True when fs_InvoiceNo is "0": the BBF rows hold a retainer but no invoice. No ManInvDetail
    ''' rows are queried, and the invoice boxes are not filled from a stored row.
    ''' </summary>
    Private fb_IsRetainerOnlyBBF As Boolean
    ''' <summary>
    ''' Set by fp_UpdataData on a failed write so that fp_CreateInvoice stops before the AR calls
    ''' and the messages.
    ''' </summary>
    Private fb_UpdateFailed As Boolean

#End Region ' Local Variables


#Region "Page Events - Load"

    ''' <summary>
    ''' Runs in a fixed order. The session and permission checks can end the response before
    ''' anything else runs. The project row and invoice number are read before fp_ControlAttributes
    ''' and fp_CreateDataObjects. Data is loaded only on the first request, since postbacks rely on
    ''' ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here

        If Session("ID") <> Session.SessionID Then
            ' A session whose stored ID differs from the current SessionID is treated as expired;
            ' Response.End stops the request here, so no later step runs.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")

            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Get Security Settings
        fp_GetSecuritySettings()
        ' fp_GetSecuritySettings has just set this flag. Billing needs both modify and view rights
        ' on the billing function, unless security is off or the user is SUPERVISOR.
        If Me.ViewState("fb_AllowBill") = False Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")

            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)
        ' Example: a short date pattern of M/d/yyyy becomes m/d/yyyy and then m/d/yy, which client
        ' script receives through the hidden field.
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")


        ' Without a ProjectID in the session, fdr_CurrentProjectRow stays Nothing and fs_InvoiceNo
        ' stays empty, so the page takes the new-invoice path.
        If Session("ProjectID") <> Nothing Then
            ' Single quotes in the project ID are doubled to keep the literal intact; for example
            ' A'B becomes A''B inside the quotes.
            fs_SQL = "SELECT * FROM Project WHERE ProjectID='" & Replace(Session("ProjectID") & "", "'", "''") & "';"
            ' The rows are kept both in the session as ActiveProjectRow and in
            ' fdr_CurrentProjectRow. Later methods read index 0, so the project must exist.
            Session("ActiveProjectRow") = gf_GetDataRows(fs_SQL)
            fdr_CurrentProjectRow = Session("ActiveProjectRow")

            ' get the next Invoice No
            fs_InvoiceNo = Request.Params("fBBFInvNum")
        End If

        ' set the Control events
        fp_ControlAttributes()

        ' Only the first request loads data and fills the boxes. On postbacks the user's edits
        ' come back through the controls and the DataSet through ViewState.
        If Page.IsPostBack = False Then
            fp_CreateDataObjects(fs_InvoiceNo)
        End If

    End Sub

#End Region 'Page Events

#Region "Get Security Settings"

    ''' <summary>
    ''' Sets two ViewState flags and the enabled state of txtpaid. With security off, or for the
    ''' SUPERVISOR user, both flags are True and txtpaid is not changed here.
    ''' </summary>
    Private Sub fp_GetSecuritySettings()
        '---------------------------------------------------------------------------------------------
        ' Procedure 	:	fp_GetSecuritySettings
        ' Description	:	Get the flags for allowing editing and deleting of posted invoice payments
        ' Modification history:
        '   ??/??/????  Created
        '   01/09/2007  Added SUPERVISOR check
        '   02/21/2007  Used fb_AllowEditPostedInvoice flag for security
        '---------------------------------------------------------------------------------------------

        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
            'If Invoice Review is allowed, get the flag for editing data
            If gf_GetSingleSecuritySetting(SecurityModuleID.InvoiceReview, 12) Then
                ' The first security lookup, setting 12, decides whether a posted invoice may be
                ' edited; fp_GetExistingInvoiceDetails reads this flag when choosing the posted
                ' lock.
                Me.ViewState("fb_AllowEditPostedInvoice") = True
            Else
                Me.ViewState("fb_AllowEditPostedInvoice") = False
            End If

            'Step 1: Check for the bill function
            If gf_GetSingleSecuritySetting(SecurityModuleID.BillingFunction, SecurityOperation.Modify) And gf_GetSingleSecuritySetting(SecurityModuleID.BillingFunction, SecurityOperation.View) Then
                ' Billing is allowed only when both modify and view are granted; missing either
                ' one makes Page_Load end the response.
                Me.ViewState("fb_AllowBill") = True
            Else
                Me.ViewState("fb_AllowBill") = False
            End If

            ' The paid box stays editable only when view and delete rights on payments are both
            ' granted; for example, view without delete disables it.
            If Not gf_GetSingleSecuritySetting(SecurityModuleID.Payment, SecurityOperation.View) Then
                Me.txtpaid.Enabled = False
            Else
                Me.txtpaid.Enabled = True
                If Not gf_GetSingleSecuritySetting(SecurityModuleID.Payment, SecurityOperation.Delete) Then
                    Me.txtpaid.Enabled = False
                Else
                    Me.txtpaid.Enabled = True
                End If
            End If
        Else
            Me.ViewState("fb_AllowEditPostedInvoice") = True
            Me.ViewState("fb_AllowBill") = True
        End If
    End Sub

#End Region 'Get Security Settings

#Region "Fill Grids"

    ''' <summary>
    ''' Called on every request before any data is loaded. Each amount box calls the client function
    ''' Focused on focus, and on blur RatesEdited with its own ID followed by CalculateBBF. The help
    ''' link returns false so that it does not post back.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Modification history:
        '   ??/??/????  Created
        '   04/09/2007  Disable sum up of ManInvPayment and TransactionPayAmtApplied
        '---------------------------------------------------------------------------------------------
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Enter_Opening_Balance.htm',false);return false;")

        ' Service Billed
        txtservicebilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The string passed to RatesEdited repeats the control's ID, so renaming a box means
        ' changing its string here as well.
        txtservicebilled.Attributes.Add("onblur", "javascript:RatesEdited('txtservicebilled');CalculateBBF()")
        ' Service Tax Billed
        txtservicetaxbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtservicetaxbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtservicetaxbilled');CalculateBBF()")
        ' MST Billed
        txtmstbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtmstbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtmstbilled');CalculateBBF()")
        ' Expense Billed 
        txtexpensebilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtexpensebilled.Attributes.Add("onblur", "javascript:RatesEdited('txtexpensebilled');CalculateBBF()")
        ' Expense Tax Billed
        txtexpensetaxbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtexpensetaxbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtexpensetaxbilled');CalculateBBF()")
        ' MET Billed
        txtmetbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtmetbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtmetbilled');CalculateBBF()")
        ' Discount Applied
        txtdiscountsapplied.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtdiscountsapplied.Attributes.Add("onblur", "javascript:RatesEdited('txtdiscountsapplied');CalculateBBF()")
        ' Paid
        txtpaid.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtpaid.Attributes.Add("onblur", "javascript:RatesEdited('txtpaid');CalculateBBF()")
        ' Retainer Received
        txtretainerreceived.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtretainerreceived.Attributes.Add("onblur", "javascript:RatesEdited('txtretainerreceived');CalculateBBF()")
        ' Retainer Applied
        txtretainerapplied.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtretainerapplied.Attributes.Add("onblur", "javascript:RatesEdited('txtretainerapplied');CalculateBBF()")
    End Sub

#End Region 'Control Attributes

#Region "Set Default Values"

    ''' <summary>
    ''' Runs on the first request when there is nothing to load. The date becomes today and every
    ''' amount box a zero in the culture's currency format with Session("Decimal_Places") digits;
    ''' for example, two places give 0.00 with the currency symbol. fp_RecalcBBF then sets the
    ''' balance to zero.
    ''' </summary>
    Private Sub fp_DefaultValues()

        Try
            ' Today is assigned as a Date and becomes text in the current culture's short date
            ' format, the same format CDate reads back when saving.
            txtDateAsof.Text = Today
            txtexpensebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtexpensetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtmetbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtmstbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtpaid.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtretainerapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtretainerreceived.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtservicebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtdiscountsapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtservicetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtBBF.Text = FormatCurrency(0, Session("Decimal_Places"))
            fp_RecalcBBF()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

#End Region 'Default Values

#Region "Lock Text Boxes"

    ''' <summary>
    ''' Disables and greys every TextBox inside pnlOpeningBalance. Then, once per request, it shows
    ''' one of two messages and disables the date box and the process and print links. pIsPostedLock
    ''' selects the posted-invoice message; otherwise the message asks the user to delete the
    ''' payment first.
    ''' </summary>
    Private Sub fp_LockTxtBoxes(ByRef pContainer As Control, Optional ByRef pIsPostedLock As Boolean = False)
        '---------------------------------------------------------------------------------------------
        ' Procedure 	:	fp_LockTxtBoxes
        ' Description	:	Locks the control values based on the posted status of the invoice
        '                   This preserves the logic completely.
        ' Modification history:
        '   ??/??/????  Created
        '   02/02/2007  Added pIsPostedLock parameter
        '   02/21/2007  Message modification
        '   04/30/2007  Moved extension method GetAllControls to WSExtensions in App code
        '---------------------------------------------------------------------------------------------

        Try
            Dim fol_Controls As List(Of Control) = pnlOpeningBalance.GetAllControls()
            Dim fi_Count As Integer
            For fi_Count = 0 To fol_Controls.Count - 1
                ' Only TextBox controls are touched, so labels and the hidden field are left
                ' alone; the browser does not post a disabled box's value back.
                If TypeOf (fol_Controls(fi_Count)) Is TextBox Then
                    ' locks the text box
                    CType(fol_Controls(fi_Count), TextBox).Enabled = False
                    CType(fol_Controls(fi_Count), TextBox).Style.Add("background-color", "#ECE9D8")
                End If
            Next fi_Count

            'Shows the message if already not shown
            If fb_MsgShow = False Then
                Dim fs_Msg As String
                ' Gets the message string
                If pIsPostedLock = False Then
                    ' Session("gs_Project_CusLabels_0") supplies the label used for the project.
                    ' The \n here is a literal backslash and n, not a VB line break, and is passed
                    ' on as is.
                    fs_Msg = "System has detected that the BBF Invoice for this " & Session("gs_Project_CusLabels_0") & " has a Payment entry.\n To modify the current BBF, you will need to delete this Payment from the Payment screen before modifying this Invoice."
                Else
                    fs_Msg = "This Invoice is posted. You are not permitted to change posted Invoices."
                End If

                Alert.Show(fs_Msg, "", False, "", Page.Title)
                'Sets this to true so that the Message is not shown again
                fb_MsgShow = True


                ' Locks the buttons at the bottom
                txtDateAsof.Enabled = False
                ' Disabling lnkProcess and lnkPrint keeps a locked invoice from being submitted
                ' again from this page.
                lnkProcess.Enabled = False
                lnkPrint.Enabled = False

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

#End Region 'Lock TxtBoxes Based on Posted Status

#Region "Fill the Grids - lnkProcess_Click"

    ''' <summary>
    ''' pIsUpdate is True whenever fBBFInvNum was given, including "0". The close script uses the
    ''' same type and key, MyWin, that fp_CreateInvoice registers on success, so ASP.NET keeps only
    ''' the first copy. It is registered whether or not the save succeeded.
    ''' </summary>
    Private Sub lnkProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        ' Process creates the invoice and also additional lines if required into Transactiontable
        ' Fill the Active Entity Data Set
        Me.fp_CreateInvoice(Not fs_InvoiceNo = "")
        Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

#End Region ' lnkProcess_click

#Region "Page - LnkClose_Click"

    ''' <summary>
    ''' Saves nothing. window.opener.RefreshOpener is called inside a try block, so a missing opener
    ''' or function only closes the window.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Close the Page
        Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

#End Region 'Page - LnkClose_Click

#Region "ProcessAndPreview_Click And Prints"

    ''' <summary>
    ''' Works like lnkProcess_Click, but asks fp_CreateInvoice for report output instead of the
    ''' summary message. pIsPrint stays False, so fp_PrintInv receives PV as its mode.
    ''' </summary>
    Private Sub ProcessAndPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProcessAndPreview.Click
        fp_CreateInvoice(Not fs_InvoiceNo = "", True)
        ' Close the Page
        Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

#End Region ' ProcessandPreview_click

#Region " Get Existing Invoice Details"

    ''' <summary>
    ''' Reads the project's rows flagged IsBBF=-1 and sorts them into invoice, invoice payment and
    ''' retainer rows. With pProcessInvoice True (a save postback) it takes the DataSet from
    ''' ViewState and only rebuilds the adapters and flags. With False (first request) it fills the
    ''' DataSet from the database, copies the stored amounts into the boxes, stores the DataSet in
    ''' ViewState and locks the screen if needed. When no BBF row exists, both branches fall back to
    ''' fp_CreateDataSchemaOnly.
    ''' </summary>
    Private Sub fp_GetExistingInvoiceDetails(ByVal pProcessInvoice As Boolean)
        '---------------------------------------------------------------------------------------------
        ' Procedure 	:	fp_GetExistingInvoiceDetails
        ' Description	:	Gets the existing Invoice from the transactiontable and mandetail tables
        '                   and other related tables into the datasets for proper use
        ' Modification history:
        '   ??/??/????  Created
        '   03/08/2007  Most DataTable.Fill() calls replced with DataTable.Rows
        '---------------------------------------------------------------------------------------------
        If pProcessInvoice Then
            ' The DataSet restored from ViewState already holds the rows read on the first
            ' request, so no Fill is done here. The adapters are still built on the same SELECTs
            ' so the command builder derives commands for the same tables and keys.
            Dim f_DataSet As DataSet = CType(Me.ViewState("f_DataSet"), DataSet)

            Dim fs_InvTransactionID As String = ""
            Dim fs_InvPayTransactionID As String = ""
            Dim fs_RetainerTransactionID As String = ""
            Dim l_CommandBuilder As OleDbCommandBuilder

            ' get the details required to add additional lines
            If fs_InvoiceNo = "0" Then
                ' An invoice number of "0" marks a balance with only a retainer receipt; the flag
                ' suppresses fb_IsExistingInv and the ManInvDetail query below.
                fb_IsRetainerOnlyBBF = True
            End If
            ' IsBBF=-1 matches the value fp_CreateInvoice writes on every TransactionTable row it
            ' saves for the balance.
            fs_SQL = "SELECT * FROM TransactionTable " _
                & "WHERE ProjectID='" & Replace(fdr_CurrentProjectRow(0)("ProjectID") & "", "'", "''") & "' AND IsBBF=-1;"
            fda_TransactionTable = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_TransactionTable)

            ' Fill the Insert, Update and Delete Commands for Employee Table
            fda_TransactionTable.InsertCommand = l_CommandBuilder.GetInsertCommand()
            ' OleDbCommandBuilder derives INSERT, UPDATE and DELETE from the adapter's SELECT, and
            ' UPDATE and DELETE need the table's key among the selected columns; SELECT * supplies
            ' it.
            fda_TransactionTable.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
            l_CommandBuilder = Nothing

            ' test for data
            If f_DataSet.Tables("TransactionTable").Rows.Count > 0 Then
                If fb_IsRetainerOnlyBBF = False Then
                    fb_IsExistingInv = True

                End If

                ' get the Invoice Tranaction Row
                fdr_TransactionInvoice = f_DataSet.Tables("TransactionTable").Select("ISNULL(PayID,'') = ''")
                ' The invoice row is the one without a PayID. For example, with an invoice, a
                ' payment and a retainer row, only the first passes ISNULL(PayID,'') = ''. No
                ' match leaves the ID empty.
                fs_InvTransactionID = If(fdr_TransactionInvoice.Length > 0, fdr_TransactionInvoice(0)("TransactionID").ToString(), "")

                ' get the Payment Transaction from the transactiontable if any, for the BBF invoice
                fdr_TransactionPayment = f_DataSet.Tables("TransactionTable").Select("PAYID <> '' AND TransactionInvNum <> 0")
                ' Payment rows carry a PayID, and a non-zero TransactionInvNum separates the
                ' invoice payment from the retainer row, whose number is "0". The stored PayID is
                ' what links this row to its Payment record.
                fs_InvPayTransactionID = If(fdr_TransactionPayment.Length > 0, fdr_TransactionPayment(0)("PayID").ToString(), "")

                ' Get the Retainer Transaction from transactiontable if any, for the BBF invoice
                fdr_TransactionRetainer = f_DataSet.Tables("TransactionTable").Select("TransactionInvNum = '0'")
                ' The retainer row is found by the "0" invoice number that fp_CreateInvoice writes
                ' on it; its PayID selects the retainer Payment record.
                fs_RetainerTransactionID = If(fdr_TransactionRetainer.Length > 0, fdr_TransactionRetainer(0)("PayID").ToString(), "")

                ' JET receives the GUID as a {guid {...}} literal, and other providers receive the
                ' braced GUID as a quoted string. A retainer-only balance has no invoice row to
                ' link lines to, so it gets the empty query instead.
                If fb_IsRetainerOnlyBBF = False Then
                    ' Build the Manaul Invoice Detail Adpater to populate the manInv detail table for additional lines
                    fs_SQL = "SELECT * FROM ManInvDetail " _
                        & "WHERE TransactionID=" _
                        & If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & fs_InvTransactionID & "}}", " '{" & fs_InvTransactionID & "}'") _
                        & ";"
                Else
                    ' WHERE 1=2 returns no rows but the full column list, which is all the command
                    ' builder needs for a table that has nothing stored yet.
                    fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"
                End If

                fda_ManInvDetail = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

                ' Fill the Commandbuilder
                l_CommandBuilder = New OleDbCommandBuilder(fda_ManInvDetail)

                ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
                fda_ManInvDetail.InsertCommand = l_CommandBuilder.GetInsertCommand()
                fda_ManInvDetail.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
                fda_ManInvDetail.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

                ' Set the merge option on conflict to overwrite
                l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                l_CommandBuilder = Nothing

                ' Build the Payment Invoice Adapter to populate the Payment table for Invoice Payments
                If fs_InvPayTransactionID <> "" Then
                    ' The stored Payment record of the invoice payment is selected only when one
                    ' exists. Otherwise an empty schema query keeps the adapter ready to insert a
                    ' new payment.
                    fs_SQL = "SELECT * FROM Payment " _
                        & "WHERE PayID =" _
                        & If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & fs_InvPayTransactionID & "}}", " '{" & fs_InvPayTransactionID & "}'") _
                        & ";"

                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If
                fda_InvoicePayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

                ' Fill the Commandbuilder
                l_CommandBuilder = New OleDbCommandBuilder(fda_InvoicePayment)

                ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
                fda_InvoicePayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
                fda_InvoicePayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
                fda_InvoicePayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

                ' Set the merge option on conflict to overwrite
                l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                l_CommandBuilder = Nothing

                ' Build the Payment Invoice Adapter to populate the Payment table for Retainer Payments
                If fs_RetainerTransactionID <> "" Then
                    fs_SQL = "SELECT * FROM Payment " _
                        & "WHERE PayID =" _
                        & If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & fs_RetainerTransactionID & "}}", " '{" & fs_RetainerTransactionID & "}'") _
                        & ";"

                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If
                fda_RetainerPayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

                ' Fill the Commandbuilder
                l_CommandBuilder = New OleDbCommandBuilder(fda_RetainerPayment)

                ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
                fda_RetainerPayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
                fda_RetainerPayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
                fda_RetainerPayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

                ' Set the merge option on conflict to overwrite
                l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                l_CommandBuilder = Nothing

                ' Set the variables for the existing details
                fb_HasOldInvoicePayment = fs_InvPayTransactionID <> ""
                fb_HasOldRetainerPayment = fs_RetainerTransactionID <> ""

                ' Detail lines are told apart by ManInvItemType, 1 for the service line and 0 for
                ' the expense line, matching what fp_CreateInvoice writes.
                If f_DataSet.Tables("ManInv").Rows.Count > 0 Then
                    Dim fa_Rows() As DataRow
                    fa_Rows = f_DataSet.Tables("ManInv").Select("ManInvItemType = 1")
                    If fa_Rows.Length > 0 Then
                        fb_HasOldServiceLine = True
                    End If
                    fa_Rows = f_DataSet.Tables("ManInv").Select("ManInvItemType = 0")
                    If fa_Rows.Length > 0 Then
                        fb_HasOldExpenseLine = True
                    End If
                End If

            Else
                ' no BBF rows yet, so build the adapters for new rows
                fp_CreateDataSchemaOnly(True)
            End If 'If there is a Project Transaction

        Else
            Dim fs_InvTransactionID As String = ""
            Dim fs_InvPayTransactionID As String = ""
            Dim fs_RetainerTransactionID As String = ""
            Dim l_CommandBuilder As OleDbCommandBuilder

            ' get the details required to add additional lines
            If fs_InvoiceNo = "0" Then
                fb_IsRetainerOnlyBBF = True
            End If
            fs_SQL = "SELECT * FROM TransactionTable " _
                & "WHERE ProjectID='" & Replace(fdr_CurrentProjectRow(0)("ProjectID") & "", "'", "''") & "' AND IsBBF=-1;"
            fda_TransactionTable = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
            f_DataSet = New DataSet
            ' The table names given to Fill here are the names every later method uses. The other
            ' three tables are filled only when BBF rows exist; otherwise fp_CreateDataSchemaOnly
            ' creates a new DataSet with all four.
            fda_TransactionTable.Fill(f_DataSet, "TransactionTable")

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_TransactionTable)

            ' Fill the Insert, Update and Delete Commands for Employee Table
            fda_TransactionTable.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
            l_CommandBuilder = Nothing

            ' test for data
            If f_DataSet.Tables("TransactionTable").Rows.Count > 0 Then
                If fb_IsRetainerOnlyBBF = False Then
                    fb_IsExistingInv = True
                End If

                ' get the Invoice Tranaction Row
                fdr_TransactionInvoice = f_DataSet.Tables("TransactionTable").Select("ISNULL(PayID,'') = ''")
                fs_InvTransactionID = If(fdr_TransactionInvoice.Length > 0, fdr_TransactionInvoice(0)("TransactionID").ToString(), "")

                ' get the Payment Transaction from the transactiontable if any, for the BBF invoice
                fdr_TransactionPayment = f_DataSet.Tables("TransactionTable").Select("PAYID <> '' AND TransactionInvNum <> 0")
                fs_InvPayTransactionID = If(fdr_TransactionPayment.Length > 0, fdr_TransactionPayment(0)("PayID").ToString(), "")

                ' A stored send flag of B marks the invoice as posted. fp_CreateInvoice writes B
                ' when a paid amount is entered and Y otherwise, so a balance saved with a payment
                ' reads as posted here. Without an invoice row the value is False.
                Dim fb_IsPosted As Boolean = If(fdr_TransactionInvoice.Length > 0, fdr_TransactionInvoice(0)("TransactionInvSendBillFlag").ToString() = "B", False)
                ' Get the Retainer Transaction from transactiontable if any, for the BBF invoice
                fdr_TransactionRetainer = f_DataSet.Tables("TransactionTable").Select("TransactionInvNum = '0'")
                fs_RetainerTransactionID = If(fdr_TransactionRetainer.Length > 0, fdr_TransactionRetainer(0)("PayID").ToString(), "")

                If fb_IsRetainerOnlyBBF = False Then
                    ' Build the Manaul Invoice Detail Adpater to populate the manInv detail table for additional lines
                    fs_SQL = "SELECT * FROM ManInvDetail " _
                        & "WHERE TransactionID=" _
                        & If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & fs_InvTransactionID & "}}", " '{" & fs_InvTransactionID & "}'") _
                        & ";"
                Else
                    fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"
                End If

                fda_ManInvDetail = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
                ' Fill creates the ManInv table even for a retainer-only balance, where the WHERE
                ' 1=2 query leaves it empty.
                fda_ManInvDetail.Fill(f_DataSet, "ManInv")

                ' Fill the Commandbuilder
                l_CommandBuilder = New OleDbCommandBuilder(fda_ManInvDetail)

                ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
                fda_ManInvDetail.InsertCommand = l_CommandBuilder.GetInsertCommand()
                fda_ManInvDetail.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
                fda_ManInvDetail.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

                ' Set the merge option on conflict to overwrite
                l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                l_CommandBuilder = Nothing

                ' Build the Payment Invoice Adapter to populate the Payment table for Invoice Payments
                If fs_InvPayTransactionID <> "" Then
                    fs_SQL = "SELECT * FROM Payment " _
                        & "WHERE PayID =" _
                        & If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & fs_InvPayTransactionID & "}}", " '{" & fs_InvPayTransactionID & "}'") _
                        & ";"

                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If
                fda_InvoicePayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
                fda_InvoicePayment.Fill(f_DataSet, "InvoicePayment")

                ' Fill the Commandbuilder
                l_CommandBuilder = New OleDbCommandBuilder(fda_InvoicePayment)

                ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
                fda_InvoicePayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
                fda_InvoicePayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
                fda_InvoicePayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

                ' Set the merge option on conflict to overwrite
                l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                l_CommandBuilder = Nothing

                ' Build the Payment Invoice Adapter to populate the Payment table for Retainer Payments
                If fs_RetainerTransactionID <> "" Then
                    fs_SQL = "SELECT * FROM Payment " _
                        & "WHERE PayID =" _
                        & If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & fs_RetainerTransactionID & "}}", " '{" & fs_RetainerTransactionID & "}'") _
                        & ";"

                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If
                fda_RetainerPayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
                fda_RetainerPayment.Fill(f_DataSet, "RetainerPayment")

                ' Fill the Commandbuilder
                l_CommandBuilder = New OleDbCommandBuilder(fda_RetainerPayment)

                ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
                fda_RetainerPayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
                fda_RetainerPayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
                fda_RetainerPayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

                ' Set the merge option on conflict to overwrite
                l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                l_CommandBuilder = Nothing

                ' Set the variables for the existing details
                fb_HasOldInvoicePayment = fs_InvPayTransactionID <> ""
                fb_HasOldRetainerPayment = fs_RetainerTransactionID <> ""

                If f_DataSet.Tables("ManInv").Rows.Count > 0 Then
                    Dim fa_Rows() As DataRow
                    fa_Rows = f_DataSet.Tables("ManInv").Select("ManInvItemType = 1")
                    If fa_Rows.Length > 0 Then
                        fb_HasOldServiceLine = True
                    End If
                    fa_Rows = f_DataSet.Tables("ManInv").Select("ManInvItemType = 0")
                    If fa_Rows.Length > 0 Then
                        fb_HasOldExpenseLine = True
                    End If
                End If

                ' For a retainer-only balance the invoice boxes are not filled here and are left
                ' to fp_RecalcBBF. Otherwise each box shows the stored amount formatted with
                ' Session("Decimal_Places") digits.
                If fb_IsRetainerOnlyBBF = False Then
                    ' fill the invoice part
                    txtDateAsof.Text = fdr_TransactionInvoice(0)("InvoiceDate")
                    txtservicebilled.Text = FormatCurrency(fdr_TransactionInvoice(0)("ServiceAmt"), Session("Decimal_Places"))
                    txtservicetaxbilled.Text = FormatCurrency(fdr_TransactionInvoice(0)("ServiceTaxAmt"), Session("Decimal_Places"))
                    txtmstbilled.Text = FormatCurrency(fdr_TransactionInvoice(0)("MainServiceTaxAmt"), Session("Decimal_Places"))
                    txtexpensebilled.Text = FormatCurrency(fdr_TransactionInvoice(0)("ExpAmt"), Session("Decimal_Places"))
                    txtexpensetaxbilled.Text = FormatCurrency(fdr_TransactionInvoice(0)("ExpTaxAmt"), Session("Decimal_Places"))
                    txtmetbilled.Text = FormatCurrency(fdr_TransactionInvoice(0)("MainExpenseTaxAmt"), Session("Decimal_Places"))
                    ' Without payment view rights txtpaid is not filled, and fp_RecalcBBF later
                    ' sets it to zero if it is empty.
                    If gf_GetSingleSecuritySetting(SecurityModuleID.Payment, SecurityOperation.View) Then
                        ' fdr_TransactionPayment(0) is read only when fb_HasOldInvoicePayment is
                        ' set, which happens exactly when the payment select found a row.
                        txtpaid.Text = If(fb_HasOldInvoicePayment, FormatCurrency(fdr_TransactionPayment(0)("TransactionPayAmtApplied"), Session("Decimal_Places")), FormatCurrency(0, Session("Decimal_Places")))
                    End If


                    txtdiscountsapplied.Text = FormatCurrency(fdr_TransactionInvoice(0)("TransactionInvDiscount"), Session("Decimal_Places"))
                    txtretainerapplied.Text = FormatCurrency(fdr_TransactionInvoice(0)("InvRetainerAmtApplied"), Session("Decimal_Places"))

                End If

                ' fill the retainer section 
                If fdr_TransactionRetainer.Length > 0 Then
                    ' The retainer received amount comes from the retainer row even when there is
                    ' no invoice row, so a retainer-only balance still shows its amount.
                    txtretainerreceived.Text = FormatCurrency(fdr_TransactionRetainer(0)("TransactionPayAmtApplied"), Session("Decimal_Places"))
                End If
                ' get the existing records
                Me.ViewState("f_DataSet") = f_DataSet

                ' A posted invoice is locked with the posted message only when the user may not
                ' edit posted invoices. Otherwise a stored payment still locks it with the
                ' delete-the-payment message. The posted check comes first, so at most one message
                ' appears.
                If fb_IsPosted = True AndAlso Not Me.ViewState("fb_AllowEditPostedInvoice") Then
                    'Locks the CTL screen based on the posted status
                    fp_LockTxtBoxes(pnlOpeningBalance, True)
                ElseIf fb_HasOldInvoicePayment Then
                    'Locks the screen if the invoice has a payment
                    fp_LockTxtBoxes(pnlOpeningBalance, False)
                End If
                ' recalc the BBF on existing data
                fp_RecalcBBF()
            Else
                ' load the defaults and build the empty schema
                fp_CreateDataSchemaOnly(False)
            End If 'If there is a Project Transaction

        End If

    End Sub

#End Region ' fp_GetExistingInvoiceDetails

#Region "Create Data Objects"

    ''' <summary>
    ''' Called from Page_Load on the first request only. A non-empty invoice number loads the stored
    ''' rows, and an empty one builds the empty DataSet and defaults. Errors go to
    ''' gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_CreateDataObjects(ByVal pInvoiceNumber As String)
        '---------------------------------------------------------------------------------------------
        ' Procedure 	:	fp_CreateDataObjects
        ' Description	:	Creates the Dataset and the necessary dataadapters based on the presence
        '                   of old data or not.
        ' Modification history:
        '   ??/??/????  Created
        '   02/21/2007  Used fb_AllowEditPostedInvoice flag for security
        '   03/08/2007  Consolidated load functions
        '---------------------------------------------------------------------------------------------
        Try
            If pInvoiceNumber <> "" Then
                fp_GetExistingInvoiceDetails(False) 'Get the Existing Invoice Details
            Else
                'Create Dataschema only
                fp_CreateDataSchemaOnly(False)
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try


    End Sub

    ''' <summary>
    ''' Builds the four adapters on WHERE 1=2 queries. With pCreateInvoice True (during a save) it
    ''' only builds the adapters and relies on the DataSet already in ViewState. With False (first
    ''' request) it also sets the default box values, creates a DataSet with four empty tables and
    ''' stores it in ViewState.
    ''' </summary>
    Private Sub fp_CreateDataSchemaOnly(ByVal pCreateInvoice As Boolean)

        If pCreateInvoice Then
            Dim l_CommandBuilder As OleDbCommandBuilder
            ' create the data from scratch, just build the schema

            fs_SQL = "SELECT * FROM TransactionTable WHERE 1=2;"
            ' No Fill here: during a save, the rows to insert are added to the ViewState DataSet,
            ' whose tables were created from the same empty queries on the first request.
            fda_TransactionTable = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_TransactionTable)

            ' Fill the Insert, Update and Delete Commands
            fda_TransactionTable.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges

            ' Build the Manaul Invoice Detail Adpater to populate the manInv detail table for additional lines
            fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"

            fda_ManInvDetail = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_ManInvDetail)

            ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
            fda_ManInvDetail.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_ManInvDetail.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_ManInvDetail.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges


            ' Build the Payment Invoice Adapter to populate the Payment table for Invoice Payments
            fs_SQL = "SELECT * FROM Payment WHERE 1=2;"

            fda_InvoicePayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_InvoicePayment)

            ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
            fda_InvoicePayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_InvoicePayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_InvoicePayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges


            ' Build the Payment Invoice Adapter to populate the Payment table for Retainer Payments

            fda_RetainerPayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_RetainerPayment)

            ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
            fda_RetainerPayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
            ' Both payment adapters work on the Payment table; the retainer one is built from the
            ' same schema query still held in fs_SQL.
            fda_RetainerPayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_RetainerPayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges

        Else

            Dim l_CommandBuilder As OleDbCommandBuilder

            ' Set the Defaults for the control values
            fp_DefaultValues()

            ' Create the Dataset
            fs_SQL = "SELECT * FROM TransactionTable WHERE 1=2;"
            ' First-request branch. The defaults are set before the tables are created, and the
            ' DataSet is stored in ViewState at the end so a later save can add rows to it.
            ' Adapters built here are not kept for the save, which rebuilds its own.
            fda_TransactionTable = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
            f_DataSet = New DataSet
            ' Fill on a WHERE 1=2 query creates the TransactionTable columns without rows; the
            ' same pattern below creates ManInv, InvoicePayment and RetainerPayment.
            fda_TransactionTable.Fill(f_DataSet, "TransactionTable")

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_TransactionTable)

            ' Fill the Insert, Update and Delete Commands for Employee Table
            fda_TransactionTable.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges

            ' Build the Manaul Invoice Detail Adpater to populate the manInv detail table for additional lines
            fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"

            fda_ManInvDetail = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
            fda_ManInvDetail.Fill(f_DataSet, "ManInv")

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_ManInvDetail)

            ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
            fda_ManInvDetail.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_ManInvDetail.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_ManInvDetail.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges

            ' Payment Invoice Adapter to populate the Payment table for Invoice Payments
            fs_SQL = "SELECT * FROM Payment WHERE 1=2;"

            fda_InvoicePayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
            fda_InvoicePayment.Fill(f_DataSet, "InvoicePayment")

            ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
            fda_InvoicePayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_InvoicePayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_InvoicePayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder = New OleDbCommandBuilder(fda_InvoicePayment)
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges

            ' Payment Invoice Adapter to populate the Payment table for Retainer Payments
            fda_RetainerPayment = New OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
            ' RetainerPayment is filled from the same Payment schema query as InvoicePayment,
            ' giving two separate tables with identical columns.
            fda_RetainerPayment.Fill(f_DataSet, "RetainerPayment")

            ' Fill the Commandbuilder
            l_CommandBuilder = New OleDbCommandBuilder(fda_RetainerPayment)

            ' Fill the Insert, Update and Delete Commands for ManInvDetail Table
            fda_RetainerPayment.InsertCommand = l_CommandBuilder.GetInsertCommand()
            fda_RetainerPayment.UpdateCommand = l_CommandBuilder.GetUpdateCommand()
            fda_RetainerPayment.DeleteCommand = l_CommandBuilder.GetDeleteCommand()

            ' Set the merge option on conflict to overwrite
            l_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
            ' get the existing records
            Me.ViewState("f_DataSet") = f_DataSet
        End If
    End Sub

#End Region ' Create Data Objects

#Region "Check Valid entries in the screen"

    ''' <summary>
    ''' Walks the text boxes in pnlOpeningBalance and sets flags by control ID. It only ever sets
    ''' flags to True, so the caller must clear them first. A box whose text CDec cannot read raises
    ''' an exception at that box, and the flags of boxes after it stay unset.
    ''' </summary>
    Private Sub fp_CheckValidEntries(ByRef pContainer As WebControls.Panel)
        '---------------------------------------------------------------------------------------------
        ' Procedure 	:	fp_CheckValidEntries
        ' Description	:	Checks the valid entries in the screen and sets the flags for line details
        ' Modification history:
        '   ??/??/????  Created
        '   04/30/2007  Moved extension method GetAllControls to WSExtensions in App code
        '---------------------------------------------------------------------------------------------

        Try
            Dim fol_Controls As List(Of Control) = pnlOpeningBalance.GetAllControls()
            Dim fi_Count As Integer
            For fi_Count = 0 To fol_Controls.Count - 1
                If TypeOf (fol_Controls(fi_Count)) Is TextBox Then
                    ' IDs are compared in upper case, so the case used in markup does not matter.
                    ' Boxes with other IDs, such as txtDateAsof, txtdiscountsapplied and txtBBF,
                    ' are ignored.
                    Select Case CType(fol_Controls(fi_Count), TextBox).ID.ToString.ToUpper
                        ' Any non-zero service, service tax or MST amount asks for the service
                        ' detail line; for example, service 0 with service tax 25 still sets both
                        ' flags.
                        Case "TXTSERVICEBILLED", "TXTSERVICETAXBILLED", "TXTMSTBILLED"
                            If CDec(CType(fol_Controls(fi_Count), TextBox).Text) <> 0 Then
                                fb_ValidBBFEntry = True
                                fb_HasManInvServiceDetail = True
                            End If

                        ' The expense group works the same way: any non-zero expense, expense tax
                        ' or MET amount asks for the expense detail line.
                        Case "TXTEXPENSEBILLED", "TXTEXPENSETAXBILLED", "TXTMETBILLED"
                            If CDec(CType(fol_Controls(fi_Count), TextBox).Text) <> 0 Then
                                fb_ValidBBFEntry = True
                                fb_HasManInvExpDetail = True
                            End If

                        ' A non-zero paid amount asks for the invoice payment rows; a paid amount
                        ' alone does not make the entry valid.
                        Case "TXTPAID"
                            If CDec(CType(fol_Controls(fi_Count), TextBox).Text) <> 0 Then
                                fb_HasInvoicePayment = True
                            End If

                        Case "TXTRETAINERAPPLIED"
                            If CDec(CType(fol_Controls(fi_Count), TextBox).Text) <> 0 Then
                                fb_HasRetainerApplied = True
                            End If

                        ' A non-zero retainer received amount asks for the retainer transaction
                        ' row and its Payment record.
                        Case "TXTRETAINERRECEIVED"
                            If CDec(CType(fol_Controls(fi_Count), TextBox).Text) <> 0 Then
                                fb_HasRetainerPayment = True
                            End If

                    End Select

                End If
            Next fi_Count

        Catch ex As Exception
            gp_ExceptionHandler(ex, True, "")
        End Try

    End Sub

#End Region ' Check Valid Entries In the Screen

#Region "Get New inv Number"

    ''' <summary>
    ''' Returns, by reference, a number and a tag for a new invoice. It first draws the next
    ''' automatic number through gp_GetLastInvNum and gf_AutoIncrement and cuts it to 95 characters;
    ''' the tag keeps any braces and the number drops them. A project with UseCustomInvNum at -1
    ''' replaces both with its prefix, its stored number plus one, and its postfix.
    ''' </summary>
    Private Sub GetNewInvNumberMI(ByRef pNewInvNumber As String, ByRef pInvNumberTag As String)

        ' Set last invoice number for auto increment
        gp_GetLastInvNum(HttpContext.Current.Session, -1)

        Dim fs_NewTransInvNumpre As String = gf_AutoIncrement(Session, gs_LastInvNum, "LastInvNum", False, "INV_NEXT")
        Dim fdr_InvDetail As DataRow


        If (fs_NewTransInvNumpre <> "") Then
            ' Keep the invoice number within 95 characters
            If (fs_NewTransInvNumpre.Length > 95) Then
                ' Example: a 100-character result keeps its first 95 characters; shorter or empty
                ' results pass through unchanged.
                fs_NewTransInvNumpre = fs_NewTransInvNumpre.Substring(0, 95)
            End If
        End If

        pInvNumberTag = fs_NewTransInvNumpre
        ' Example: a drawn value {INV7} keeps its braces in pInvNumberTag and becomes INV7 in
        ' pNewInvNumber.
        fs_NewTransInvNumpre = Replace(Replace(fs_NewTransInvNumpre, "{", ""), "}", "")
        pNewInvNumber = fs_NewTransInvNumpre
        Dim pedFrefix As String = ""
        Dim fs_InvalueNumber As String = ""
        Dim pedFpostfix As String = ""
        Dim fs_InvDetailSQL As String

        fs_InvDetailSQL = "Select UseCustomInvNum, InvPrefix, InvNum, InvPostFix " _
        & "from Project where ProjectID = '" & Replace(fdr_CurrentProjectRow(0)("ProjectID") & "", "'", "''") & "" _
        & "';"
        ' The project row is read with its own query rather than taken from fdr_CurrentProjectRow,
        ' so it reflects the database at save time; Rows(0) requires the project to exist.
        fdr_InvDetail = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), fs_InvDetailSQL, True).Rows(0)
        ' -1 is the same true value this page writes into flag columns. Example: prefix P-, InvNum
        ' 41 and postfix /A give P-42/A as the number and 42 as the tag. An empty or non-numeric
        ' InvNum makes Convert.ToInt64 throw.
        If fdr_InvDetail("UseCustomInvNum") = -1 Then
            pedFrefix = fdr_InvDetail("InvPrefix") & ""
            fs_InvalueNumber = fdr_InvDetail("InvNum") & ""
            pedFpostfix = fdr_InvDetail("InvPostfix") & ""
            fs_InvalueNumber = (Convert.ToInt64(fs_InvalueNumber) + 1).ToString
            fs_NewTransInvNumpre = pedFrefix & fs_InvalueNumber & pedFpostfix
            pInvNumberTag = fs_InvalueNumber
            pNewInvNumber = fs_NewTransInvNumpre
        End If
        '------------------------------------------------

    End Sub

#End Region ' Get New Inv Number

#Region "Create the Invoice or print it"

    ''' <summary>
    ''' Drives a save. It checks the retainer amounts, rebuilds the adapters and sets the entry
    ''' flags. It then edits or adds up to three TransactionTable rows, two Payment records and two
    ''' ManInvDetail lines in the ViewState DataSet and writes them with fp_UpdataData. After a good
    ''' write it calls the AR routines with the three transaction IDs and either shows a summary or
    ''' prints.
    ''' </summary>
    Private Function fp_CreateInvoice(ByRef pIsUpdate As Boolean, Optional ByVal pIsPrintOrPreview As Boolean = False, Optional ByVal pIsPrint As Boolean = False) As Boolean
        '---------------------------------------------------------------------------------------------
        ' Procedure 	:	fp_CreateInvoice
        ' Description	:	Creates the Invoice Based on the values entered in the screen ad also 
        '                   if it creates additional lines for each of the line
        ' Modification history:
        '   ??/??/????  Created
        '   01/24/2007  Added company name as a line user defined abbreviation
        '   03/07/2007  Consolidated issuing of multiple ManInvDetail lines
        '---------------------------------------------------------------------------------------------

        Try
            ' The inner Try guards only the retainer check. If either box cannot be read as a
            ' number, the exception is dropped and the save carries on, leaving later conversions
            ' to reach the outer handler.
            Try
                ' Check if the values of retainer applied is less
                If Me.txtretainerapplied.Text = "" Then
                    txtretainerapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
                End If

                If Me.txtretainerreceived.Text = "" Then
                    txtretainerreceived.Text = FormatCurrency(0, Session("Decimal_Places"))
                End If

                ' Example: applied 500 with received 300 shows the alert, copies 300 into the
                ' applied box and stops without saving; applied 300 passes.
                If CDec(Me.txtretainerapplied.Text) > CDec(Me.txtretainerreceived.Text) Then
                    Alert.Show("Retainer applied cannot be greater than Retainer Received.", "", False, "", Page.Title)
                    txtretainerapplied.Text = txtretainerreceived.Text
                    Exit Function
                End If
            Catch ex As Exception

            End Try

            ' Steps to Create the Invoice
            If fs_InvoiceNo <> "" Then
                ' A stored balance reloads its adapters and flags from the ViewState rows, and a
                ' new one gets only empty adapters. Either way, the rows edited below belong to
                ' the ViewState DataSet.
                fp_GetExistingInvoiceDetails(True) 'Gets the existing details
            Else
                ' create the data schema for the dataadapter
                fp_CreateDataSchemaOnly(True)
            End If

            ' Recalculate the BBF
            fp_RecalcBBF()

            ' set the variables
            fb_ValidBBFEntry = False
            ' The entry flags are cleared before fp_CheckValidEntries because that method only
            ' ever sets them to True.
            fb_HasInvoicePayment = False
            fb_HasInvoicePayment = False
            fb_HasRetainerApplied = False
            fb_HasManInvServiceDetail = False
            fb_HasManInvExpDetail = False
            fp_CheckValidEntries(pnlOpeningBalance)

            ' Cancel the attempt to save a balance of 0.00 invoice.
            If Not fb_ValidBBFEntry Then
                ' Example: a balance with only a paid amount of 100 and every service and expense
                ' box at zero is refused here, and nothing is written.
                Alert.Show("This invoice requires a non zero Service or Expense amount to process.", "", False, "", Page.Title)
                Exit Try
            End If

            ' Send change the flag
            Dim fs_SendFlag As String = ""

            ' The paid text is compared with a formatted zero as text: equal gives send flag Y,
            ' and anything else gives B, which fp_GetExistingInvoiceDetails later reads as posted.
            ' The text must match the FormatCurrency output exactly to count as zero.
            If txtpaid.Text <> FormatCurrency("0", Session("Decimal_Places")) Then
                fs_SendFlag = "B"
            Else
                fs_SendFlag = "Y"
            End If

            ' for the transactiontable
            Dim fs_ProjCurrencyFormat As String = ""
            Dim fd_ProjCurrencyMult As Single
            ' gp_subGetCurMF fills the project currency's multiplier and format by reference; both
            ' are written on the invoice and retainer rows.
            mdlGProc.gp_subGetCurMF(fdr_CurrentProjectRow(0)("CurrencyID").ToString & "", fd_ProjCurrencyMult, fs_ProjCurrencyFormat)
            Dim fd_InvAmt As Double

            ' create the invoice number if required
            Dim fs_InvNumTrans As String = ""
            Dim fs_InvNumTag As String = ""

            ' A new number is drawn only for a new invoice. An existing invoice keeps its stored
            ' TransactionInvNum, and the reference and RF numbers below are derived from it.
            If fb_IsExistingInv AndAlso Not fdr_TransactionInvoice Is Nothing AndAlso fdr_TransactionInvoice.Length > 0 Then
                fs_InvNumTrans = fdr_TransactionInvoice(0)("TransactionInvNum") & ""
            Else
                ' GetNewInvNumberMI also applies the project's custom prefix and postfix numbering
                ' when the project uses it.
                GetNewInvNumberMI(fs_InvNumTrans, fs_InvNumTag)
            End If

            ' Both numbers are derived from the trimmed invoice number and may come back as
            ' DBNull, which the rows below then store as NULL.
            Dim pReferenceNumberRefNumber = mdlGProc.gf_GETReferenceNum(Trim(fs_InvNumTrans) & "")
            Dim pReferenceNumberRFNumber = mdlGProc.gf_GetRFNumber(Trim(fs_InvNumTrans) & "")

            ' A fresh GUID is drawn for every ID, and the ones for stored rows are replaced below.
            ' Updates therefore keep their keys, and the AR calls receive the stored IDs.
            Dim fg_PayTransID As Guid = Guid.NewGuid
            Dim fg_RetainerPayTransID As Guid = Guid.NewGuid
            Dim InvoiceTransactionId As Guid = Guid.NewGuid
            Dim InvoicePaymentTransactionID As Guid = Guid.NewGuid
            Dim RetainerPaymentTransactionId As Guid = Guid.NewGuid
            ' The stored invoice key is kept only on an update that has an invoice row. A
            ' retainer-only balance ("0") has no such row, so its invoice row gets the new key.
            If pIsUpdate = True AndAlso Not fdr_TransactionInvoice Is Nothing AndAlso fdr_TransactionInvoice.Length > 0 Then
                InvoiceTransactionId = New Guid(fdr_TransactionInvoice(0)("TransactionID").ToString())
            End If
            ' The stored payment key is kept only when a payment is stored and one is still
            ' entered. If the amount is now zero, fp_UpdataData deletes the stored rows, and the
            ' new GUID is not written to any row.
            If fb_HasOldInvoicePayment AndAlso fb_HasInvoicePayment Then
                InvoicePaymentTransactionID = New Guid(fdr_TransactionPayment(0)("TransactionID").ToString())
            End If
            If fb_HasOldRetainerPayment AndAlso fb_HasRetainerPayment Then
                RetainerPaymentTransactionId = New Guid(fdr_TransactionRetainer(0)("TransactionID").ToString())
            End If

            '----------------------------------------------------
            '  Default Values
            '----------------------------------------------------

            Dim fs_ARAcct, fs_Incomeacct As String
            Dim fd_ConValue As Decimal
            Dim fg_ClassID As Guid = Guid.Empty
            fs_ARAcct = ""
            fs_Incomeacct = ""
            fd_ConValue = 0
            Dim fs_LiabilityAcct As String = ""
            ' Sum of the billed amounts and taxes, less the discount and the retainer applied
            fd_InvAmt = 0

            ' Example: service 1000, service tax 50, expense 200 and expense tax 10 with no MET or
            ' MST, a discount of 60 and a retainer applied of 100 give 1260 - 60 - 100 = 1100 as
            ' TransactionInvBillAmt.
            fd_InvAmt += CDbl(Me.txtservicebilled.Text)
            fd_InvAmt += CDbl(Me.txtexpensebilled.Text)
            fd_InvAmt += CDbl(Me.txtservicetaxbilled.Text)
            fd_InvAmt += CDbl(Me.txtexpensetaxbilled.Text)
            fd_InvAmt += CDbl(Me.txtmetbilled.Text)
            fd_InvAmt += CDbl(Me.txtmstbilled.Text)

            fd_InvAmt -= CDbl(Me.txtdiscountsapplied.Text)

            fd_InvAmt -= CDbl(Me.txtretainerapplied.Text)

            ' for the transactiontable
            Dim f_RowTransaction As DataRow

            '---------------------------------------------
            '	for the manInvDetail rows
            '---------------------------------------------
            If pIsUpdate = True AndAlso Not fdr_TransactionInvoice Is Nothing AndAlso fdr_TransactionInvoice.Length > 0 Then
                ' BeginEdit holds the stored row in edit mode until EndEdit after all columns are
                ' set. A new row is created from the ViewState table and is added only once it is
                ' filled.
                f_RowTransaction = fdr_TransactionInvoice(0)
                f_RowTransaction.BeginEdit()
            Else
                f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow
            End If
            ' create the new row
            '*********************************************************
            ' Fill the Transaction Row
            '********************************************************* 

            With f_RowTransaction
                ' TransactionDate and LastUpdated are stored in UTC, while InvoiceDate is the date
                ' typed in the box, read with CDate in the current culture.
                .Item("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                .Item("InvoiceDate") = CDate(Me.txtDateAsof.Text.Trim)
                .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ' no data
                .Item("calcAmtBilledtoDate") = 0
                .Item("calcAmtCreditedtoDate") = 0
                .Item("calcAmtOwedtoDate") = 0
                .Item("calcAmtPaidtoDate") = 0
                .Item("calcAmtWriteOfftoDate") = 0
                .Item("calcHoursWorked") = 0
                .Item("calcLastBillAmt") = 0
                .Item("calcLastBillInvNum") = 0
                ' The calc columns around this one start at zero for this balance; this one
                ' carries the paid amount instead.
                .Item("calcLastBillPayAmt") = CDec(txtpaid.Text)
                .Item("ProjectID") = fdr_CurrentProjectRow(0)("ProjectID") & ""
                ' The contract amount is copied only when the project holds a positive value; NULL
                ' or zero leaves 0.
                If Not IsDBNull(fdr_CurrentProjectRow(0)("ProjectConAmt")) AndAlso fdr_CurrentProjectRow(0)("ProjectConAmt") > 0.0 Then
                    fd_ConValue = fdr_CurrentProjectRow(0)("ProjectConAmt")
                End If

                ' Each account falls back to a default constant when the project leaves it NULL.
                ' fs_LiabilityAcct is used later as the income account of the payment rows and the
                ' detail lines.
                If Not IsDBNull(fdr_CurrentProjectRow(0)("IncomeAccountID")) Then
                    fs_Incomeacct = fdr_CurrentProjectRow(0)("IncomeAccountID")
                Else
                    fs_Incomeacct = ccDefaultIncomeAccount
                End If
                If Not IsDBNull(fdr_CurrentProjectRow(0)("ARAccountId")) Then
                    fs_ARAcct = fdr_CurrentProjectRow(0)("ARAccountId")
                Else
                    fs_ARAcct = ccARAccount
                End If
                If Not IsDBNull(fdr_CurrentProjectRow(0)("LiabilityAccountID")) Then
                    fs_LiabilityAcct = fdr_CurrentProjectRow(0)("LiabilityAccountID")
                Else
                    fs_LiabilityAcct = cDefaultRetainerLiabilityAccount
                End If
                If Not IsDBNull(fdr_CurrentProjectRow(0)("ClassID")) Then
                    fg_ClassID = fdr_CurrentProjectRow(0)("ClassID")
                End If

                ' A stored invoice keeps its TransactionID and TransactionInvNum. For it,
                ' fs_InvNumTrans is read back from the row, so the summary and the print use the
                ' stored number.
                If Not fb_IsExistingInv Then
                    .Item("TransactionID") = InvoiceTransactionId
                End If
                .Item("TransactionInvBillAmt") = fd_InvAmt
                .Item("TransactionInvDiscount") = CDec(txtdiscountsapplied.Text)
                If Not fb_IsExistingInv Then
                    .Item("TransactionInvNum") = fs_InvNumTrans
                Else
                    fs_InvNumTrans = .Item("TransactionInvNum")
                End If

                ' Guid.Empty means the project has no class, and the column is set to NULL
                ' instead.
                If fg_ClassID <> Guid.Empty Then
                    .Item("ClassID") = fg_ClassID
                Else
                    .Item("ClassID") = DBNull.Value
                End If

                .Item("ARAccountID") = fs_ARAcct
                .Item("IncomeAccountID") = fs_Incomeacct
                .Item("ProjectConAmt") = fd_ConValue
                .Item("InvRetainerAmtApplied") = CDec(txtretainerapplied.Text)
                .Item("TransactionInvSendBillFlag") = fs_SendFlag
                .Item("InvSendStatementFlag") = "Y"
                .Item("TransactionJointInv") = 0
                ' -1 marks the invoice row as a manual invoice, while the payment and retainer
                ' rows below write 0.
                .Item("TransactionManInv") = -1 'manual invoice
                .Item("TransactionManInvMiscAmt") = 0
                .Item("TransactionManInvPaidToday") = CDec(txtpaid.Text)
                .Item("ServiceTaxAmt") = CDec(txtservicetaxbilled.Text)
                .Item("ExpTaxAmt") = CDec(txtexpensetaxbilled.Text)
                .Item("ServiceAmt") = CDec(txtservicebilled.Text)
                .Item("ExpAmt") = CDec(txtexpensebilled.Text)
                .Item("MainServiceTaxAmt") = CDec(txtmstbilled.Text)
                .Item("MainExpenseTaxAmt") = CDec(txtmetbilled.Text)
                .Item("ClientID") = fdr_CurrentProjectRow(0)("ClientID") & ""

                .Item("calcServiceAmtBilledtoDate") = 0
                .Item("calcExpAmtBilledtoDate") = 0
                .Item("EmployeeID") = Session("gs_UserID").ToString
                .Item("IsDraft") = 0
                .Item("CRA") = 0
                .Item("PRA") = CDec(txtretainerapplied.Text)
                'The values are based on main currency
                .Item("CurrentMultiplier") = fd_ProjCurrencyMult
                .Item("CurrencyDataFormat") = fs_ProjCurrencyFormat

                'Added on Dec 24 2007 to automatically push the values for the calc field as zero.
                .Item("calcServiceTaxAmtBilledtoDate") = 0
                .Item("calcMSTBilledToDate") = 0
                .Item("calcMETBilledToDate") = 0
                .Item("calcExpTaxAmtBilledToDate") = 0
                'End of Addition Dec 24 2007

                .Item("RetainageAmount") = 0
                .Item("FixedFee") = 0
                .Item("RetainagePayAmt") = 0
                .Item("CalcRetainageAmtToDate") = 0
                .Item("CalcRetainagePayAmtToDate") = 0
                .Item("calcExtraTaxAmtBilledToDate") = 0
                .Item("ExtraExpAmount") = CDec(txtexpensebilled.Text)
                .Item("calcExtraExpAmountBilledToDate") = 0
                .Item("ExtraExpTaxAmount") = 0
                .Item("calcExtraExpTaxAmtBilledToDate") = 0
                .Item("HasLinkedFiles") = 0
                .Item("ApprovalStatus") = 0
                'added done for reference number and rf number activation
                If pReferenceNumberRefNumber Is DBNull.Value Then
                    .Item("ReferenceNum") = DBNull.Value
                Else
                    .Item("ReferenceNum") = pReferenceNumberRefNumber
                End If
                If pReferenceNumberRFNumber Is DBNull.Value Then
                    .Item("RFNumber") = DBNull.Value
                Else
                    .Item("RFNumber") = pReferenceNumberRFNumber
                End If
                'end of addittion

                .Item("IsBBF") = -1
                .Item("IsLateFeeInvoice") = 0


                ' get the user defined abbreviation from Project table
                fs_SQL = "SELECT MessageOnInvoice FROM Project Where ProjectID='" + Replace(f_RowTransaction.Item("ProjectID") & "", "'", "''") & "';"
                ' MessageOnInvoice is copied only when the project's text is non-empty. Otherwise
                ' the column keeps its previous value on an edited row, or the column default on a
                ' new row.
                Dim fs_Message As String = gf_ExecuteQueryScalar(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))
                If fs_Message <> "" Then
                    f_RowTransaction.Item("MessageOnInvoice") = fs_Message
                End If
            End With


            'get the sql ready for db operation
            fs_SQL = ""

            ' update the data
            If pIsUpdate = True AndAlso Not fdr_TransactionInvoice Is Nothing AndAlso fdr_TransactionInvoice.Length > 0 Then
                ' A stored row is already in its table and needs only EndEdit; a new row must be
                ' added so the adapter sends it as an insert.
                f_RowTransaction.EndEdit()
            Else
                CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Add(f_RowTransaction)
            End If

            '--------------------------------------------------------------------
            ' if IsInvoicePayment is true, then add a row to the Payment Table
            '--------------------------------------------------------------------
            If fb_HasInvoicePayment Then
                ' Invoice payment transaction row: the stored one is edited on an update.
                ' Otherwise a new row is added with PayID fg_PayTransID, the same value given to
                ' the Payment record below, so the two stay linked by PayID.
                If pIsUpdate = True Then
                    If fb_HasOldInvoicePayment Then
                        f_RowTransaction = fdr_TransactionPayment(0)
                        f_RowTransaction.BeginEdit()
                    Else
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow
                    End If
                Else
                    f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow
                End If
                '*********************************************************
                ' Fill the Transaction Row
                '********************************************************* 
                With f_RowTransaction
                    .Item("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    .Item("InvoiceDate") = CDate(txtDateAsof.Text)
                    .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    If Not fb_HasOldInvoicePayment Then
                        .Item("PayID") = fg_PayTransID
                        .Item("TransactionID") = InvoicePaymentTransactionID
                        ' A new payment row carries the invoice number; the non-zero
                        ' TransactionInvNum filter uses it on the next load to tell this row from
                        ' the retainer row.
                        .Item("TransactionInvNum") = fs_InvNumTrans
                    End If

                    .Item("ProjectID") = fdr_CurrentProjectRow(0)("ProjectID") & ""
                    .Item("TransactionInvSendBillFlag") = fs_SendFlag
                    .Item("TransactionJointInv") = 0
                    .Item("TransactionManInv") = 0
                    .Item("TransactionPayAmtApplied") = CDec(txtpaid.Text)
                    If txtDateAsof.Text <> "" Then
                        .Item("PaymentDate") = CDate(txtDateAsof.Text)
                    End If
                    .Item("PaymentMethod") = 1
                    .Item("TransactionPayLateFeeRecd") = 0
                    .Item("ClientID") = fdr_CurrentProjectRow(0)("ClientID") & ""
                    .Item("FixedFee") = 0
                    .Item("RetainagePayAmt") = 0
                    .Item("CalcRetainageAmtToDate") = 0
                    .Item("CalcRetainagePayAmtToDate") = 0
                    .Item("calcExtraTaxAmtBilledToDate") = 0
                    .Item("calcExtraExpAmountBilledToDate") = 0
                    .Item("ExtraExpTaxAmount") = 0
                    .Item("calcExtraExpTaxAmtBilledToDate") = 0
                    .Item("HasLinkedFiles") = 0
                    .Item("ApprovalStatus") = 0

                    'added for reference num and RF num
                    If pReferenceNumberRefNumber Is DBNull.Value Then
                        .Item("ReferenceNum") = DBNull.Value
                    Else
                        .Item("ReferenceNum") = pReferenceNumberRefNumber
                    End If
                    If pReferenceNumberRFNumber Is DBNull.Value Then
                        .Item("RFNumber") = DBNull.Value
                    Else
                        .Item("RFNumber") = pReferenceNumberRFNumber
                    End If
                    'end of addittion


                    .Item("IsBBF") = -1
                    .Item("IsLateFeeInvoice") = 0
                    .Item("ARAccountID") = fs_ARAcct
                    ' Payment rows book the liability account in IncomeAccountID and the project's
                    ' AR account in ARAccountID.
                    .Item("IncomeAccountID") = fs_LiabilityAcct
                End With

                ' update the data
                If pIsUpdate = True AndAlso fb_HasOldInvoicePayment = True Then
                    f_RowTransaction.EndEdit()

                Else
                    CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Add(f_RowTransaction)
                End If
            End If

            '--------------------------------------------------------------------
            ' if IsRetainerPayment is true, then add a row to the Payment Table
            '--------------------------------------------------------------------
            If fb_HasRetainerPayment Then
                ' The retainer transaction row is built like the payment row, but
                ' TransactionInvNum is set to "0" on both the new and the stored row, which is how
                ' the next load finds it. Its PayID, fg_RetainerPayTransID, links it to the
                ' RetainerPayment record.
                If pIsUpdate = True Then
                    If fb_HasOldRetainerPayment Then
                        f_RowTransaction = fdr_TransactionRetainer(0)
                        f_RowTransaction.BeginEdit()
                    Else
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow
                    End If
                Else
                    f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow
                End If

                '*********************************************************
                ' Fill the Transaction Row
                '********************************************************* 
                With f_RowTransaction
                    .Item("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    If Not fb_HasOldRetainerPayment Then
                        .Item("PayID") = fg_RetainerPayTransID
                        .Item("TransactionID") = RetainerPaymentTransactionId
                    End If

                    .Item("ProjectID") = fdr_CurrentProjectRow(0)("ProjectID") & ""
                    .Item("TransactionInvNum") = "0"
                    .Item("TransactionInvSendBillFlag") = fs_SendFlag
                    .Item("TransactionJointInv") = 0
                    .Item("TransactionManInv") = 0
                    ' The retainer row records the retainer received amount; the retainer applied
                    ' amount appears only on the invoice row, as InvRetainerAmtApplied and PRA.
                    .Item("TransactionPayAmtApplied") = CDec(txtretainerreceived.Text.Trim)
                    If txtDateAsof.Text <> "" Then
                        .Item("PaymentDate") = CDate(txtDateAsof.Text)
                    End If
                    .Item("PaymentMethod") = 1
                    .Item("ClientID") = fdr_CurrentProjectRow(0)("ClientID") & ""
                    .Item("EmployeeID") = Session("gs_UserID").ToString
                    .Item("IsDraft") = 0
                    ' values based on the main currency
                    .Item("CurrentMultiplier") = fd_ProjCurrencyMult
                    .Item("CurrencyDataFormat") = fs_ProjCurrencyFormat
                    .Item("IsBBF") = -1
                    .Item("IsLateFeeInvoice") = 0
                    .Item("ARAccountID") = fs_ARAcct
                    .Item("IncomeAccountID") = fs_LiabilityAcct
                End With

                ' update the data
                If pIsUpdate = True AndAlso fb_HasOldRetainerPayment = True Then
                    f_RowTransaction.EndEdit()
                Else
                    CType(Me.ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Add(f_RowTransaction)
                End If
            End If

            '---------------------------------------------
            '	for the Invoice Payment row
            '---------------------------------------------
            If fb_HasInvoicePayment = True Then
                If pIsUpdate = True Then
                    If fb_HasOldInvoicePayment = True Then
                        ' InvoicePayment holds at most the one Payment record selected by the
                        ' stored PayID, so Rows(0) is that record when a payment is stored.
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").Rows(0)
                        f_RowTransaction.BeginEdit()
                    Else
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").NewRow
                    End If
                Else
                    f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").NewRow
                End If 'End if Update is true


                ' create the new row
                '*********************************************************
                ' Fill the Transaction Row
                '********************************************************* 

                With f_RowTransaction
                    .Item("PayDate") = CDate(txtDateAsof.Text.Trim)
                    .Item("PayLastModifiedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    If Not fb_HasOldInvoicePayment Then
                        .Item("PayID") = fg_PayTransID
                    End If
                    .Item("PayAmt") = CDec(txtpaid.Text)
                    .Item("PayMethod") = 1
                    ' PayRetainer 0 marks this as an invoice payment, while the retainer record
                    ' below writes -1; both share this memo text.
                    .Item("PayMemo") = "Balance Brought Forward Manual Invoice Payment"
                    .Item("PayRetainer") = 0
                    .Item("ClientID") = fdr_CurrentProjectRow(0)("ClientID") & ""
                    .Item("IsBBF") = -1
                End With

                ' update the Invoice Payment Data
                If pIsUpdate = True AndAlso fb_HasOldInvoicePayment = True Then
                    f_RowTransaction.EndEdit()
                Else
                    CType(Me.ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").Rows.Add(f_RowTransaction)
                End If

            End If 'If additional rows are present

            '---------------------------------------------
            '	for the Retainer Payment row
            '---------------------------------------------
            If fb_HasRetainerPayment = True Then
                If pIsUpdate = True Then
                    If fb_HasOldRetainerPayment = True Then
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").Rows(0)
                        f_RowTransaction.BeginEdit()
                    Else
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").NewRow
                    End If
                Else
                    f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").NewRow
                End If 'End if Update is true

                ' create the new row
                '*********************************************************
                ' Fill the Transaction Row
                '********************************************************* 
                With f_RowTransaction
                    .Item("PayDate") = CDate(txtDateAsof.Text.Trim)
                    .Item("PayLastModifiedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    If Not fb_HasOldRetainerPayment Then
                        .Item("PayID") = fg_RetainerPayTransID
                    End If
                    ' The retainer Payment amount is the retainer received, matching
                    ' TransactionPayAmtApplied on its transaction row.
                    .Item("PayAmt") = CDec(txtretainerreceived.Text.Trim)
                    .Item("PayMethod") = 1
                    .Item("PayMemo") = "Balance Brought Forward Manual Invoice Payment"
                    .Item("PayRetainer") = -1
                    .Item("ClientID") = fdr_CurrentProjectRow(0)("ClientID") & ""
                    .Item("IsBBF") = -1
                End With

                ' update the Invoice Payment Data
                If pIsUpdate = True AndAlso fb_HasOldRetainerPayment = True Then
                    f_RowTransaction.EndEdit()
                Else
                    CType(Me.ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").Rows.Add(f_RowTransaction)
                End If

            End If 'If additional rows are present


            '-------------------------------------------
            ' Add additional Manual Invoice Details
            ' if their values need to be added
            '------------------------------------------

            ' if SERVICE ADDITIONAL LINE
            If fb_HasManInvServiceDetail = True Then
                ' Service detail line: an update with a stored service line edits the first ManInv
                ' row of type 1, or makes a new row if none is found. Every other case makes a new
                ' row linked to InvoiceTransactionId.
                If pIsUpdate = True Then
                    If fb_HasOldServiceLine = True Then
                        Dim fa_Rows() As DataRow
                        fa_Rows = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 1")
                        If fa_Rows.Length > 0 Then
                            f_RowTransaction = fa_Rows(0)
                            f_RowTransaction.BeginEdit()
                        Else
                            f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow
                        End If
                    Else
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow
                    End If 'For the Old Existing ManInv Detail
                Else
                    f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow
                End If 'End if Update is true


                ' create the new row
                '*********************************************************
                ' Fill the Transaction Row
                '********************************************************* 

                With f_RowTransaction
                    .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    ' A new detail line is linked to InvoiceTransactionId, the key of the
                    ' invoice row.
                    If Not fb_HasOldServiceLine Then
                        ' A new line gets its own key and the invoice's TransactionID. For an
                        ' edited invoice that is the stored key kept above, so the line joins the
                        ' stored invoice.
                        .Item("ManInvDetailID") = Guid.NewGuid
                        .Item("TransactionID") = InvoiceTransactionId
                    End If
                    .Item("ManInvDetailAmt") = CDec(txtservicebilled.Text)

                    'PERCENTAGE = (TAX / PRIMARY VALUE) * 100 '
                    .Item("ManInvDetailTaxPerc") = If(txtservicebilled.Text <> 0.0, (CDec(txtservicetaxbilled.Text) / CDec(txtservicebilled.Text) * 100), 0)
                    .Item("ManInvDetailTaxAmt") = CDec(txtservicetaxbilled.Text)
                    ' With the same numbers, the total is 1050; ItemRate is the service amount,
                    ' billed as one unit.
                    .Item("ManInvDetailTot") = CDec(txtservicebilled.Text) + CDec(txtservicetaxbilled.Text)
                    .Item("ExpFlag") = 0
                    .Item("ManInvLineNum") = 0
                    .Item("ManInvItemID") = ""
                    .Item("ManInvItemType") = 1
                    .Item("ItemUnits") = 1
                    If fg_ClassID <> Guid.Empty Then
                        .Item("ClassID") = fg_ClassID
                    Else
                        .Item("ClassID") = DBNull.Value
                    End If

                    .Item("IncomeAccountID") = fs_LiabilityAcct
                    .Item("ItemRate") = CDec(txtservicebilled.Text)
                    .Item("ManInvDetailDesc") = "Balance Brought Forward For Services"
                End With

                ' update the data
                If pIsUpdate = True AndAlso fb_HasOldServiceLine = True Then
                    f_RowTransaction.EndEdit()
                Else
                    CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").Rows.Add(f_RowTransaction)
                End If

            End If ' end if for SERVICE

            ' if EXPENSE ADDITIONAL LINE
            If fb_HasManInvExpDetail Then
                ' The expense detail line is built like the service line, with ManInvItemType 0,
                ' ExpFlag 1 and line number 1.
                If pIsUpdate = True Then
                    If fb_HasOldExpenseLine = True Then
                        Dim fa_Rows() As DataRow
                        fa_Rows = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 0")
                        If fa_Rows.Length > 0 Then
                            f_RowTransaction = fa_Rows(0)
                            f_RowTransaction.BeginEdit()
                        Else
                            f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow
                        End If
                    Else
                        f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow
                    End If 'For the Old Existing ManInv Detail
                Else
                    f_RowTransaction = CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow
                End If 'End if Update is true

                ' create the new row
                '*********************************************************
                ' Fill the Transaction Row
                '********************************************************* 

                With f_RowTransaction
                    .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    If Not fb_HasOldExpenseLine Then
                        .Item("ManInvDetailID") = Guid.NewGuid
                        .Item("TransactionID") = InvoiceTransactionId
                    End If
                    .Item("ManInvDetailAmt") = CDec(txtexpensebilled.Text)

                    'PERCENTAGE = (TAX / PRIMARY VALUE) * 100 '
                    .Item("ManInvDetailTaxPerc") = If(txtexpensebilled.Text <> 0.0, (CDec(txtexpensetaxbilled.Text) / CDec(txtexpensebilled.Text) * 100), 0)
                    .Item("ManInvDetailTaxAmt") = CDec(txtexpensetaxbilled.Text)
                    .Item("ManInvDetailTot") = CDec(txtexpensebilled.Text) + CDec(txtexpensetaxbilled.Text)
                    .Item("ExpFlag") = 1
                    .Item("ManInvLineNum") = 1
                    .Item("ManInvItemID") = ""
                    .Item("ManInvItemType") = 0
                    .Item("ItemUnits") = 1
                    If fg_ClassID <> Guid.Empty Then
                        .Item("ClassID") = fg_ClassID
                    Else
                        .Item("ClassID") = DBNull.Value
                    End If

                    .Item("IncomeAccountID") = fs_LiabilityAcct
                    .Item("ItemRate") = CDec(txtexpensebilled.Text)
                    .Item("ManInvDetailDesc") = "Balance Brought Forward For Expenses"
                End With

                ' update the data
                If pIsUpdate = True AndAlso fb_HasOldExpenseLine = True Then
                    f_RowTransaction.EndEdit()
                Else
                    CType(Me.ViewState("f_DataSet"), DataSet).Tables("ManInv").Rows.Add(f_RowTransaction)
                End If
            End If 'end if for EXPENSE

            ' update the data in the db
            fb_UpdateFailed = False
            ' fp_UpdataData sets fb_UpdateFailed on any write error and has already rejected the
            ' pending in-memory changes.
            fp_UpdataData(pIsUpdate)
            ' On failure nothing further runs. On success the invoice, payment and retainer IDs go
            ' to the AR routines as strings, the payment IDs even when no such row was written in
            ' this call.
            If fb_UpdateFailed Then
                Exit Try
            End If

            '-----------------------------------------------
            ' Update the existing or create new invoices
            '-----------------------------------------------
            '  we have invoice table updated
            '  we need to update the invoices for this invoice
            gp_InsertInvoicesIntoAR(Convert.ToString(InvoiceTransactionId), False, Nothing)


            '  we have invoice table updated
            '  we need to update the invoices for this payment
            gp_InsertPaymentsIntoAR(Convert.ToString(InvoicePaymentTransactionID), False, False, Nothing)

            '  we have invoice table updated
            '  we need to update the invoices for this payment
            gp_InsertPaymentsIntoAR(Convert.ToString(RetainerPaymentTransactionId), False, False, Nothing)

            ' display success message
            If pIsPrintOrPreview = False Then
                ' Without print or preview the user sees a summary of the saved values, with re
                ' added to the word generated when a stored invoice was saved again, and the close
                ' script is registered.
                Dim fs_SuccessMessage As String

                fs_SuccessMessage = "An Opening Balance Invoice with the following details has been " _
                    & If(fb_IsExistingInv, "re", "") & "generated for " _
                    & Session("gs_Project_CusLabels_0") & " ID: " & fdr_CurrentProjectRow(0)("ProjectID") & "\n"
                fs_SuccessMessage &= "Invoice Number: " & fs_InvNumTrans & "\n"
                fs_SuccessMessage &= "Invoice Date: " & txtDateAsof.Text.Trim & "\n"
                fs_SuccessMessage &= "Invoice Amount: " & FormatCurrency(fd_InvAmt, Session("Decimal_Places")) & "\n"
                fs_SuccessMessage &= "Invoice Discount: " & FormatCurrency(txtdiscountsapplied.Text, Session("Decimal_Places")) & "\n"
                fs_SuccessMessage &= "Invoice Payment: " & FormatCurrency(txtpaid.Text, Session("Decimal_Places")) & "\n"
                fs_SuccessMessage &= "Invoice Retainer Applied: " & FormatCurrency(txtretainerapplied.Text, Session("Decimal_Places")) & "\n"
                ' The retainer received line is added to the summary only for a non-zero amount.
                If Not CDbl(txtretainerreceived.Text) = 0.0 Then
                    fs_SuccessMessage &= "Retainer received:  " & FormatCurrency(txtretainerreceived.Text, Session("Decimal_Places"))
                End If

                Alert.Show(fs_SuccessMessage, "", False, "", Page.Title)
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                Exit Try
            Else
                ' Printing replaces the summary. The invoice number passed on is the stored one
                ' for an existing invoice or the one just drawn for a new one.
                fp_PrintInv(If(pIsPrint, "PR", "PV"), fs_InvNumTrans, CStr(fdr_CurrentProjectRow(0)("ProjectID") & ""))
            End If

        Catch ex As Exception

            ' On any error the ViewState DataSet is reverted table by table with RejectChanges, so
            ' added rows disappear and edited rows regain their loaded values.
            gp_ExceptionHandler(ex, False, "")
            ' Reject the changes in case of an Error in the Saving the Page
            Dim fi_Count As Integer
            For fi_Count = 0 To CType(Me.ViewState("f_DataSet"), DataSet).Tables.Count - 1
                CType(Me.ViewState("f_DataSet"), DataSet).Tables(fi_Count).RejectChanges()
            Next fi_Count
        End Try

    End Function

#End Region ' Create Invoice or Preview

#Region "Recalculate BBF"

    ''' <summary>
    ''' Computes the balance brought forward from the boxes on the server. Every empty box first
    ''' becomes a formatted zero; the balance is then the billed amounts and taxes less paid,
    ''' discount and retainer received. Retainer applied is subtracted and then added back, so it
    ''' does not change the result. Any conversion error is swallowed, and txtBBF keeps its previous
    ''' text.
    ''' </summary>
    Private Sub fp_RecalcBBF()
        Dim BBFDetailValue As Double
        Dim DetailValue As Double
        Try

            ' Empty boxes are filled so that the CDbl calls below, and the CDec calls when saving,
            ' have numbers to read.
            If Me.txtservicebilled.Text = "" Then
                txtservicebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtexpensebilled.Text = "" Then
                txtexpensebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtservicetaxbilled.Text = "" Then
                txtservicetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtexpensetaxbilled.Text = "" Then
                txtexpensetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtmetbilled.Text = "" Then
                txtmetbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If
            If Me.txtmstbilled.Text = "" Then
                txtmstbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtretainerapplied.Text = "" Then
                txtretainerapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtpaid.Text = "" Then
                txtpaid.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If


            If Me.txtdiscountsapplied.Text = "" Then
                txtdiscountsapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If

            If Me.txtretainerreceived.Text = "" Then
                txtretainerreceived.Text = FormatCurrency(0, Session("Decimal_Places"))
            End If


            ' calculate the BBF value
            ' the values in the form are in string format, but can be converted to numbers
            DetailValue = DetailValue + CDbl(Me.txtservicebilled.Text)
            ' Example: service 1000, expense 200, service tax 50 and expense tax 10 with no MET or
            ' MST, and a retainer applied of 100, give DetailValue 1160.
            DetailValue = DetailValue + CDbl(Me.txtexpensebilled.Text)
            DetailValue = DetailValue + CDbl(Me.txtservicetaxbilled.Text)
            DetailValue = DetailValue + CDbl(Me.txtexpensetaxbilled.Text)
            DetailValue = DetailValue + CDbl(Me.txtmetbilled.Text)
            DetailValue = DetailValue + CDbl(Me.txtmstbilled.Text)
            DetailValue -= CDbl(Me.txtretainerapplied.Text)

            ' Continuing the example with paid 300, discount 60 and retainer received 100: 1160 +
            ' 100 - 300 - 60 - 100 = 800. Unlike TransactionInvBillAmt in fp_CreateInvoice, the
            ' retainer applied is not deducted here.
            BBFDetailValue = BBFDetailValue + DetailValue
            BBFDetailValue = BBFDetailValue + CDbl(Me.txtretainerapplied.Text)
            BBFDetailValue = BBFDetailValue - CDbl(Me.txtpaid.Text)
            BBFDetailValue = BBFDetailValue - CDbl(Me.txtdiscountsapplied.Text)
            BBFDetailValue = BBFDetailValue - CDbl(Me.txtretainerreceived.Text)

            ' update the bbf total
            Me.txtBBF.Text = FormatCurrency(BBFDetailValue, Session("Decimal_Places"))

        Catch ex As Exception
        End Try

    End Sub

#End Region ' fp_RecalcBBF

#Region "Print Invoice"

    ''' <summary>
    ''' Picks the report file, builds a record selection for the invoice row and calls
    ''' gp_PrintReportNET with PrintMode. A project whose ProjectMIType is Custom and whose
    ''' ProjectMIFile is set uses that file; any other project uses the default manual invoice
    ''' report under Session("InvoicesPath"). Errors after the lookup end in a message built from
    ''' Err and shown through Alert.Show.
    ''' </summary>
    Private Sub fp_PrintInv(ByRef PrintMode As String, ByVal pInvNum As String, ByRef pProjectID As String)
        On Error GoTo ErrorHandler
        ' Resume Next covers only the custom report lookup. If the query fails, fs_ProjectMIFile
        ' stays unset, which compares equal to an empty string, so the default report is chosen.
        ' Error trapping returns to ErrorHandler below.
        On Error Resume Next
        Dim fs_Exportfile As String
        Dim fs_Report As String = ""
        Dim pExportFilePath As String
        Dim fs_SQL As String
        Dim fs_ProjectMIFile As String
        Dim fa_EmptyArrayString() As String
        Dim fa_EmptyArrayBoolean() As String
        Dim fs_ErrorMessage As String

        fs_SQL = "SELECT ProjectMIFile FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "' AND ProjectMIType = 'Custom';"
        fs_ProjectMIFile = gf_ExecuteQueryScalar(fs_SQL, CType(Session("CnGlobal"), OleDbConnection))

        If Not fs_ProjectMIFile = "" Then
            fs_Report = fs_ProjectMIFile
        End If

        On Error GoTo ErrorHandler
        If fs_Report = "" Then
            fs_Report = "\Manual Invoices\Manual Invoice.rpc"
        End If

        If fs_Report = "" Then
        Else

            'NOTE: fp_selection is used in the filter and also is logical for report being sorted explicitly for the certain report in the definition.
            '      However, it is ignored if ORDER BY used in the Report Query Definition.

            pExportFilePath = Session("InvoicesPath") & fs_Report
            ' The selection matches the invoice number and a NULL PayID, so only the invoice row
            ' is printed, not the payment row that shares the number.
            fs_Exportfile = "{TransactionTable.TransactionInvNum} = '" & pInvNum & "' AND IsNULL({TransactionTable.PayID}) "

            ReDim fa_EmptyArrayString(1)
            ReDim fa_EmptyArrayBoolean(1)
            gp_PrintReportNET(PrintMode, pExportFilePath, fs_Exportfile, 0, fa_EmptyArrayString, fa_EmptyArrayBoolean, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
            fs_Report = System.IO.Path.GetFileNameWithoutExtension(pExportFilePath)

            ' A successful print leaves here, so the section below runs only after a trapped
            ' error.
            Exit Sub
        End If

ErrorHandler:
        fs_ErrorMessage = "An unknown Error occurred while opening the database in frm_ManInv fp_Print Procedure." & "\n"
        fs_ErrorMessage = fs_ErrorMessage & " Please contact software vendor.  Error Num: " & Err.Number & "\n"
        fs_ErrorMessage = fs_ErrorMessage & " " & vbLf & ErrorToString(Err.Number)
        ' Resume ErrorHandler_Exit clears the error state and jumps to the alert that shows the
        ' collected message.
        Resume ErrorHandler_Exit

ErrorHandler_Exit:
2022:
        Alert.Show(fs_ErrorMessage, "", False, "", Page.Title)

    End Sub

#End Region 'Print Inv

#Region "Update the DB"

    ''' <summary>
    ''' Writes the ViewState DataSet through the four adapters built for this request. For a new
    ''' balance it writes the transaction rows, then the payment tables that were asked for, then
    ''' the detail lines. For an update it first removes a stored payment or retainer whose amount
    ''' is now zero, then writes in the same order. Any error sets fb_UpdateFailed and rejects
    ''' pending changes in every table.
    ''' </summary>
    Private Sub fp_UpdataData(ByRef pIsUpdate As Boolean)
        Dim f_DataSet As DataSet = CType(Me.ViewState("f_DataSet"), DataSet)
        Try
            If pIsUpdate = False Then
                ' Transaction rows are written first, before the ManInv lines that carry the
                ' invoice row's TransactionID.
                fda_TransactionTable.Update(f_DataSet.Tables("TransactionTable"))
                If fb_HasInvoicePayment Then
                    fda_InvoicePayment.Update(f_DataSet.Tables("InvoicePayment"))
                End If
                If fb_HasRetainerPayment = True Then
                    fda_RetainerPayment.Update(f_DataSet.Tables("RetainerPayment"))
                End If

                fda_ManInvDetail.Update(f_DataSet.Tables("ManInv"))
            Else
                ' Example: a stored payment of 300 saved again with paid 0 leaves
                ' fb_HasInvoicePayment False, so both its TransactionTable row and its Payment
                ' record are marked deleted. The Payment deletion is written here, and the
                ' transaction deletion goes out with the TransactionTable update below.
                If fb_HasInvoicePayment = False AndAlso fb_HasOldInvoicePayment = True Then
                    fdr_TransactionPayment(0).Delete()
                    f_DataSet.Tables("InvoicePayment").Rows(0).Delete()

                    fda_InvoicePayment.Update(f_DataSet.Tables("InvoicePayment"))
                End If

                ' The retainer follows the same rule: a stored retainer whose received amount is
                ' now 0 is removed from both tables.
                If fb_HasRetainerPayment = False AndAlso fb_HasOldRetainerPayment = True Then
                    fdr_TransactionRetainer(0).Delete()

                    f_DataSet.Tables("RetainerPayment").Rows(0).Delete()

                    fda_RetainerPayment.Update(f_DataSet.Tables("RetainerPayment"))
                End If

                ' Sends every pending insert, edit and delete of TransactionTable, including the
                ' deletions marked above.
                fda_TransactionTable.Update(f_DataSet.Tables("TransactionTable"))

                If fb_HasInvoicePayment = True Then
                    fda_InvoicePayment.Update(f_DataSet.Tables("InvoicePayment"))
                End If

                If fb_HasRetainerPayment = True Then
                    fda_RetainerPayment.Update(f_DataSet.Tables("RetainerPayment"))
                End If


                ' Detail lines are written last, after the invoice row they belong to.
                fda_ManInvDetail.Update(f_DataSet.Tables("ManInv"))

            End If

            Exit Try
        Catch ex As Exception
            ' fp_CreateInvoice reads this flag right after the call and skips the AR calls and
            ' messages.
            fb_UpdateFailed = True
            gp_ExceptionHandler(ex, False, "")
            ' Reject the changes in case of an Error in the Saving the Page
            Dim i As Integer
            ' RejectChanges drops rows added since the last accept and restores edited or deleted
            ' rows to their loaded values.
            For i = 0 To f_DataSet.Tables.Count - 1
                f_DataSet.Tables(i).RejectChanges()
            Next i
        End Try
    End Sub

#End Region 'Update the DB

#Region "Clear Data"

    ''' <summary>
    ''' Clearing requests the same URL again, query string included, as a fresh request. fBBFInvNum
    ''' survives, IsPostBack is False, and the boxes are refilled from the database or the defaults,
    ''' discarding unsaved edits. Passing True ends the current response.
    ''' </summary>
    Protected Sub lnkClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        ' Redirect to the Page to Clear Data
        Response.Redirect(HttpContext.Current.Request.Url.ToString, True)
    End Sub

#End Region ' Clear data

End Class
