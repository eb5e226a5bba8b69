' Declares the server controls and per-request state of the vendor bill page, as a partial class
' built on BasePage. Each control is a Protected WithEvents field, so ASP.NET can assign it the
' markup element with the same ID, and handlers can attach to its events through Handles clauses.
' The comments group the controls into the main toolbar, the PO receiving view, the T&E form view
' and the delete confirmation dialogs. The private fields at the end last only for one request,
' because a new page instance is built for each request.
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web.UI
Imports WebSuite.Master
Imports System.Drawing

Partial Class frmVendorBills
    Inherits BasePage
#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' ASP.NET assigns a field only when a markup element has a matching ID; a field with no
    ''' matching control stays Nothing, and any code that uses it fails with a null reference.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnklistProjJournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewjournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdateVB As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkTD As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents VendorBillsTabs As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkViewGeneralTab As System.Web.UI.WebControls.LinkButton

    'declarations for Balance Amount

    'declarations for General Message Panel

    'declarations for Vendor Bills Details

    'declarations for Datagrid for Vendor Bills Items

    'declarations for PO Details panel

    'Declarations for PO Receiving Screen on vendor bill
    Protected WithEvents lnkPORecvClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkOk As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Hidden fields carry their Value as a string through every postback, so a value set on one
    ''' request can be read again on the next.
    ''' </summary>
    Protected WithEvents HiddenFieldUnReceivedPOs As System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridPORecv As System.Web.UI.WebControls.DataGrid
    Protected WithEvents gridPORecvItemDetails As System.Web.UI.WebControls.DataGrid

    'display Form T&E Expense Screen from  Vendor bills
    Protected WithEvents pnlfrmTE As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel7 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    'Unbilled Forms T&E each Employee
    Protected WithEvents Panel8 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' This field is typed HtmlGenericControl, not Label, despite its name, so its content is set
    ''' through InnerText or InnerHtml rather than Text.
    ''' </summary>
    Protected WithEvents Label5 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chkBilledTE As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnbilledTE As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApprovedUnbilledTE As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelpTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkOkTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCloseTE As System.Web.UI.WebControls.LinkButton
    Protected WithEvents HiddenFieldUnbilledTE As System.Web.UI.WebControls.HiddenField
    Protected WithEvents grdFrmTE As System.Web.UI.WebControls.DataGrid

    'delete items where Unbilled T&Es exists
    Protected WithEvents PnlUnbilledTes As System.Web.UI.WebControls.Panel
    Protected WithEvents LblMsgUnbilledTendEl As System.Web.UI.WebControls.Label
    Protected WithEvents BtnOkPnlMsgOnbilled As System.Web.UI.WebControls.Button
    Protected WithEvents BtnCancelPnlMsgOnbilled As System.Web.UI.WebControls.Button
    Protected WithEvents PanelAlert As System.Web.UI.WebControls.Panel
    Protected WithEvents chk_DeleteTEndEXP_OnVendorBillDelelete As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblAlertTextDesc As System.Web.UI.WebControls.Label
    Protected WithEvents cmdAlertOk As System.Web.UI.WebControls.Button
    Protected WithEvents cmdAlertCancel As System.Web.UI.WebControls.Button
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField2 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCancel As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCancel2 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField
#End Region

    ''' <summary>
    ''' Dim at class level makes these fields Private. They start fresh on every request, so any
    ''' value needed after a postback must be read back from the controls or kept somewhere else.
    ''' </summary>
    Dim VendorGuid As Guid
    ''' <summary>
    ''' Both names are typed String, because the As String clause in one Dim applies to every name
    ''' listed before it.
    ''' </summary>
    Dim ls_VBdate, ls_VBduedate As String
    Dim IsClosed As String
    Dim blnIsClosed As Boolean
    Dim fs_VBInvNumFull As String
    ''' <summary>
    ''' This field is False on every new page instance, so a True value set during one request is
    ''' not seen by the next.
    ''' </summary>
    Dim blnDeleteWholeVB As Boolean = False

    ''' <summary>
    ''' The constructor body is empty, but BasePage's parameterless constructor still runs
    ''' implicitly before it.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
