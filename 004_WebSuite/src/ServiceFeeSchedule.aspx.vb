Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Public Class ServiceFeeSchedule
    Inherits BasePage

    ''' <summary>
    ''' ASP.NET fills each of these fields with the page control whose ID matches the field name
    ''' exactly. Renaming a field or a control ID on its own leaves the field Nothing, and any
    ''' access then throws NullReferenceException. WithEvents lets methods attach to a control's
    ''' events through a Handles clause, and reassigning the field moves those handlers to the new
    ''' control.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintSFS As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAddNewSFS As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdateSFS As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDeleteSFS As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkEmpProjFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkActivityFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkAssign As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkActiveSfs As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlSchedule As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblScheduleID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FSID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblScheduleDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtSFSName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblScheduleStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents SFSStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkNext As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrevious As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents DivMoreFilters As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlMore As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkEmployee As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtEmployee As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnklistEmployee As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkEmployeeGrp As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtEmpGrpID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnklistEmployeeGrpID As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkFActivity As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtFActivity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnklistFActivity As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkFActivityGrp As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtFActivityGrp As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnklistFActivityGrp As Global.System.Web.UI.WebControls.Image

    ''' <summary>
    ''' Instance fields hold one value per page instance, so each request and each user of this
    ''' page has its own seven flags. They start as False on every request and carry nothing from
    ''' one request to the next, and requests running at the same time do not see each other's writes.
    ''' </summary>
    Private b_AllowRead As Boolean
    Private b_AllowUpdate As Boolean
    Private b_AllowDeleteSFS As Boolean
    Private b_AllowDeleteSFS_Row As Boolean
    Private b_AllowAddNew As Boolean
    Private b_AllowPrint As Boolean
    Private b_AllowAssign As Boolean
    ''' <summary>
    ''' Protected, so it can be reached from the page's own markup expressions and from derived
    ''' classes. Like any instance field, it starts as Nothing on every request.
    ''' </summary>
    Protected UserResponse As String
    ''' <summary>
    ''' Like the flags above, this is an instance field. A new page object is built for
    ''' each request, postbacks included, so it starts as an empty string every time and carries
    ''' nothing from one request to the next.
    ''' </summary>
    Private fs_LastUpdated As String = ""
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Visual Basic still calls BasePage's parameterless constructor before this empty body runs,
    ''' so BasePage must keep an accessible one.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
