' Declares a partial ASP.NET page class derived from BasePage, holding references to its toolbar,
' filter and date-selection controls plus private fields for sorting, the date range and running
' totals.
Imports BQNet
Imports System
Imports System.Web
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports BQCalendar
Imports BQUtilities
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports BQWebAlarms
Imports System.Web.Services
Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage

    ''' <summary>
    ''' WithEvents lets handlers in this class attach to these controls through Handles clauses, and
    ''' ASP.NET assigns each field to the markup control with the same ID.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlToolBar As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintRV1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintRV2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterEmpVen As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterProj As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents LnkBtnMarkBilled As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkBtnMarkUnBilled As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlSelectionPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbFrom As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgListFrom As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label

    Private fs_MaxRecords As Integer
    ''' <summary>
    ''' Starts as an empty DataTable rather than Nothing, so it can be read before any data is
    ''' loaded.
    ''' </summary>
    Private f_DT As DataTable = New DataTable
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so comparisons and concatenation work before
    ''' any sort field is set.
    ''' </summary>
    Private fs_sortField As String = String.Empty
    Private fs_tempdatefrom As String
    Private fs_tempdateto As String
    Private fs_SelectedListAll As String = String.Empty
    ''' <summary>
    ''' All seven Doubles start at 0.0, so sums can be added to directly; a new page instance is
    ''' built for each request, so totals do not carry over between postbacks.
    ''' </summary>
    Private sumHrs, totHrs, totCostRate, totBillRate, totCHargeAmnt, totCostAmnt, totwud As Double
    Private blnFilter As Boolean = False
    Private TotHrsTE, TotUnitsEL As Double

    ''' <summary>
    ''' Field initializers such as the empty DataTable still run here, after the base constructor
    ''' and before this empty body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
