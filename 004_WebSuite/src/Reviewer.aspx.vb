#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Mail
Imports System.Text.StringBuilder
Imports System.Math
Imports BQTimeLock2015Netx64
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#End Region

Partial Public Class Reviewer
    Inherits BasePage
#Region "Web Form Designer Generated Code"

    ''' <summary>
    ''' ASP.NET assigns these fields by matching each field name to a control ID in the markup. A
    ''' field renamed without its ID stays Nothing at run time.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkApprove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUnApprove As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintRV1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintRV2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterEmpVen As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterProj As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClear As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkBtnMarkBilled As System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkBtnMarkUnBilled As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents hdnTEOtherCustomLabels As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnELOtherCustomLabels As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField

#End Region

#Region "D   e   c   l   a   r   a   t   i   o   n   s"

    ''' <summary>
    ''' Starts at 0 until code assigns it.
    ''' </summary>
    Private fs_MaxRecords As Integer
    ''' <summary>
    ''' Each request gets a new page instance, so this table starts empty on every request and every
    ''' postback. Rows loaded in one request are not carried into the next.
    ''' </summary>
    Private f_DT As New DataTable
    Private fs_sortField As String = String.Empty
    ''' <summary>
    ''' Kept in the page's view state, so each user's page holds its own sort direction.
    ''' </summary>
    Private Property fb_Toggle As Boolean
        Get
            Return CBool(ViewState("fb_Toggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_Toggle") = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the strings beside them, these two start as Nothing, not String.Empty. Code that
    ''' reads them before they are set must allow for Nothing.
    ''' </summary>
    Private fs_tempdatefrom As String
    Private fs_tempdateto As String
    Private fs_SelectedListAll As String = String.Empty
    
#End Region
#Region "Declaration of variables for Total"
    ''' <summary>
    ''' As instance fields these start at zero on every request. Any total built in them covers only
    ''' the rows handled in the current request.
    ''' </summary>
    Private sumHrs As Double
    Private totHrs As Double
    Private totCostRate As Double
    Private totBillRate As Double
    Private totCHargeAmnt As Double
    Private totCostAmnt As Double
    Private totwud As Double
    Private totTEElAmount As Double
#End Region
    ''' <summary>
    ''' Resets to False on every request, so it does not remember a filter between postbacks.
    ''' </summary>
    Private blnFilter As Boolean = False
    ''' <summary>
    ''' Also reset to zero on every request, like the totals above.
    ''' </summary>
    Private TotHrsTE As Double
    Private TotUnitsEL As Double

    ''' <summary>
    ''' Only calls the base constructor. The control fields above are assigned after construction,
    ''' so none of them can be used here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class
