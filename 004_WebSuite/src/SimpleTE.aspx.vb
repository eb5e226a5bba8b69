' Runs a timesheet entry page. Page_Load first stops any request whose session no longer matches
' or whose user lacks time-card rights. It then picks a data-table helper for the configured
' database provider. On a first visit, or when the session is flagged as expired, it reads
' settings, clears cached lookup tables, builds a five-row working table, applies labels and
' security, and chooses the cell to focus. On every request it restores the working table and uses
' CSS classes to show or hide the project ID/name columns and the weekend columns.
' fp_SetCustomLabels fills the column headers and view-by captions from session custom labels
' before the grid is first bound.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI.Page
Imports System.Web.Configuration

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " WebForm Designer Generated Code "

    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents txtPeriodDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents Calendar1 As System.Web.UI.WebControls.Calendar
    Protected WithEvents lblMoreFilters As System.Web.UI.WebControls.Label
    Protected WithEvents ddApplyFilters As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridTESimple As System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' Both of these are declared as Image controls, so code here can use only Image members on
    ''' them.
    ''' </summary>
    Protected WithEvents lstProject As System.Web.UI.WebControls.Image
    Protected WithEvents lstActivity As System.Web.UI.WebControls.Image
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOT As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblBHrs As System.Web.UI.WebControls.Label
    Protected WithEvents txtBHrs As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Receives the decimal-place count from session on every load (see Page_Load), which puts that
    ''' count in the rendered page.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenF1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtHiddenIsDirty As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlSummary As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSummary As System.Web.UI.WebControls.Label
    Protected WithEvents pnlTotal As System.Web.UI.WebControls.Panel
    Protected WithEvents imgCloseShowTotalPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblBillablePercentage As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotHrs As System.Web.UI.WebControls.Label
    Protected WithEvents CallFromFrmList As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnSTCOPtionalPanelSecurity As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Set on first load to the culture's short date pattern, lowercased and with a two-digit year,
    ''' as traced in Page_Load.
    ''' </summary>
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField

#End Region

    ''' <summary>
    ''' Each request passes through the session and permission checks. Only a first load or an
    ''' expired session runs the long setup branch; any other postback just reloads the working
    ''' table from view state. Column visibility is then reapplied on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim tempI As Integer = 0
        Dim tempY As String = ""
        Dim tempYear As String
        Dim tempMonth As String = ""
        Dim tempPrd As String = ""
        Dim bAddACtivityCode As Boolean = False

        gp_HandleSessionTimeout(ViewState)

        ' The session's stored ID must equal the live session ID. A missing value compares as an
        ' empty string, so it fails too. Response.End stops the request, so nothing below runs.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' An unset flag converts to False, so a missing value blocks the page just as an explicit
        ' False does.
        If Session("MainSecurity_TC") = False OrElse Session("Module_AllowToUse_STC_Only") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The provider is compared upper-cased, so "jet" or "Jet" selects Access. Every other
        ' value selects SQL.
        If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session.Item("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session.Item("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        Session.Item("IS_FRMST_LOADED") = True
        Session.Item("ViewBy") = Session.Item("gs_Employee_CusLabels_0")
        txtDecPlaces.Value = Session.Item("No_Decimals")
        gp_AddGlobalClientVar(Page)

        ' Uses Or, so both sides are evaluated. SessionExpired is compared as the string "True",
        ' and a missing value never matches it.
        If Page.IsPostBack = False Or (Session("SessionExpired") = "True") Then

            ' These are per-user settings with defaults "1" and "10". CBool accepts numeric
            ' strings, so "1" becomes True and "0" becomes False.
            Session.Item("AUTOFILL_SIMPLE_TC") = CBool(gf_GetSettings(Session.Item("cnGlobal"), "AUTOFILL_SIMPLE_TC", "1", True, Session.Item("gs_UserID").ToUpper()))
            Session.Item("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session.Item("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session.Item("gs_UserID").ToUpper())
            ' Kept in view state rather than session, so this value stays tied to this page
            ' instance across its postbacks.
            ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session.Item("cnGlobal"), "GENERAL_CMPT", "0", False, ""))

            ViewState("RefreshCallCounter") = 0
            ' Clearing these lookup caches and the last-AJAX markers means nothing cached by an
            ' earlier visit is reused on this one.
            Session("TcSTEmployeeTableAJAX") = Nothing
            Session("TcSTEmpVenTableAJAX") = Nothing
            Session("TcSTProjectTableAJAX") = Nothing
            Session("TcSTProjectNameTableAJAX") = Nothing
            Session("TcSTActivityTableAJAX") = Nothing
            Session("TCST_ProjMngr") = Nothing


            Context.Session("LastAjaxSenderID") = Nothing
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxActivityID") = Nothing

            DefineDataTable()
            ' The same table object is stored here, so the five blank rows added next belong to
            ' the stored table.
            ViewState.Add("CurrentTable", f_dtNew)

            'setup dtNew with 5 blank rows
            For iCounter As Integer = 0 To 4
                Dim drCurrentRow As DataRow
                drCurrentRow = f_dtNew.NewRow
                f_dtNew.Rows.Add(drCurrentRow)
            Next

            fp_SetCustomLabels()
            ' Replaces the literal word "Project" in the checkbox caption with the custom project
            ' label, e.g. "Match by Project name" becomes "Match by Job name".
            chkMatchByName.Text = chkMatchByName.Text.Replace("Project", Session.Item("gs_Project_CusLabels_0"))

            ' Security must be fetched before it is applied, so these two calls keep this order.
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_SetTimeCardUserSecurity()

            ' Compares against the string "False". An unset flag matches neither "True" nor
            ' "False", so the grid is not bound, the date is not defaulted and last-user info is
            ' not loaded.
            If Session("SessionExpired") = "False" Then
                fp_bindGrid(f_dtNew)
            End If
            gp_FillTimeExpenseMoreFiltersOptions(ddApplyFilters, "TE")

            ' Defaults the period to today only when the box is empty, so an existing value is
            ' kept.
            If Session("SessionExpired") = "False" AndAlso txtPeriodDate.Text = String.Empty Then
                txtPeriodDate.Text = Date.Now.ToShortDateString
            End If
            Session("ReturnURL") = "TimeExpense/SimpleTE.aspx"

            fp_GetOtherSettings()
            fp_ControlAttributes()

            ''Filtering on the basis of UDNUR
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Session.Item("gs_EmpFilter") = " AND (" & "(TimeEntry.EmployeeID='" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') OR (" & "TimeEntry.EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "'))" & " )"
                Else
                    Session.Item("gs_EmpFilter") = " AND (TimeEntry.EmployeeID='" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session.Item("gs_EmpFilter") = ""
            End If

            Dim bFiltersCheck As Boolean = False
            bFiltersCheck = chkFilters.Checked

            Session.Item("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(Session.Item("cnGlobal"), "FRMTIMECARD_IGNORE_OT", "0", False, ""))


            ' Clears the current and last project, employee and activity IDs and sets the refill
            ' flag, so the first AJAX round starts with no remembered selection.
            Session.Item("TCST_CurrentProjectID") = ""
            Session.Item("TCST_CurrentEmployeeID") = ""
            Session.Item("TCST_CurrentActivityID") = ""

            If Session("SessionExpired") = "False" Then
                fp_GetLastUserInfo()
            End If

            fp_FillSessionsForAjax()

            Session.Item("TCST_ReFillDDs") = True
            Session.Item("TCST_LastProjectID") = ""
            Session.Item("TCST_LastEmployeeID") = ""
            Session.Item("TCST_LastActivityID") = ""
            Session.Item("PreviousTEIDCol") = 0
            Session.Item("PreviousRow") = 0


            ' From here to the end of the procedure, runtime errors are not passed over. With an
            ' empty grid there is no last row to look up, so no focus is set.
            On Error GoTo 0

            ' When the employee/project box has text, fp_Refresh(False) builds the grid. Otherwise
            ' the dates are filled into the blank rows and the grid is rebound.
            If Session("SessionExpired") = "False" Then
                If txtEmpProj.Text <> "" Then
                    fp_Refresh(False)
                Else
                    fp_FloodDateInGrid()
                    gridTESimple.DataBind()
                End If

            End If
            ' OrElse stops before Rows(Count - 1) when the grid is empty. The inner And evaluates
            ' both tests. Trace: the last row holds project ID "P1", the box has text, and
            ' match-by-name is off, so focus goes to the first data row's project ID box (ctl02
            ' follows the header's ctl01). If the box is empty and the row has an ID, control
            ' reaches the final Else and no focus is set.
            If gridTESimple.Rows.Count = 0 OrElse (CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).Text = "" And txtEmpProj.Text = "") Then
                Session.Item("gs_STFocusID") = ""
            ElseIf txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked = False Then
                Session.Item("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            ElseIf txtEmpProj.Text <> "" Then
                Session.Item("gs_STFocusID") = "gridTESimple_ctl02_txtProjectName"
            Else
                Session.Item("gs_STFocusID") = ""
            End If

            ' The defaults are "-1" and "0", so unless settings say otherwise the memo-on-invoice
            ' box starts checked and memo-on-journal starts unchecked.
            chkMemoOnInvoice.Checked = CBool(gf_GetSettings(Session.Item("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, ""))
            chkMemoOnJournal.Checked = CBool(gf_GetSettings(Session.Item("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, ""))

            gp_MessageAlert(3, Page, False)

            ' Each first load replaces the session's key with a fresh GUID, while this page's view
            ' state keeps the one it was issued.
            Session.Item("SessionEditKey") = Guid.NewGuid.ToString()
            ViewState.Add("SessionEditKey", Session.Item("SessionEditKey"))

            ' Example: en-US "M/d/yyyy" is lowercased to "m/d/yyyy" and then shortened to
            ' "m/d/yy". Lowercasing also turns month "MM" into "mm".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

        Else
            ' On postbacks the working table comes back from view state instead of being rebuilt.
            f_dtNew = ViewState.Item("CurrentTable")
        End If

        Dim tempFilterValue As String
        'First get the value of FRMTIMECARD_EVALTEBILLABLEHRSONLY from GeneralSettings
        tempFilterValue = gf_GetSettings(Session.Item("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        If tempFilterValue = "" Then
            tempFilterValue = "0"
        End If

        fb_EvaluateTEBillableOnly = CBool(tempFilterValue)

        ' Both columns are always rendered and only one is hidden by CSS. Because this runs on
        ' every request, the visible column follows the checkbox after each postback.
        If chkMatchByName.Checked = True Then

            gridTESimple.Columns.Item(0).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(0).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(0).FooterStyle.CssClass = "BQGridCellDisplayNone"

            gridTESimple.Columns.Item(1).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns.Item(1).ItemStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns.Item(1).FooterStyle.CssClass = "BQGridSimpleCell"
        Else
            gridTESimple.Columns.Item(0).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns.Item(0).ItemStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns.Item(0).FooterStyle.CssClass = "BQGridSimpleCell"


            gridTESimple.Columns.Item(1).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(1).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(1).FooterStyle.CssClass = "BQGridCellDisplayNone"

        End If

        ' The weekend column indexes are read from view state, so they must already be stored
        ' there. If weekends are off globally, the checkbox and both columns are hidden. If
        ' weekends are on but the box is unchecked, the columns are hidden. If it is checked, they
        ' are shown centered.
        If Session("GlobalShowWeekends") = False Then
            chkShowWeekends.Visible = False

            gridTESimple.Columns.Item(ViewState("tempSaturday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(ViewState("tempSaturday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(ViewState("tempSaturday")).FooterStyle.CssClass = "BQGridCellDisplayNone"

            gridTESimple.Columns.Item(ViewState("tempSunday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(ViewState("tempSunday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns.Item(ViewState("tempSunday")).FooterStyle.CssClass = "BQGridCellDisplayNone"
        Else
            chkShowWeekends.Visible = True
            If chkShowWeekends.Checked = False Then
                gridTESimple.Columns.Item(ViewState("tempSaturday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns.Item(ViewState("tempSaturday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns.Item(ViewState("tempSaturday")).FooterStyle.CssClass = "BQGridCellDisplayNone"

                gridTESimple.Columns.Item(ViewState("tempSunday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns.Item(ViewState("tempSunday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns.Item(ViewState("tempSunday")).FooterStyle.CssClass = "BQGridCellDisplayNone"
            Else
                gridTESimple.Columns.Item(ViewState("tempSaturday")).ItemStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns.Item(ViewState("tempSaturday")).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns.Item(ViewState("tempSaturday")).FooterStyle.CssClass = "BQGridSimpleCellCenter"

                gridTESimple.Columns.Item(ViewState("tempSunday")).ItemStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns.Item(ViewState("tempSunday")).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns.Item(ViewState("tempSunday")).FooterStyle.CssClass = "BQGridSimpleCellCenter"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Header text embeds &lt;BR&gt;&lt;BR&gt; markup. For example, a project label "Job" gives
    ''' "Job ID &lt;BR&gt;&lt;BR&gt;". cmbViewBy must already have at least two items.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        'TCST_PROJECT
        gridTESimple.Columns(0).HeaderText = Session.Item("gs_Project_CusLabels_0") & " ID" & " <BR><BR>"
        gridTESimple.Columns(1).HeaderText = Session.Item("gs_Project_CusLabels_0") & " Name" & " <BR><BR>"

        'ACTIVITY
        gridTESimple.Columns(2).HeaderText = Session.Item("Activity_CustomLabel") & " ID" & " <BR><BR>"

        'Description
        gridTESimple.Columns(3).HeaderText = "Description <BR><BR>"

        cmbViewBy.Items(0).Text = Session.Item("gs_Employee_CusLabels_0")
        cmbViewBy.Items(1).Text = Session.Item("VNDRCustonLabel")

        Dim tempCustomLabel As String = String.Empty
        ' A time-entry caption for B-Hrs overrides the label and is stored in session only when
        ' non-empty. Otherwise the label keeps its markup text and the session value is left
        ' unchanged.
        tempCustomLabel = gf_GetSingleCustomLabelSetting("Time Entry", "B-Hrs", "cFieldCaption", "")
        If tempCustomLabel <> "" Then
            lblBHrs.Text = tempCustomLabel
            Session.Item("B-Hrs") = tempCustomLabel
        End If

    End Sub

End Class
