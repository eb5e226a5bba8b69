' Declares the server controls of a user-preference web page as protected fields of a partial Page
' class, one field per control, with no logic of its own. When the page's control tree is built,
' ASP.NET assigns each field the markup control whose ID matches the field's name. A field's name,
' type and Protected access must therefore stay in step with the markup, or the field is left as
' Nothing. Every field is declared WithEvents, so a method of this class whose Handles clause
' names one of these fields is attached to that control's events when the field is assigned.
Partial Public Class UserPreference
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Controls that post back, such as the buttons, text boxes and check boxes below, must sit
    ''' inside this server-side form. ASP.NET throws at render time if one of them is placed outside
    ''' it.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A LinkButton renders as an anchor that starts a postback through client script. Its Click
    ''' event therefore reaches the server only when the browser runs JavaScript.
    ''' </summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A Panel renders as a div element. Setting Visible to False on a Panel leaves the Panel and
    ''' all of its child controls out of the HTML sent to the browser.
    ''' </summary>
    Protected WithEvents pnlTabTimeExp As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabMore As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabFilters As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTabCalendarServerDetails As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlTEMiddle As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblTimeEntry As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The Checked state is rebuilt from the posted form data. A cleared box sends nothing, and
    ''' ASP.NET reads that absence as False rather than keeping the previous value.
    ''' </summary>
    Protected WithEvents ichkRBAddNewModeTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ichkTax1FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ichkTax3FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ichkTax2FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther1FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther2FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther3FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther4FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther5FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther6FieldforTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkStartStopTime As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAutoFillSimpleTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAutoFillStartTime As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDefaultStartTime As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' The selected item is restored from the posted value, and SelectedValue is always a string,
    ''' so time or count choices must be parsed before use. Setting SelectedValue to a value that
    ''' matches no item in Items throws ArgumentOutOfRangeException.
    ''' </summary>
    Protected WithEvents ddStartTime As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkDefaultStopTime As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddStopTime As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddAutoFillSimpleTECount As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDefaultAppointmentView As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddCalendarViews As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblProject As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseEntry0 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseEntry As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ichkRBAddNewModeEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ichkTax1FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ichkTax2FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ichkTax3FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther1FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther2FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther3FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther4FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther5FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkbOther6FieldforEE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDefaultCurrentWeekSimpleTE As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlMoreMiddle As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkEmailMeInvoiceApproval As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMeMyInvoiceStatus As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMeTEApproval As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMeTEReject As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNotifyViaEmail As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMePOApproval As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMeVBApproval As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMePTORequestSubmitMe As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmailMePTORequestApprovalReject As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkToDoTasksAssignedToMe As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAllocateHoursUnitsToMe As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNotifyProjectDueDate As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddNotifyProjectDueDate As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkMySubmittedBudget As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMySubmittedEstimate As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMeSubmittedBudget As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMeSubmittedEstimate As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' A Label is not a form input, so a change that client script makes to its text is never
    ''' posted back. Only text set on the server survives between requests, and only through view
    ''' state.
    ''' </summary>
    Protected WithEvents lblDays As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblNotify As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkSendEmail As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSendWSMessages As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowProjectAssignTab As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblEmail As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' These three are separate RadioButton controls, and each reports its own Checked value. The
    ''' browser keeps only one of them checked only when they share a GroupName.
    ''' </summary>
    Protected WithEvents rInvoices As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rStatements As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rReports As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtEmailBdyReports As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmailBdyStatements As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmailBdyInvoices As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTimeEntry0 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkRememberMyLastVisitedPage As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAutoCompleteOff As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblMessageWindow As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblOpacity As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddMessageOpacity As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDuration As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddMessageDuration As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblSecs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblShowAccounts As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A RadioButtonList allows a single selection. SelectedIndex is -1 when no item is chosen, so
    ''' code that reads the selection should handle that case.
    ''' </summary>
    Protected WithEvents radAccountDisplay As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents pnlFilterMiddle As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkClientFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjectFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmployeeFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkActivityFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExpenseFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblFilters As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A Button submits the form. Its Click event is raised after the page's Load event, so
    ''' load-time code runs first on every postback, including the one this button causes.
    ''' </summary>
    Protected WithEvents btnMigrate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pnlCalendarServerDetails As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblCalendarHeading As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCalendarEmailAddress As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCalendarEmailAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUserName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLoginID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPassword As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' If this TextBox uses password mode, ASP.NET does not write its Text back into the rendered
    ''' HTML. The typed value is then present only on the request that posted it and is blank after
    ''' any other postback.
    ''' </summary>
    Protected WithEvents txtPassword As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRetypePassword As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRetypePassword As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDomain As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDomain As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblURL As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtURL As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEWSVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddEWSVersion As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTimeZone As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddTimeZones As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnTestConnection As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblWarnMsgBeforeSave As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A HiddenField's Value travels with each form post. Client script can change it, and the
    ''' server reads the new value on the next postback.
    ''' </summary>
    Protected WithEvents txtpnl As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As Global.System.Web.UI.WebControls.HiddenField

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Visual Basic inserts an implicit MyBase.New() call here, so the Page constructor runs. The
    ''' control fields are still Nothing at this point and are assigned later, when the control tree
    ''' is built, so the constructor must not touch them.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
