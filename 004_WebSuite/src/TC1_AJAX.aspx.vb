' Declares the server-side state of an ASP.NET web form: WithEvents references to its form,
' panels, link buttons, check boxes, text boxes, drop-down lists, labels and hidden fields, plus
' page-level DataTables, flags and a data adapter. The class is Partial, so these members combine
' with any other declaration of the same class into one page type. ASP.NET builds a new page
' instance for each request, so every field here starts again from its initializer on each request
' and on each postback.
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports Jayrock.Json
Imports System.Web.Services
Imports Jayrock.Json.Conversion


Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls with Handles clauses. The page
    ''' framework assigns each field from the markup control whose ID matches its name, so renaming
    ''' a field without renaming that control breaks the binding.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkApprove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV3 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV4 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV5 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV6 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV7 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV8 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV9 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSV10 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkSetStartTime As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowTotals As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowControlHours As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents LnkPaste As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkPasteSpecial As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFind As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkClear As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkChange As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents divLink As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents txtMsg As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
    Protected WithEvents lblPeriod As System.Web.UI.WebControls.Label
    Protected WithEvents cmbPeriod As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents txtPeriodIncludeDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDateFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtDateTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlViewBy As System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Declared as an Image control despite its name, so only Image members can be used through
    ''' this field.
    ''' </summary>
    Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
    Protected WithEvents pnlEdit As System.Web.UI.WebControls.Panel


    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblTEDate As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpProj2 As System.Web.UI.WebControls.Label
    Protected WithEvents lstcmbEmp2 As System.Web.UI.WebControls.Image
    Protected WithEvents lnkEmpProj2Filters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblActivityID As System.Web.UI.WebControls.Label
    Protected WithEvents lstActivity As System.Web.UI.WebControls.Image
    Protected WithEvents lnkActivityFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblTEDescription As System.Web.UI.WebControls.Label
    Protected WithEvents lblaHours As System.Web.UI.WebControls.Label
    Protected WithEvents txtaHours As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTEHours As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEHours As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Hidden fields carry string values between client script and the server in the posted form,
    ''' so their values survive a postback while the plain fields below do not.
    ''' </summary>
    Protected WithEvents hdnisBilledSelected As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAccordionNodeState As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Starts as Nothing on every request; typed Object, so any control or value can be stored
    ''' here.
    ''' </summary>
    Private _RequestingControl As Object = Nothing
    Private objCustomUITimeEntry As clsCustomFields

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

#End Region


    ''' <summary>
    ''' Created with New, so each starts as an empty table with no columns or rows. Whatever is
    ''' loaded into them is lost when the request ends unless it is rebuilt or stored elsewhere.
    ''' </summary>
    Dim f_dt As New System.Data.DataTable

    Dim fdt_Emp As New System.Data.DataTable
    Dim fdt_Proj As New System.Data.DataTable
    Dim fdt_Activity As New System.Data.DataTable

    Dim fdt_Vendor As New System.Data.DataTable
    Dim fdt_Emp_Ven As New System.Data.DataTable

    ''' <summary>
    ''' Unlike the tables above, no New: this stays Nothing until assigned, so reading its Rows or
    ''' Columns first raises a NullReferenceException.
    ''' </summary>
    Dim fdt_classification As DataTable

    ''' <summary>
    ''' Short flags start at 0 for each request.
    ''' </summary>
    Dim fi_isOT As Short = 0
    Dim fi_isComp As Short = 0
    ''' <summary>
    ''' These Boolean switches all start False on every new instance.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

    Dim fb_EvaluateTEBillableOnly As Boolean = False
    Dim fb_ApplyToBHoursOnly As Boolean = False

    ''' <summary>
    ''' Also Nothing until assigned, like fdt_classification.
    ''' </summary>
    Dim fdt_PasteTC As DataTable
    ''' <summary>
    ''' Reset to False whenever a page instance is created.
    ''' </summary>
    Dim fbGridFillInProgress As Boolean = False

    Dim fbCopyAsIs As Boolean = False
    'AT-2300: gvn a negative entry ability for 'Pay' account in entities screen w/ negative payrate.
    Dim fbAllowNegativeEntry As Boolean = False

    ''' <summary>
    ''' Starts as Nothing; it must be assigned before any Fill or Update call is made through it.
    ''' </summary>
    Dim fda_CopyPaste As OleDbDataAdapter = Nothing

    ''' <summary>
    ''' The framework needs a public parameterless constructor to create the page. Field
    ''' initializers above run after the base Page constructor and before this empty body, so the
    ''' DataTables already exist here.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
