' Declares the server controls and per-request fields of a web page class that derives from
' BasePage. Each control field is declared WithEvents so that Handles clauses elsewhere in the
' partial class can bind to its events. The toolbar link buttons, dropdowns, text boxes, images
' and hidden fields match controls in the page markup by name. Its fields hold SQL text, data
' objects and running totals.
Imports BQNexDLL_IO
Imports System.Data.SqlClient

Partial Public Class Budget
    Inherits BasePage
    

#Region "Page Declarations"

#Region "Control Declarations"

    ''' <summary>
    ''' WithEvents fields are assigned by ASP.NET from the markup controls with matching IDs, so
    ''' renaming a field without renaming its control leaves it Nothing.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm  'Form
    '-- Toolbar
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel  'Panel
    Protected WithEvents toolbar As System.Web.UI.HtmlControls.HtmlGenericControl  'GenericControl
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkPrintBud As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkDeleteBudget As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkInvoice As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkAssign As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkCreateEst As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkWorkflow As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents pnlCumulative As System.Web.UI.WebControls.Panel  'Panel
    Protected WithEvents lnkAddActivityCumulative As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkAddExpenseCumulative As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel  'Panel
    Protected WithEvents lblBudgetID As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents ddBudgetId As System.Web.UI.WebControls.DropDownList  'DropDownList
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents ddStatus As System.Web.UI.WebControls.DropDownList  'DropDownList
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents txtCreatedby As System.Web.UI.WebControls.TextBox  'TextBox
    ''' <summary>
    ''' Despite its prefix, lstEmp is declared as an Image, not a list control.
    ''' </summary>
    Protected WithEvents lstEmp As System.Web.UI.WebControls.Image  'Image
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents txtBudgetDesc As System.Web.UI.WebControls.TextBox  'TextBox
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents ddSFS As System.Web.UI.WebControls.DropDownList  'DropDownList
    Protected WithEvents txtTax2 As System.Web.UI.WebControls.TextBox  'TextBox
    Protected WithEvents lblMU As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents txtMU As System.Web.UI.WebControls.TextBox  'TextBox
    Protected WithEvents lblTax3 As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents txtTax3 As System.Web.UI.WebControls.TextBox  'TextBox
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label  'Label
    Protected WithEvents Panel8 As System.Web.UI.WebControls.Panel  'Panel
    Protected WithEvents txtBudget_ItemMemo As System.Web.UI.WebControls.TextBox  'TextBox
    Protected WithEvents lnkCancel0 As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents lnkShowCustomFields As System.Web.UI.WebControls.LinkButton  'LinkButton
    Protected WithEvents imgBudget As System.Web.UI.WebControls.Image  'Image
    ''' <summary>
    ''' The three HiddenField values travel with the form post, so their values can be read back on
    ''' postback.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField  'HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField  'HiddenField
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField  'HiddenField
#End Region

    ''' <summary>
    ''' Holds a clsCustomFields instance and stays Nothing until something assigns it, since no
    ''' initializer is given.
    ''' </summary>
    Private objCustomUIBudget As clsCustomFields


#End Region

#Region "Component Designer"
    ''' <summary>
    ''' Declared as Object and never assigned here, so it stays Nothing.
    ''' </summary>
    Private designerPlaceholderDeclaration As Object
#End Region

#Region "Class Properties"

#Region "Class Variables"
    ''' <summary>
    ''' Starts as an empty string rather than Nothing.
    ''' </summary>
    Private fs_SQL As String = ""
    ''' <summary>
    ''' Dim at class level makes these three fields Private. f_drow and f_Reader start as Nothing.
    ''' </summary>
    Dim f_Dt As DataTable = Nothing
    Dim f_drow As DataRow
    Dim f_Reader As IDataReader
    ''' <summary>
    ''' These Doubles start at 0 on each new page instance. ASP.NET builds a fresh page object per
    ''' request, so any total accumulated during one request is gone on the next.
    ''' </summary>
    Private totalExp As Double
    Private totalLab As Double
    Private totalMisc As Double
    Private maintotalLab As Double
    Private maintotalExp As Double
    ''' <summary>
    ''' Starts as Nothing until assigned.
    ''' </summary>
    Private fdc As DataColumn
    Private fs_LastUpdated As String = ""

#End Region

#End Region

    ''' <summary>
    ''' The constructor body is empty, but VB still runs the base constructor and then the field
    ''' initializers above, so fs_SQL and fs_LastUpdated become empty strings and f_Dt becomes
    ''' Nothing at this point.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
