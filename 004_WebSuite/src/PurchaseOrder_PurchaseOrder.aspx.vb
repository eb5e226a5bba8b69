' Declares the server controls and private fields of a purchase order page that inherits BasePage.
' Each control field is declared WithEvents, so methods of this class can handle its events
' through Handles clauses. ASP.NET fills these fields by matching their names to control IDs in
' the markup. A page instance is created for each request, so the private fields hold state for
' one request only.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Math
Imports System.Web.UI.WebControls
Imports BQTimeLock2015NetX64.bqclass
Imports BQTimeLock2015NetX64.BQMasterClass
Imports System.Web.Mail
Imports System.Net.Mail
Imports BQTimeLock2015NetX64.BQCryptor
Imports System.Object
Imports System.Drawing.Color
Imports System.Drawing


Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits BasePage

    ''' <summary>
    ''' Renaming any of these fields without changing the matching control ID leaves the field
    ''' Nothing at run time.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lnkEmail As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblScheduleStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LblEmp As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDueDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FilterEmpVen As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblOTMul As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMinHrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LBLItemID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FilterProject As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadExpenseOnly As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadServicesOnly As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadBoth As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblTextDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdPnlAlertOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdPnlAlertCancel As Global.System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Both strings start empty rather than Nothing.
    ''' </summary>
    Private msg As String = ""
    Private sortfield As String = ""
    ''' <summary>
    ''' Typed as Object, so any value can be stored here without conversion, and code reading it
    ''' must convert it.
    ''' </summary>
    Private POGuidID As Object
    ''' <summary>
    ''' Dim at class level makes this Private; it holds Date.MinValue until assigned.
    ''' </summary>
    Dim ls_PODate2 As Date

    ''' <summary>
    ''' Adds nothing, but BasePage's parameterless constructor still runs implicitly.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
