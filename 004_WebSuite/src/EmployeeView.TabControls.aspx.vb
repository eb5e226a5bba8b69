' Declares the server controls that an employee view page shows across its tabs, then configures a
' custom-fields helper when the page initialises. The fields hold leave hours by category,
' compensatory hours, billing and realization figures, gross margin rows and hour utilization
' totals. Each WithEvents field binds by name and type to a control in the page markup, so
' renaming or retyping one here needs the same change there. Page_Init runs on every request,
' before Load, and passes the helper its text boxes, module identifier and post-back state.
#Region " IMPORTS "

Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.Table
Imports System.Data.SqlClient
Imports System.Math

#End Region

Partial Public Class Employee_EmployeeView
    Inherits BasePage
#Region " Web Form Designer Generated Code "
    'DO NOT USE MODIFY CONTENTS OF THIS REGION
#Region " EMPLOYEE TAB CONTROLS "
    ''' <summary>
    ''' Leave hours form one row per category (VAC, HOL, SICK and TOTAL), each with allowed, used
    ''' and remaining boxes; despite the lbl prefix these are TextBox controls, so read and write
    ''' their Text property.
    ''' </summary>
    Protected WithEvents Label96 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_VAC As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_VAC As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_VAC As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label97 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label101 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label99 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_TOTAL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_TOTAL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_TOTAL As System.Web.UI.WebControls.TextBox
#End Region

    ''' <summary>
    ''' These are HtmlControls rather than WebControls, so the matching markup elements must carry
    ''' runat="server" for the fields to be bound.
    ''' </summary>
    Protected WithEvents table_grossmargins As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Label89 As System.Web.UI.WebControls.Label
    Protected WithEvents Label54 As System.Web.UI.WebControls.Label
    Protected WithEvents td_cost As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents Label57 As System.Web.UI.WebControls.Label
    Protected WithEvents Label58 As System.Web.UI.WebControls.Label
    Protected WithEvents Label67 As System.Web.UI.WebControls.Label
    Protected WithEvents Label100 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The billable row pairs an amount with its cost, profit and profit percent.
    ''' </summary>
    Protected WithEvents lblBillableAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents td_billablecost As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblBillableAmt_Cost As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBillableAmt_Profit As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBillableAmt_Profit_Percent As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label95 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The billed row repeats the four-box shape of the billable row above.
    ''' </summary>
    Protected WithEvents lblBilledAmt_1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents td_billedcost As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblBilledAmt1_Cost As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledAmt1_Profit As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledAmt1_Profit_Percent As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label91 As System.Web.UI.WebControls.Label
    Protected WithEvents Label69 As System.Web.UI.WebControls.Label
    Protected WithEvents Label77 As System.Web.UI.WebControls.Label
    Protected WithEvents Label85 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Compensatory time is shown as earned, used and remaining hours.
    ''' </summary>
    Protected WithEvents lblCompEarnedHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCompUsedHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCompRemHrs As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Billed hours and amount sit beside a realization rate and its percentage.
    ''' </summary>
    Protected WithEvents Table1 As System.Web.UI.WebControls.Table
    Protected WithEvents Label28 As System.Web.UI.WebControls.Label
    Protected WithEvents Label34 As System.Web.UI.WebControls.Label
    Protected WithEvents Label50 As System.Web.UI.WebControls.Label
    Protected WithEvents Label51 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBilledHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRealizationRate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRealizationPercent As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Gross billable value, the WUD amount, net billable and net billable percent make up this
    ''' table.
    ''' </summary>
    Protected WithEvents Table2 As System.Web.UI.WebControls.Table
    Protected WithEvents Label81 As System.Web.UI.WebControls.Label
    Protected WithEvents Label82 As System.Web.UI.WebControls.Label
    Protected WithEvents Label83 As System.Web.UI.WebControls.Label
    Protected WithEvents Label84 As System.Web.UI.WebControls.Label
    Protected WithEvents lblGrossBillableValue As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblWUD As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNetBillable As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNetBillablePercent As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Billable, non-billable and total hours appear beside a utilization percentage.
    ''' </summary>
    Protected WithEvents Table3 As System.Web.UI.WebControls.Table
    Protected WithEvents Label20 As System.Web.UI.WebControls.Label
    Protected WithEvents Label24 As System.Web.UI.WebControls.Label
    Protected WithEvents Label25 As System.Web.UI.WebControls.Label
    Protected WithEvents Label27 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillableHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblNonBillableHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTotalHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUtilPercent As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' PanelToShow is a TextBox, not a Panel, so its value is its Text.
    ''' </summary>
    Protected WithEvents PanelToShow As System.Web.UI.WebControls.TextBox
#End Region

    ''' <summary>
    ''' Because it handles Init, this runs before Load on every request, including post-backs.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The count set here is 5, the same number as the text boxes handed to the helper below.
        gi_CustomCount = 5
        objCustomUIEmployee = New clsCustomFields
        With objCustomUIEmployee
            ' Array order fixes which box is first through fifth for the helper, so reordering it
            ' changes which box each position refers to.
            .CustomTextBoxes = New TextBox() {txtEmpOther1, txtEmpOther2, txtEmpOther3, txtEmpOther4, txtEmpOther5}
            .CustomModuleID = "Employee"
            ' The post-back flag is copied into the helper at this point, so the helper holds it
            ' before any later page event runs.
            .IsPagePostBack = Me.Page.IsPostBack
        End With
    End Sub

End Class
