Option Strict On
Option Explicit On


Partial Public Class wbFrmMain

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''hdnConnectionString control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnConnectionString As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnQBSyncURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnQBSyncURL As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdndirectConnectQBdataCompleted control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdndirectConnectQBdataCompleted As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnQBSyncSessionID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnQBSyncSessionID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnFinalQBUrlParams control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnFinalQBUrlParams As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnPageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPageTitle As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''logo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents logo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgLogo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''pnlHdrTop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlHdrTop As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''blueDotMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents blueDotMenu As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUser As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkLogOut control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkLogOut As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnhome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnhome As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_newDashboard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_newDashboard As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_message control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_message As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_find control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_find As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_help control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_help As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_QBOnline control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_QBOnline As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btntime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btntime As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_simpletc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_simpletc As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_sheetview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_sheetview As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_timer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_timer As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_reviewer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_reviewer As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_ptorequest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_ptorequest As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_ptoreview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_ptoreview As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_calendarview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_calendarview As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnexpense control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnexpense As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_simpleel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_simpleel As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_expenselog control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_expenselog As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_reviewer2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_reviewer2 As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnlist control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnlist As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_employee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_employee As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_vendor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_vendor As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_client control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_client As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_clientcontact control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_clientcontact As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_project control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_project As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_projectcenter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_projectcenter As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_activity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_activity As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_expense control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_expense As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_term control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_term As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_linkedDocuments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_linkedDocuments As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_Workflow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_Workflow As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_todo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_todo As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnbilling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnbilling As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_billingreview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_billingreview As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_invoicereview control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_invoicereview As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_payment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_payment As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_manualinvoice control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_manualinvoice As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_billingschedule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_billingschedule As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_memorizedinvoices control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_memorizedinvoices As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_Statements control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_Statements As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_retainerhistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_retainerhistory As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_creditmemo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_creditmemo As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_collection control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_collection As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnmanagement control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnmanagement As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_budget control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_budget As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_estimate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_estimate As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_sfs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_sfs As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_efs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_efs As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_assign control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_assign As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_projectcontrol control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_projectcontrol As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_employeecontrol control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_employeecontrol As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_allocate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_allocate As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_projectjournal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_projectjournal As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_currencymanager control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_currencymanager As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnaccounting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnaccounting As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_chartofaccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_chartofaccount As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_Class control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_Class As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_purchaseorder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_purchaseorder As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_receiveitem control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_receiveitem As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_receiveitemandcreatebill control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_receiveitemandcreatebill As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_vendorbill control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_vendorbill As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnreport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnreport As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_rptaging control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_rptaging As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnsetting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnsetting As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_userpreference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_userpreference As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_globalsetting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_globalsetting As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_company control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_company As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_security control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_security As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_managewebuser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_managewebuser As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_customlabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_customlabel As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_logviewer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_logviewer As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_password control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_password As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_changeidfeature control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_changeidfeature As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_reassignemployee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_reassignemployee As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''tab_autocomplete control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tab_autocomplete As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''lnkMessages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkMessages As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''info control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents info As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblMainMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMainMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnliFrame control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnliFrame As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''f1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents f1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlEvalAlert control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlEvalAlert As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblEvalMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEvalMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkReadyToBuy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkReadyToBuy As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkLicense control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkLicense As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Hidden1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Hidden1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnFrmMainScroll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnFrmMainScroll As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''labelCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents labelCompany As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblVersion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
End Class
