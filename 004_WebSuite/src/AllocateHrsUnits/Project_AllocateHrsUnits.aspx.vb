' Declares one half of a partial ASP.NET page class: the server controls that the page markup
' binds to, and the fields the page's other code shares within one request. ASP.NET matches each
' Protected WithEvents field to the markup control with the same ID, and WithEvents lets handlers
' declared with Handles attach to that control's events. ASP.NET builds a new page object for
' every request, so the private fields below start over each time. Values that must survive a
' postback have to travel in view state, session or the hidden fields.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Configuration
Imports System.Data.Common
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports WebSuite.UserRight
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Collections.Generic
Imports System.Web.Services
Imports WebSuite.BQWS_EmployeeProjectData


Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page

    ''New Controls
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' The field name must match the control ID in the markup exactly, spelling included. Renaming
    ''' only one of them breaks the binding, and the field stays Nothing at run time.
    ''' </summary>
    Protected WithEvents pannelTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Declared as a LinkButton, not an Image, so it raises Click and posts back like the other
    ''' link buttons.
    ''' </summary>
    Protected WithEvents ImgNotifications As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkCopyFromBudget As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblProjectGroup As System.Web.UI.WebControls.Label
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintAllocation1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintAllocation2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintAllocation3 As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkAllocationView As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCalView As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' As an HtmlGenericControl, this element's Visible setting, attributes and style can be read
    ''' and changed from server code even though it is a plain HTML tag.
    ''' </summary>
    Protected WithEvents toolbar2 As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lnkPrevious7Weeks As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkNext7Weeks As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The allocation view and the calendar view container further down share this control type, so
    ''' server code can show or hide each one through Visible.
    ''' </summary>
    Protected WithEvents DivAllocationView As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents panelmain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblProjectID As System.Web.UI.WebControls.Label
    Protected WithEvents txtProject As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgList As System.Web.UI.WebControls.Image
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents ddViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_Vendor As System.Web.UI.WebControls.CheckBox
    Protected WithEvents panelmain2 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblActivity As System.Web.UI.WebControls.Label
    Protected WithEvents txtActivity As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgLstAct As System.Web.UI.WebControls.Image
    Protected WithEvents lblControlUnits As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtControlUnits As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDelay As System.Web.UI.WebControls.Label
    Protected WithEvents txtDelay As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPercentComplete As System.Web.UI.WebControls.Label
    Protected WithEvents txtPercentComplete As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPriority As System.Web.UI.WebControls.Label
    Protected WithEvents ddPriority As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblPredecessorTask As System.Web.UI.WebControls.Label
    Protected WithEvents ddPredecessorTask As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtAllocateMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmployee As System.Web.UI.WebControls.TextBox
    Protected WithEvents imglstEmp As System.Web.UI.WebControls.Image
    Protected WithEvents lblEmployeeID As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A DataGrid keeps its rows in view state between round trips unless it is bound again.
    ''' </summary>
    Protected WithEvents gridEmpControlData As System.Web.UI.WebControls.DataGrid
    Protected WithEvents DivCalendarView As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblViewbyCalView As System.Web.UI.WebControls.Label
    Protected WithEvents lblInterval As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncluding As System.Web.UI.WebControls.Label
    Protected WithEvents lblMode As System.Web.UI.WebControls.Label
    Protected WithEvents ddMode As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' HiddenField values are posted back with the form, so script on the client and server code
    ''' can pass values through them across round trips, unlike the private fields below.
    ''' </summary>
    Protected WithEvents lineid As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnViewBY As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMore As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAllocateGrid As System.Web.UI.WebControls.HiddenField
    Protected WithEvents postback As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnEmployee As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnActivity As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnExpense As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateCulture As System.Web.UI.WebControls.HiddenField

    Protected WithEvents hdnEndDate As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnDelay As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPercentComplete As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAssociatedBudgetID As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCurrentTab As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAllowAddNew As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAccordionNodeState As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' No instance is created here, so the field is Nothing until assigned, and any member call
    ''' made before that raises a NullReferenceException.
    ''' </summary>
    Dim Obj_ProjCtrl2 As BQWS_EmployeeProjectData.EmployeeProjectData
    ''' <summary>
    ''' Held as a String, not a number, so any arithmetic on it needs a conversion first.
    ''' </summary>
    Dim fs_FirstDay As String = "1"
    Dim fs_FromDateString As String = ""
    ''' <summary>
    ''' A new, empty DataSet is created for each page instance, so tables must be added or filled
    ''' before anything reads from it.
    ''' </summary>
    Dim fds_Allocation As DataSet = New DataSet

    ''' <summary>
    ''' Both DataTable fields are Nothing until assigned.
    ''' </summary>
    Dim fdt_ParentTable As DataTable
    Dim fdt_ChildTable As DataTable
    Dim fb_ChangePredecessorTask As Boolean = False
    ''' <summary>
    ''' Typed Boolean despite its prefix, and it starts as False.
    ''' </summary>
    Dim fs_DelayChanged As Boolean = False
    ''' <summary>
    ''' With no initializer this starts at 0 on every request.
    ''' </summary>
    Dim fn_DelayValue As Integer
    Dim fb_EndDateChanged As Boolean = False
    ''' <summary>
    ''' With no initializer this defaults to False.
    ''' </summary>
    Dim fb_TaskCompleted As Boolean
    ''' <summary>
    ''' Int16 holds values only up to 32767, and it widens to Integer when combined with Integer
    ''' values in arithmetic.
    ''' </summary>
    Dim fi_NumberofIntervals As Int16 = 5
    ''' <summary>
    ''' Each dictionary starts empty. Reading a key that is absent through the indexer throws
    ''' KeyNotFoundException, and Add with a key already present throws ArgumentException, so
    ''' lookups that may miss need ContainsKey or TryGetValue.
    ''' </summary>
    Private colCalViewGrid As New Dictionary(Of String, Integer)
    Private colCalViewGridChild As New Dictionary(Of String, Integer)
    Private colEmpControlDataGrid As New Dictionary(Of String, Integer)

End Class
End Namespace
