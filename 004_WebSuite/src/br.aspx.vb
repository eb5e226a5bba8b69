' Declares the state of a partial ASP.NET page class derived from BasePage. It holds references to
' the page's form, its action-strip links, the selection filter controls and a grid panel. It also
' holds an OleDb data adapter with select, insert, update and delete commands, a DataSet and a
' named DataTable, plus Boolean flags, running totals and many unsized arrays. Because the class
' is Partial, these fields are shared with every other declaration of br merged into it. Field
' initializers and an empty constructor are the only code that runs here, so all of this state
' starts fresh with each page instance.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WELLEZA.TimeLock.ASP
Imports System.Math
Imports System.Security.Cryptography
Imports System.Web.UI
Imports System.Web.Security
Imports System.Web
Imports System.Object

Partial Public Class br
    Inherits BasePage

#Region "declarations - actionstrip "
    Protected WithEvents BR As System.Web.UI.HtmlControls.HtmlForm


    ''' <summary>
    ''' Declaring these controls WithEvents lets methods of the class handle their Click or
    ''' CheckedChanged events through Handles clauses, and the handlers follow the field if it is
    ''' reassigned.
    ''' </summary>
    Protected WithEvents pnlactionstrip As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAddProjects As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewjournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClear As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkProcessDraft As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton

#End Region

#Region " declarations - selection panel "
    Protected WithEvents selectionPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblItemFrom As System.Web.UI.WebControls.Label
    Protected WithEvents txtIDFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkListIDFrom As System.Web.UI.WebControls.Image
    Protected WithEvents lblItemTo As System.Web.UI.WebControls.Label
    Protected WithEvents txtIDTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkListIDTo As System.Web.UI.WebControls.Image
    Protected WithEvents lblPeriod As System.Web.UI.WebControls.Label
    Protected WithEvents cmbPeriod As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDateFrom As System.Web.UI.WebControls.Label
    Protected WithEvents txtDateFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDateTo As System.Web.UI.WebControls.Label
    Protected WithEvents txtDateTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtminBillAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkFilter As System.Web.UI.WebControls.LinkButton
#End Region

    Protected WithEvents pnlBRGrid As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Created empty with the table name f_dtBillingReview each time the page object is built. It
    ''' is not added to f_dsTransaction here.
    ''' </summary>
    Dim f_dtBillingReview As New DataTable("f_dtBillingReview")
    Private fs_UnApprovedTE As String
    Private fs_UnApprovedEL As String
    Dim fb_TEDetailsClicked As Boolean = False
    Dim fb_ELDetailsClicked As Boolean = False
    ''' <summary>
    ''' Starts True, as does blnConAmtIncTax. Every other Boolean flag here starts False, either
    ''' explicitly or by the language default.
    ''' </summary>
    Dim fb_DeleteJournalEntries As Boolean = True
    Public ls_ProjectFromReminder As String = ""
    Dim strTempInvNum As String
    ''' <summary>
    ''' Short, like fi_LastRow, so any row count or row index held here is limited to 32767.
    ''' </summary>
    Dim fi_Rows As Short
    ''' <summary>
    ''' An upper bound of 0 gives each of these two arrays one element from the start: 0D for the
    ''' Decimal array and Nothing for the String array. Index 0 can therefore be read before any
    ''' ReDim Preserve grows them.
    ''' </summary>
    Dim fd_ClientRetainerMinus(0) As Decimal
    Dim fs_ClientRetainerMinusClient(0) As String
    Dim fb_pretaxdiscount As Boolean
    Dim blnUsePercent As Boolean
    ''' <summary>
    ''' Decimal fields default to 0 until assigned.
    ''' </summary>
    Dim decMSTCeil As Decimal
    Dim decMETCeil As Decimal
    Dim blnConAmtIncTax As Boolean = True
    Dim fb_validProcess As Boolean
    Dim fb_DraftInvoice As Boolean = False
    Dim fi_LastRow As Short

#Region " declarations "
    ''' <summary>
    ''' None of the adapter or command fields are created here, so they are Nothing until assigned.
    ''' WithEvents on the adapter allows handlers for its row update events.
    ''' </summary>
    Protected WithEvents f_daTransaction As OleDbDataAdapter
    Protected WithEvents f_cmdTranSel As OleDbCommand
    Protected WithEvents f_cmdTranIns As OleDbCommand
    Protected WithEvents f_cmdTranUpd As OleDbCommand
    Protected WithEvents f_cmdTranDel As OleDbCommand
    Protected WithEvents f_BillSchedUpdCmd As OleDbCommand
   
    ''' <summary>
    ''' An empty DataSet is created per instance. Any table filled into it lives only as long as
    ''' this page object.
    ''' </summary>
    Dim f_dsTransaction As New DataSet
    Dim BR_SessionGUID As System.Guid
    'Variable used to see if a valid accounting manager has been selected
    Dim fb_Confirm As Boolean = False
    'Variables used to hold the total values as they are summed
    Dim f_UnitsOrHoursTotal As Double = 0.0
    ''' <summary>
    ''' These totals are Doubles, so sums of fractional hours or amounts can carry binary rounding,
    ''' for example 0.1 + 0.2 gives 0.30000000000000004. The string fields below them start as
    ''' Nothing.
    ''' </summary>
    Dim f_AmountTotal As Double = 0.0
    Dim f_HrsTotal As Double = 0.0
    Dim f_billableTotal As Double = 0.0
    Dim f_expenseTotal As Double = 0.0
    Dim f_netbillTotal As Double = 0.0
    Dim f_Hrs As String
    Dim f_ExpAmount As String
    Dim f_Billable As String
    Dim f_NetBill As String
    Dim f_amount As String

    ''' <summary>
    ''' Arrays declared with empty parentheses are Nothing until a ReDim or assignment sizes them.
    ''' Indexing one earlier raises a NullReferenceException.
    ''' </summary>
    Dim fs_Grp() As String
    Dim fs_ProjID() As String
    Dim fs_Description() As String
    Dim fs_ConType() As String
    Dim fs_ConAmt() As String
    Dim fs_InvNum() As String
    Dim fs_DueDate() As String
    Dim fs_VenServiceAmt() As String
    Dim fs_VenServiceTaxAmt() As String
    Dim fs_VenExpAmt() As String
    Dim fs_VenExpTaxAmt() As String
    Dim fs_HasRules() As String
    ''' <summary>
    ''' Friend fields like this one can be read and written by any code in the same assembly, not
    ''' only by br.
    ''' </summary>
    Friend fs_WUD() As String

    Private fs_ExpMarkup() As String
    Private fs_ClientRetAvail() As String
    Private fs_ClientRetApplied() As String
    Private fs_ActualServiceAmt() As String
    Private fs_PONum() As String
    Private fs_Memo2() As String
    Private fs_TermID() As String
    Private fs_CurID() As String
    Private fs_AmtBilled() As String
    Private fs_AmtPaid() As String
    Private fs_AmtOwed() As String
    Private fs_Hrs() As String
    Private fs_AmtBillable() As String
    Private fs_Exp() As String
    Private fs_Retainer() As String
    Private fs_Discount() As String
    Friend fs_AmtNextDue() As String
    Private fs_Bill() As String
    Private fs_Joint() As String
    Private fs_ClientID() As String
    Private fs_ParentProject() As String
    Private fs_PhaseDescription() As String
    Private fs_ProjectStatus() As String
    Private fs_ProjMgr() As String
    Private fs_Row() As String
    Private fs_BillSched() As String
    ''' <summary>
    ''' Holds Guid values, unlike the String arrays around it, so its elements default to Guid
    ''' structures rather than Nothing.
    ''' </summary>
    Private fs_BSDCounter() As GUID
    ''' <summary>
    ''' Int16 arrays whose elements default to 0 once the array is sized.
    ''' </summary>
    Private fi_BSDInclExp() As Int16
    Private fi_BSDInclExtra() As Int16
    Private fs_Memo() As String
    Friend fs_ServiceAmt() As String ' Edited for WELLEZA-3319
    Private fs_ExpAmt() As String
    Friend fs_ServiceTaxAmt() As String
    Private fs_ExpTaxAmt() As String
    ''' <summary>
    ''' Holds Boolean values even though its prefix matches the String arrays, and its elements
    ''' default to False once sized.
    ''' </summary>
    Private fs_ProjJointFlag() As Boolean
    Private fs_InvDate() As String
    Private fs_CliConID() As String

    'Getting the Bill schedule number of projects
    Private fi_BillSchedCount As Int16
    Private fs_BillSchedProjects() As String 'Array to hold the projectName from the billing schedule
    Private fs_bsRetainer() As String
    Private fs_BillSchedAmount() As String
    Private fs_BSDCounterReal() As Guid
    Private fs_BSDNotes() As String
    Private fs_TotalLabour() As String
    Private fs_TotalExpense() As String

    'Variables used in calculating the amount to apply when auto-calculate is used
    Private fs_ServiceAmtBilledtoDate() As String
    Private fs_ServiceTaxAmtBilledtoDate() As String
    Private fs_RetApply() As String
    Private fs_RetPaid() As String
    Private fs_RetAvail() As String
    Private fs_MainServiceTax() As String
    Private fs_MainExpenseTax() As String
    Friend fs_MainServiceTaxAmt() As String
    Friend fs_MainExpenseTaxAmt() As String
    Private fs_PercentComplete() As String ' Edited for fixing BR error 2724
    Private fs_PercentCompleteValueWithoutRounding() As String ' Edited for fixing BR error 2724
    Friend fs_RetainageAmt() As String
    Private fs_retainageTillDate() As String
    Private fs_MaxRetainageAmt() As String
    Friend fs_fixedFee() As String

    Private fs_fixedFeeToDate() As String
    Private fs_ProjectFixedFee() As String
    Friend fs_ExcludeServiceLineTaxes() As String
    Friend fs_ExcludeExpenseLineTaxes() As String
    Private fs_ExpensesPartOfContract() As String
    Private fs_SkipCustomInvoiceUpdate() As String

    'Variables used for their tests before applying variable percent
    Private fs_RetainagePayAmtToDate() As String
    Friend fs_ExtraTaxAmount() As String
    Private fs_ExtraTaxAmtBilledToDate() As String
    Friend fs_ExtraExpAmount() As String
    Private fs_ExtraExpAmountBilledToDate() As String
    Friend fs_ExtraExpTaxAmount() As String
    Private fs_ExtraExpTaxAmtBilledToDate() As String
    Friend fs_ExtraAmount() As String
    Private fs_ExtraAmountBilledToDate() As String
    Private fs_MSTBilledToDate() As String
    Private fs_METBilledToDate() As String
    Private fs_ExpTaxAmtBilledToDate() As String
    Private fs_ExpAmtBilledtoDate() As String
    'required for WELLEZA-3319
    Friend fs_USEDWUD() As String

    Private fs_GroupID() As String
    Private fs_GroupInv() As String
    ''' <summary>
    ''' Starts at 0. As an Int16, like fi_BillSchedCount and fi_PrintCount, it cannot exceed 32767.
    ''' </summary>
    Private fi_GroupCount As Int16
    Private fs_GroupCLient() As String

    'Arrays to store the Invoice numbers to print
    Private fs_PrintInvoiceNum() As String
    Private fs_PrintContractType() As String
    Private fi_PrintCount As Int16
    ''' <summary>
    ''' Guid array kept beside fs_PrintInvoiceNum and fs_PrintContractType. Like them, it is Nothing
    ''' until sized.
    ''' </summary>
    Private fl_PrintTransactionID() As Guid
#End Region


#Region "variables to store time and expense"
    ''' <summary>
    ''' These three String arrays are also Nothing until sized.
    ''' </summary>
    Private fs_ClassID() As String
    Private fs_ARAccountID() As String
    Private fs_IncomeAccountID() As String
#End Region

    ''' <summary>
    ''' The body is empty, but the implicit MyBase.New call to BasePage and every field initializer
    ''' above still run when an instance is created.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
