Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQTime
Imports System.Web.Services
Imports System.Web.Security
Imports System.Web
Imports System.Drawing
Imports System.Web.HttpUtility
Imports System.ComponentModel

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field is filled by the page framework from the control in the markup whose ID matches
    ''' its name, so renaming a field or control ID leaves it Nothing. WithEvents lets Handles
    ''' clauses bind to these controls.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkOK As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSubmitTo As System.Web.UI.WebControls.Label
    Protected WithEvents divSubmitTo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chk_ShowVendors As System.Web.UI.WebControls.CheckBox
    Protected WithEvents divCustom As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblCustom As System.Web.UI.WebControls.Label
    Protected WithEvents lblWorkFlowType As System.Web.UI.WebControls.Label
    Protected WithEvents pnlDisclaimer As System.Web.UI.WebControls.Panel
    Protected WithEvents txtDisclaimer As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlMemo As System.Web.UI.WebControls.Panel
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage

#Region "Class Scoped Variables"
    ''' <summary>
    ''' A new page object is built for every request, so these fields reset on each postback and
    ''' carry nothing over between requests.
    ''' </summary>
    Private _ReqPage As Integer = 0
    Private ls_EmpEntryBelongTo As String = ""

    ' The list that a submission comes from, as the page's init sets _ReqPage.
    Private Enum enumEmployeeListPage
        TimesheetListEntry = 1
        ExpenseListEntry = 2
    End Enum


#End Region

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Public Sub New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    ''' <summary>
    ''' Init runs before Load and before control events, so setup done here is in place when those
    ''' handlers run.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

End Class
