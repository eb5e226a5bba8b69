' Code-behind for a project details page that checks the session and Project Center permission on
' every request, then on the first request sets up date filters, hidden fields and project data.
' Page_Load runs the guards first and ends the response if either fails, so nothing after them
' runs for a rejected request. On a first load it writes wide default dates and then calls the
' settings loader, which overwrites them from the user's saved account filter. Session holds
' per-user values such as decimals and sort order, and ViewState carries row, page and filter
' values across postbacks.
Option Strict Off
Imports System.Data.OleDb
Imports Jayrock.Json
Imports System.DateTime
Imports System.Web.UI.WebControls
Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits BasePage

    Protected WithEvents Label122 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label121 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label120 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label47 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotAmtBilled As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents l2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents l0 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlGeneralTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblComparisonType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_cost As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblComparisonType_Cost As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl_SPENT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl_Remaining As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCompServiceAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblServiceSpentAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblServiceRemainingAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCompExpenseAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseSpentAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseRemainingAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCompTotalAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalSpentAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalRemainingAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_Hours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblComparisonType_Hours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblComparisonHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSpentHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRemainingHours As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkCumulateOverView As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddl_type As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdRefreshAmt As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnPrintbugeted As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Table1 As Global.System.Web.UI.WebControls.Table
    Protected WithEvents cht_ProfitAnalysis As Global.System.Web.UI.DataVisualization.Charting.Chart
    Protected WithEvents cht_BillabilityAnalysis As Global.System.Web.UI.DataVisualization.Charting.Chart
    Protected WithEvents Table2 As Global.System.Web.UI.WebControls.Table
    Protected WithEvents cht_EVGridProjects As Global.System.Web.UI.DataVisualization.Charting.Chart
    Protected WithEvents cht_Efficiency As Global.System.Web.UI.DataVisualization.Charting.Chart
    Protected WithEvents Table3 As Global.System.Web.UI.WebControls.Table
    Protected WithEvents cht_TimeLine As Global.System.Web.UI.DataVisualization.Charting.Chart
    Protected WithEvents pnlHistory As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents ifProjectHistory As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents memoTimeStamp As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkSaveMemo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Lnkcleartxtmemo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnGetClientSFSnEFSConfirm As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Receives the session's decimal-place count as a string on first load.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hiddenProPercentComp As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtClientAjax As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtpnl As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTemp As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnSetFocus As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrevContractAmtValue As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents otherfilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents advancedfilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_memo As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Holds the trimmed ProjectID query value from the first load.
    ''' </summary>
    Protected WithEvents hdnprojid As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMore As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtRulesPanelFlag As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ContractAmountValue As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateCulture As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAccordionNodeState As Global.System.Web.UI.WebControls.HiddenField

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A stored "ID" that differs from the current SessionID counts as an expired session;
        ' Response.End stops the request, so the rest of Page_Load never runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_ProjectCenter") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request, including postbacks, but only after both guards have passed.
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then
            ' Lowercases the culture's short date pattern and then shortens the year, so
            ' "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy"; ToLower also turns "MM" into "mm".
            currentDateCulture.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateCulture.Value = currentDateCulture.Value.Replace("yyyy", "yy")

            gp_FillDateRangeOptions(ddDateRange)
            ' These wide defaults only remain if the settings loader at the next steps fails
            ' before it writes its own dates.
            txtFromDate.Text = gf_ConvertDateToString("1", "1", "1970")
            txtToDate.Text = gf_ConvertDateToString("1", "1", "2099")
            txtDecPlaces.Value = CStr(Session("No_Decimals"))
            txtpnl.Style.Add("visibility", "hidden")
            txtTemp.Style.Add("visibility", "hidden")
            txtRulesPanelFlag.Style.Add("visibility", "hidden")
            txtpnl.Text = Request.Params("pnltoshow")
            ' ProjectID must be present in the request, since ToString on a missing parameter
            ' throws before any later check of that value.
            hdnprojid.Value = Request.Params("ProjectID").ToString().Trim()
            ' Resets the remembered sort order to ascending on every first load.
            Session("pfs_LastSortOrder") = "ASC"
            fp_ProcessControlData(True, True, Request.Params("ProjectID").ToString().Trim())
            ' Must run after the defaults above, because it replaces txtFromDate and txtToDate
            ' with the user's saved range.
            fp_GetProjectCenterSettings()
            fp_RefreshProjectTotals()
            fp_ControlAttributes()
            fp_GetProjectCustomLabel()
            If Request.Params("ProjectID") <> "" Then
                'Get the Row Index
                If Request.Params("pRowindex") <> "" Then
                    ' Integer.Parse throws on a non-numeric pRowindex; the parsed value is kept in
                    ' ViewState so it survives postbacks.
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    ' The selection index is optional and is parsed only when supplied, while
                    ' CurrentPageNo is stored as the raw string.
                    If Request.Params("RowIndexForSelection") IsNot Nothing Then
                        ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    End If
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If
                ' Projects without phases get the cumulative checkbox both disabled and hidden.
                If fp_HasPhases() = False Then
                    chkCumulativeData.Enabled = False
                    chkCumulativeData.Visible = False
                End If
            End If
            fp_OverviewComparionChart(False)
            Dim hasChildProjests As Boolean
            hasChildProjests = fp_GetchildProjects()
            ' The overview cumulate option shows only when fp_GetchildProjects reports child
            ' projects.
            chkCumulateOverView.Visible = hasChildProjests
        End If
    End Sub


    ''' <summary>
    ''' Loads per-user settings: the autocomplete flag once per session, and the saved account
    ''' filter once per ViewState, which then drives the date dropdown and the from/to textboxes.
    ''' The whole body sits in a Try whose Catch is empty, so any failure leaves the controls as
    ''' they were.
    ''' </summary>
    Private Sub fp_GetProjectCenterSettings()
        Try
            ' Looked up only when absent, so the first value read is reused for the rest of the
            ' session; the default "0" converts to False.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
            End If

            Dim dateRange() As String
            Dim strDate As Date
            Dim endDate As Date
            ' Once the Nothing test holds, the empty-string test always holds too, so only a
            ' missing entry triggers the lookup; the default is "This Year".
            If ViewState("LAST_ACCOUNT_FILTER") Is Nothing AndAlso String.IsNullOrEmpty(ViewState("LAST_ACCOUNT_FILTER")) Then
                ViewState("LAST_ACCOUNT_FILTER") = gf_GetSettings(Session("cnGlobal"), "LAST_ACCOUNT_FILTER", "This Year", True, Session("gs_UserID").ToUpper)
            End If
            ' Custom filters are stored as three pipe-separated parts, for example "Custom|A|B"
            ' splits into {"Custom","A","B"}: part 0 selects the dropdown item and parts 1 and 2
            ' go to the textboxes verbatim.
            If ViewState("LAST_ACCOUNT_FILTER").ToString.Contains("Custom") Then
                dateRange = ViewState("LAST_ACCOUNT_FILTER").ToString().Split("|"c)
                ' If no item has that value, IndexOf returns -1, which clears the selection.
                ddDateRange.SelectedIndex = ddDateRange.Items.IndexOf(ddDateRange.Items.FindByValue(dateRange(0)))
                txtFromDate.Text = dateRange(1)
                txtToDate.Text = dateRange(2)
            Else
                ' A stored value that matches no item leaves SelectedItem as Nothing, so the next
                ' line throws and the empty Catch keeps the previous dates.
                ddDateRange.SelectedIndex = ddDateRange.Items.IndexOf(ddDateRange.Items.FindByValue(ViewState("LAST_ACCOUNT_FILTER")))
                ' strDate and endDate are assigned nowhere else here, so the textboxes show
                ' whatever this call leaves in them.
                gp_selStaticDate(ddDateRange.SelectedItem.Text, strDate, endDate)
                ' With Option Strict Off the Date is converted to text implicitly, using the
                ' current culture's format.
                txtFromDate.Text = strDate
                txtToDate.Text = endDate
            End If


        Catch ex As Exception
        End Try
    End Sub

End Class
