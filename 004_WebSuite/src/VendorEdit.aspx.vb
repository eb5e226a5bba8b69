' Declares, for a page class derived from BasePage, the per-request working fields and the
' references to the page's server controls: text boxes, drop-down lists, check boxes, labels, link
' buttons, panels, table cells and hidden fields. Every field is an instance member, and ASP.NET
' builds a new page object for each request, so these fields start at their defaults on every
' postback. Only values held by the controls themselves, such as hidden-field and text-box
' contents posted back with the form, carry over between requests. The controls are declared
' WithEvents so methods of the class can attach to their events with Handles clauses.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports System
Imports System.Web
Imports BQTimeLock2015Netx64.clsBQTimeLock

Partial Class Vendor_VendorEdit
    Inherits BasePage

    ''' <summary>
    ''' Stays Nothing until a table is assigned, so reading Rows or Columns before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' An Integer field starts at 0 on each request, since it is not kept between postbacks.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    ''' <summary>
    ''' Until assigned, a Date field holds Date.MinValue (#1/1/0001#), which compares earlier than
    ''' any real date.
    ''' </summary>
    Dim todayDate As Date
    ''' <summary>
    ''' The array reference is Nothing until assigned, so its Length cannot be read before then.
    ''' </summary>
    Dim TempDate As String()
    Dim ls_remindDate As Date
    Dim ls_empHireDate As Date
    ''' <summary>
    ''' These String fields start as Nothing; VB's = operator treats Nothing as equal to "", but
    ''' calling a method such as Trim on it throws.
    ''' </summary>
    Dim ls_empRaiseDate As String
    Dim ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String
    ''' <summary>
    ''' Both Boolean fields reset to False on every request, because page instances are not reused
    ''' across postbacks.
    ''' </summary>
    Dim ls_Checked As Boolean
    Dim ls_strRemindersFor As String
    Dim fSkipDDChange As Boolean

    ''' <summary>
    ''' Nothing until an instance is created and assigned to it.
    ''' </summary>
    Dim objCustomUIVendor As clsCustomFields
    ''' <summary>
    ''' Both DateTime fields default to DateTime.MinValue until set, and are not kept between
    ''' requests.
    ''' </summary>
    Dim fs_StartDate As DateTime
    Dim fs_EndDate As DateTime

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Hidden-field values travel with the form on each postback, and client script can change
    ''' them, so server code sees whatever value the browser last held.
    ''' </summary>
    Protected WithEvents hdnPreviousCostRateValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFSDirectMulti As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnConfirmStatus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnRemoveUser As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CountHiddenField As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSelectedVendor As System.Web.UI.WebControls.Label
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewjournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkTasks As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewTasks As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClone As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Its Checked state is restored from the posted form on postback.
    ''' </summary>
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' A Panel renders as a div, and setting Visible to False leaves it out of the rendered output
    ''' entirely.
    ''' </summary>
    Protected WithEvents VendorTabs As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' These four are Panels, not buttons; Panel raises no click event, so any click behaviour on
    ''' them has to come from client-side script.
    ''' </summary>
    Protected WithEvents btnVenGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenRate As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenDetail As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenAccount As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkProjHistory As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents VendorGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEmpID As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpSS As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpSS As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpRole As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpRole As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpDep As System.Web.UI.WebControls.Label
    Protected WithEvents txtCompany As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSubmitTo As System.Web.UI.WebControls.Label
    Protected WithEvents ddSubmitTo As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpName As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpFName As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpFName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpMI As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpMI As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpLName As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpManager As System.Web.UI.WebControls.Label
    Protected WithEvents txtMangr As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A WebControls.Image has no server Click event, unlike ImageButton, so clicking it can only
    ''' trigger client-side script.
    ''' </summary>
    Protected WithEvents lstcmbEmpMgr As System.Web.UI.WebControls.Image
    Protected WithEvents lblEmpTitle As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStatus As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label94 As System.Web.UI.WebControls.Label
    Protected WithEvents txtVendorDefaultGroup As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Like lstcmbEmpMgr, this is a plain Image with no server-side click event.
    ''' </summary>
    Protected WithEvents imgLstDefaultGroup As System.Web.UI.WebControls.Image
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents txtLogin As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStreet As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpStreet As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStreet2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpstreet2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpCity As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpState As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpState As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpZip As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpZip As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpCountry As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpPhone As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpExt As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpExt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpFax As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpFax As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMobNo As System.Web.UI.WebControls.Label
    Protected WithEvents txtMobNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpEmail As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpOther1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpOther1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpSecurity As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpSecurity As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' An HtmlImage raises no server event; any action on it runs in the browser.
    ''' </summary>
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtEmpMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkWebUser As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkEmpBQUser As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblEmpOther2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpOther2 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Setting Visible to False on a header cell drops it from the rendered table row.
    ''' </summary>
    Protected WithEvents thc_Unbilledcost As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label51 As System.Web.UI.WebControls.Label
    Protected WithEvents txtTotalVendorProjects As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Although named with an lbl prefix, these are TextBoxes: assigned text shows in an input
    ''' element and is posted back with the form.
    ''' </summary>
    Protected WithEvents lblTotalPO As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnBilledAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnBilledAmt_Cost As System.Web.UI.WebControls.TextBox
    Protected WithEvents Table3 As System.Web.UI.WebControls.Table
    Protected WithEvents thc_cell1 As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_cell2 As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_Profit As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_CostofBilled As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBilledAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProfit As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProfit_Percent As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledCost As System.Web.UI.WebControls.TextBox
    Protected WithEvents Table4 As System.Web.UI.WebControls.Table
    Protected WithEvents TableHeaderCell1 As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalSpent As System.Web.UI.WebControls.TextBox
    Protected WithEvents VendorHistory As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' The element's tag name comes from markup; server code sets properties such as its source
    ''' through the Attributes collection.
    ''' </summary>
    Protected WithEvents ifVendorHistory As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hdnVenEditFocus As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Another posted-back hidden field; its value survives postbacks even though the page's plain
    ''' fields do not.
    ''' </summary>
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Declared as a TextBox, so its text is posted back with the form on each request and can be
    ''' read there.
    ''' </summary>
    Protected WithEvents PanelToShow As System.Web.UI.WebControls.TextBox
End Class
