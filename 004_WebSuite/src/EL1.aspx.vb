' Declares the server controls of an expense log page and a helper that stores expense
' classifications in session state. The page derives from BasePage and implements
' ICallbackEventHandler, so it can answer client script callbacks without a full postback. The
' controls fall into three groups: a toolbar of link buttons, a selection panel for filtering and
' paging rows, and an edit panel for one expense entry's date, expense, units, cost, markup,
' amounts, memo, flags and currency. The classification helper writes to a session key that any
' page in the same user session can read.
Imports BQTimeLock2015Netx64.TimeLock.BusinessRules

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler


#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Each field is bound by ASP.NET to the markup control with the same ID. WithEvents lets
    ''' methods attach to these controls' events with Handles clauses, and a handler is unwired if
    ''' its field is replaced.
    ''' </summary>
    Protected WithEvents lnkApprove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFind As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReturn As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL3 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL4 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL5 As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' These two check boxes and the rows drop-down sit beside the toolbar and are read as page
    ''' options, not as fields of an expense entry.
    ''' </summary>
    Protected WithEvents chkShowTotals As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowControlUnits As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkClear As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkChange As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' pnlSelection holds the period date, filter drop-down and lookup links that choose which
    ''' entries are listed; pnlEdit further down holds the fields of a single entry.
    ''' </summary>
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
    Protected WithEvents pnlinnerSelection As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblPeriod As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents periodIncludingDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents ddApplyFilters As System.Web.UI.WebControls.DropDownList
    Protected WithEvents divLink As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents pnlEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents lblTEDate As System.Web.UI.WebControls.Label
    Protected WithEvents txtNewDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstcmbEmp2 As System.Web.UI.WebControls.Image
    Protected WithEvents lnkEmpProj2Filters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblExpenseID As System.Web.UI.WebControls.Label
    Protected WithEvents lstExpense As System.Web.UI.WebControls.Image
    Protected WithEvents lnkExpenseFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblUnits As System.Web.UI.WebControls.Label
    Protected WithEvents txtUnits As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCost As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Two cost boxes are declared, one of them named for a foreign amount. Together with
    ''' ddELCurrency and txtCurrencyMultiplier below, they carry cost in more than one currency.
    ''' </summary>
    Protected WithEvents txtForeignCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblmu As System.Web.UI.WebControls.Label
    Protected WithEvents txtMU As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblchgAmt As System.Web.UI.WebControls.Label
    Protected WithEvents txtchgAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblELDescription As System.Web.UI.WebControls.Label
    Protected WithEvents txtELDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCostAmt As System.Web.UI.WebControls.Label
    Protected WithEvents txtCostAmt As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The memo area is an HTML generic control, so it is shown or hidden as a plain element rather
    ''' than through a WebForms panel.
    ''' </summary>
    Protected WithEvents pnlMemo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtELMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkShowELMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowELMemoOnJournal As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkReimb As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblCurrency As System.Web.UI.WebControls.Label
    Protected WithEvents ddELCurrency As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCM As System.Web.UI.WebControls.Label
    Protected WithEvents txtCurrencyMultiplier As System.Web.UI.WebControls.TextBox


#End Region

    ''' <summary>
    ''' The custom fields of the expense log (built in Page_Init, rendered in PreRender).
    ''' </summary>
    Private objCustomUIExpenseLog As clsCustomFields

    ''' <summary>
    ''' Puts the classifications of expense entries in Session("Classification") for the
    ''' classification box's list, as TimeEntryBatchChange does for time entries.
    ''' </summary>
    Private Sub fp_PopulateClassification()
        ' The "EL" argument asks the shared classification lookup for expense classifications.
        ' Session state is per user, so this assignment replaces whatever list was stored under
        ' the same key before, including one stored by another page.
        Session("Classification") = gf_GetClassificationTE_EL("EL")
    End Sub

End Class
