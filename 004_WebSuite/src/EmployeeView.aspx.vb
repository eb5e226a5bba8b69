' Holds the server-side field declarations for an employee page built on BasePage. ASP.NET fills
' each Protected WithEvents field with the markup control of the same ID when the page is built
' for a request. The page also keeps a few private working fields for request-time state. Nothing
' is shared between requests, because a new page object is created for each one.
Imports BQTime
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Employee_EmployeeView
    Inherits BasePage

    ''' <summary>
    ''' The constructor does nothing, so only the implicit BasePage constructor runs. Control fields
    ''' are still Nothing at this point and are only assigned once the page's control tree is built.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Declarations"

    ''' <summary>
    ''' WithEvents lets handlers declared with Handles clauses attach to these controls. A field
    ''' whose name does not match a control ID in the markup stays Nothing, and any use of it throws
    ''' a NullReferenceException.
    ''' </summary>
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form2 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Hidden fields carry string values to the browser and back on postback, so client script can
    ''' read or change them between requests. Anything numeric or boolean kept in them must be
    ''' parsed from the string Value on the server.
    ''' </summary>
    Protected WithEvents hdnPreviousCostRateValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFSDirectMulti As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnConfirmStatus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnConfirmUnmarkingWebUser As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnEmpViewFocus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CountHiddenField As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Although prefixed like a text box, this is a HiddenField, so its value is a posted string
    ''' and has no visible input.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSelectedEmployee As System.Web.UI.WebControls.Label
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewjournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClone As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpDetailList As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpPerformance As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpTCardSumm As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpVacHolCmp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpGrps As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpDailTCard As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEmpMonTCard As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkTasks As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkViewTasks As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' The tab entries below are Panels, not buttons. A Panel raises no Click event, so choosing a
    ''' tab does not post back through these controls themselves.
    ''' </summary>
    Protected WithEvents EmployeeTabs As System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpRate As System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpDetail As System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpTax As System.Web.UI.WebControls.Panel
    Protected WithEvents btnEmpAllowance As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkAssign As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnPerformance As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents EmployeeGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEmpID As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSalutation As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpSalute As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpFName As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpFName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpMI As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpMI As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpLName As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStatus As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpRole As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpRole As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' An ImageButton posts back and raises Click with the click coordinates in
    ''' ImageClickEventArgs, unlike the plain Image controls declared later.
    ''' </summary>
    Protected WithEvents imgAllocateUnitsHours As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblEmpSecurity As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpSecurity As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents txtLogin As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label94 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmployeeDefaultGroup As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' As an Image rather than an ImageButton, this control renders only a picture and cannot post
    ''' back or raise server events on its own.
    ''' </summary>
    Protected WithEvents imgLstDefaultGroup As System.Web.UI.WebControls.Image
    Protected WithEvents lblEmpDep As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpDept As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpTitle As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSubmitTo As System.Web.UI.WebControls.Label
    Protected WithEvents ddSubmitTo As System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgEditSecurity As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblEmpManager As System.Web.UI.WebControls.Label
    Protected WithEvents txtMangr As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' As with the default-group image, this is a plain Image, so selecting a manager through it
    ''' cannot reach server code without some other control.
    ''' </summary>
    Protected WithEvents lstcmbEmpMgr As System.Web.UI.WebControls.Image
    Protected WithEvents lblEmpSS As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpSS As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStreet As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpStreet As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStreet2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpstreet2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpCity As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpState As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpState As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Class-level Dim fields are Private. This table is created anew with each page instance, so
    ''' its rows are lost after every request unless they are stored elsewhere and reloaded.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' The reminder fields start as empty strings on every request. Like the table, they do not
    ''' keep values from one postback to the next.
    ''' </summary>
    Dim ls_RemindDate As String = ""
    Dim ls_NxtRemindDate As String = ""
    ''' <summary>
    ''' Despite its ls_ prefix, this field is an Integer and starts at 0 on every request.
    ''' </summary>
    Dim ls_Pos As Integer = 0
    Dim ls_strRemindersFor As String = ""


#End Region


End Class
