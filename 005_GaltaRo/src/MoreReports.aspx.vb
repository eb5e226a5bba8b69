' Declares the server controls of the MoreReports page as Protected WithEvents fields, plus one
' private Boolean flag. When the page is built, ASP.NET assigns each field to the markup control
' whose ID matches the field name, so renaming a field also requires changing that ID. WithEvents
' lets methods in any part of this partial class attach to a control's events with Handles
' clauses. Option Explicit On makes every variable in the file need a declaration before use.
Option Explicit On
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services
Imports System.Data

Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.Script.Serialization


Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' LinkButtons, CheckBoxes and HiddenFields only post their clicks and values back to the page
    ''' when they are rendered inside a server form such as this one.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDeleteCustomReports As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAdd As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPDF As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSaveAs As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkMemorize As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFavorite As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClear As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClearAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkLegacyView As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkPrivateMEMReport As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkAddreports As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Each export and email format has its own LinkButton. A click posts back and raises that
    ''' button's own Click event, so the chosen format is known from which control raised the event
    ''' rather than from a separate selection control.
    ''' </summary>
    Protected WithEvents lnkExportPDF As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExportExcel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExportWord As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExportRTF As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExportCSV As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkExportXML As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewReport As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmailPDF As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmailExcel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmailWord As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlStandardTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlMemorizedTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlFavoritesTab As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' This is declared as a TextBox, not a Label, despite its prefix. Its Text can be edited in
    ''' the browser and is read back from the posted form on each postback.
    ''' </summary>
    Protected WithEvents lblBQOnline_ReportName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DivleftTree As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divLegacyView As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivRightPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Panelmorereports As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents divFilters As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LabelNot1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The Checked state of these RadioButtons and of chkNOT1 is restored from posted form data on
    ''' postback, before Click or change handlers run.
    ''' </summary>
    Protected WithEvents opt1a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents opt1o As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkNOT1 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblDateFrom As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The selection of a DropDownList such as cmbField1 or ddReportGroupList only survives a
    ''' postback if its items are still present when the posted value is applied.
    ''' </summary>
    Protected WithEvents cmbField1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label15 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkMemorizeCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtMemorizeReportName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label36 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMemorizeReportGroupName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkMemorizeReportGroup As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNewGroup As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkIsPrivate As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddReportGroupList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents overlayDiv As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlgrid As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' The DataGrid rebuilds its rows from view state on postback when view state is enabled;
    ''' otherwise it must be rebound on every request.
    ''' </summary>
    Protected WithEvents gridSI As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Each HiddenField renders as a hidden input whose Value goes back and forth with the form.
    ''' Client script and server code can use these inputs to exchange state across postbacks. Value
    ''' is always a string, so numeric contents must be parsed, and an empty Value must be handled
    ''' before parsing.
    ''' </summary>
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents FiltersState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFind As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnBQOnlineCustomReportPath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtpnl As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents VScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFieldPanelGridTop As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFieldPanelGridLeft As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsParam As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnReportFiltersDivID As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedNode As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedNodeMemorized As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSelectedNodeFavourites As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' A class-level Dim makes this a Private field that starts as False. A new page object is
    ''' created for each request, so any value set here is lost after the response unless it is also
    ''' stored elsewhere, such as in a hidden field or view state.
    ''' </summary>
    Dim fb_SkipEmployeeControl As Boolean
End Class
