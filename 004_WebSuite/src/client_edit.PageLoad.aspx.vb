' Code-behind for the client edit page. During Init it hands five "other" text boxes to a
' custom-fields helper, and Load then checks the session and client permission before building the
' page. On the first request it reads per-user settings, fills the date-range and fee schedule
' combos, and either loads the client named by the ClientID query string or starts a new one. On
' every request it runs the general and detail loaders and sets buttons by Session("ClientMode").
' That mode is copied into ViewState at the end so a renewed session can restore it.
Partial Public Class Client_Edit
    Inherits BasePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

#End Region

#Region "CustomFieldsCode"
    ''' <summary>
    ''' Runs before Page_Load, so the helper already holds its five text boxes, the "Client" module
    ''' ID and the postback state captured here when Load and the loaders run.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        gi_CustomCount = 5
        objCustomUIClient = New clsCustomFields()
        With objCustomUIClient
            .CustomTextBoxes = New TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5}
            .CustomModuleID = "Client"
            .IsPagePostBack = Page.IsPostBack
        End With

        InitializeComponent()
    End Sub
#End Region

    ''' <summary>
    '''This method will call the appropriate subs/functions to populate the page, they are
    '''divided in sections to make it easier to locate the desired sub/function.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored ID that differs from the current SessionID means the session was renewed. The
        ' mode saved into ViewState at the end of the previous request restores
        ' Session("ClientMode"), and the flag makes the client ID be re-read further down.
        If Session("ID") <> Session.SessionID Then
            Session("ClientMode") = ViewState("ClientOPMode")
            ViewState("ClientSessionRenew") = "True"
        End If


        gp_HandleSessionTimeout(ViewState)
        ' If the IDs still differ after gp_HandleSessionTimeout, the expiry message is written and
        ' Response.End stops the request, so none of the loading below runs.
        If (Session("ID") <> Session.SessionID) Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Without the client security flag the request ends the same way, showing the permission
        ' message instead.
        If (Session("MainSecurity_CLIENT") = False) Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Page.Title = Session("Client_CustomLabel")

        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Page)
        ' A renewed session in Edit mode takes the client ID back from the query string. The flag
        ' is reset so this happens only once per renewal.
        If ViewState("ClientSessionRenew") = "True" Then
            If ViewState("ClientOPMode") = "Edit" Then
                Session("cClientID") = Request.QueryString("ClientID")
            End If
            ViewState("ClientSessionRenew") = "False"
        End If
        If (Not Page.IsPostBack) Then
            fp_ImplementClientSecurity()
            Session("fs_ClieLastSortOrder") = "ASC"
            ' The pattern is lowercased and its four-digit year shortened, so "M/d/yyyy" becomes
            ' "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            gp_FillDateRangeOptions(ddDateRange)

            ' These wide defaults are overwritten by fp_GetClientSettings just below with the
            ' user's saved filter range.
            txtDateFrom.Text = "01/01/1970"
            txtDateTo.Text = "01/01/2099"

            fp_GetClientSettings()
            fp_PopulateCombos()

            If (Not CStr(Request.QueryString("ClientID")) = vbNullString) Then

                ' RowIndexForSelection is parsed whenever pRowindex is present. Integer.Parse
                ' throws if either value is not numeric.
                If (Not CStr(Request.Params("pRowindex")) = vbNullString) Then
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If

                gridClient_EitIndexChanged("")

                ' Without a ClientID the page starts a new client, clears the session client ID
                ' and disables the New link.
                hdnClientViewFocus.Value = 3
            Else
                fp_ClickNew()
                Session("cClientID") = ""
                lnkNew.Enabled = False
            End If

            fp_HideShowControls()
            fp_EnableDisableControls()

            Dim sAttachFiles As String
            ' Tooltips carry the attachment and task counts for the shown client ID. In Edit mode
            ' they are refreshed again below on every request.
            sAttachFiles = gf_GetLinkFilesCount(4, txtCliID.Text.Trim, 0)
            lnkAttachFiles.ToolTip = sAttachFiles
            Dim sViewTasks As String
            sViewTasks = gf_GetTodoListsCount(2, txtCliID.Text.Trim, 0)
            cmdViewTasks.ToolTip = sViewTasks
            lnkViewTasks.ToolTip = sViewTasks

            chkFilters.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FILTER_SWITCH_CLIENT", "0", True, Session("gs_UserID").ToString)

        End If

        Session("MainImageCover") = True

        fp_ClientGeneralLoad()
        fp_ClientDetailsLoad()

        ' Appending "" turns a missing mode into an empty string, so the comparison still works
        ' when no mode is set.
        If Session("ClientMode") & "" = "New" Then
            lnkUpdate.Enabled = False
            cmdContact.Enabled = False
            LnkContact.Enabled = False
        End If

        If Session("ClientMode") & "" = "Edit" Then
            Dim sAttachFiles As String
            Dim sViewTasks As String
            sViewTasks = gf_GetTodoListsCount(2, txtCliID.Text.Trim, 0)
            cmdViewTasks.ToolTip = sViewTasks
            lnkViewTasks.ToolTip = sViewTasks
            sAttachFiles = gf_GetLinkFilesCount(4, txtCliID.Text.Trim, 0)
            lnkAttachFiles.ToolTip = sAttachFiles
        End If
        ' Saved for the next request, where a renewed session reads it back at the top of
        ' Page_Load.
        ViewState("ClientOPMode") = Session("ClientMode")
    End Sub

    Private Sub fp_GetClientSettings()

        With Me
            ' The default for the max-records setting is the session's MaximumRecords value.
            .fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

            ' The user's saved sort field defaults to Client.ClientID and is stored with its ORDER
            ' BY prefix, ready to append to a query.
            Session("fs_ClieOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_GRID_SORTFLD", "Client.ClientID", True, Session("gs_UserID").ToUpper)
            chk_Status.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "0", True, Session("gs_UserID").ToUpper)

            ' Read from settings only once per session and then reused from Session.
            If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
                Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
            End If

            ' The last filter is fetched only when Session has none yet, with "This Year" as the
            ' default.
            If Session("LAST_FILTER_CLIENT_ACCOUNT") Is Nothing AndAlso String.IsNullOrEmpty(Session("LAST_FILTER_CLIENT_ACCOUNT")) Then
                Session("LAST_FILTER_CLIENT_ACCOUNT") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_FILTER_CLIENT_ACCOUNT", "This Year", True, Session("gs_UserID").ToUpper)
            End If
            ' A custom filter is stored as "Custom|from|to". Part 0 selects the dropdown item by
            ' text, and parts 1 and 2 fill the date boxes directly.
            If Session("LAST_FILTER_CLIENT_ACCOUNT").ToString.Contains("Custom") Then
                Dim arrDate() As String = Session("LAST_FILTER_CLIENT_ACCOUNT").ToString.Split("|")
                ddDateRange.SelectedIndex = ddDateRange.Items.IndexOf(ddDateRange.Items.FindByText(arrDate(0)))
                txtDateFrom.Text = arrDate(1)
                txtDateTo.Text = arrDate(2)
            Else
                ' A named range is selected by its text, and gp_selStaticDate turns that text into
                ' the start and end dates shown.
                ddDateRange.SelectedIndex = ddDateRange.Items.IndexOf(ddDateRange.Items.FindByText(Session("LAST_FILTER_CLIENT_ACCOUNT")))
                Dim StartDate As Date
                Dim EndDate As Date
                gp_selStaticDate(ddDateRange.SelectedItem.Text, StartDate, EndDate)
                txtDateFrom.Text = StartDate
                txtDateTo.Text = EndDate
            End If
        End With

    End Sub

    Private Sub fp_EnableDisableControls()
        ' When the ID box is disabled, all four task commands are enabled; otherwise all four are
        ' disabled.
        If txtCliID.Enabled = False Then 'special case. Case 2425
            cmdTasks.Enabled = True
            lnkTasks.Enabled = True
            cmdViewTasks.Enabled = True
            lnkViewTasks.Enabled = True
        Else
            cmdTasks.Enabled = False
            lnkTasks.Enabled = False
            cmdViewTasks.Enabled = False
            lnkViewTasks.Enabled = False
        End If
    End Sub

    Private Sub fp_PopulateCombos()

        Try
            Dim lsSql As String = String.Empty

            ' SQL Server joins text with + and coalesce. The other branch joins with & instead.
            ' Either way FSID "A1" with FSName "Std" gives "A1 |. Std".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT FSID, FSID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                lsSql = "SELECT FSID, FSID & "" |. ""  & FSName   as myText "
            End If

            lsSql = lsSql & " FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"

            Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSql, 0, 10, Session("MaximumRecords"), True)
            ' A blank first row lets the combo show no fee schedule selected.
            Dim drFS As DataRow = dt.NewRow
            drFS(0) = ""
            dt.Rows.InsertAt(drFS, 0)

            cmbsFS.DataSource = dt
            cmbsFS.DataBind()

        Catch ex As Exception
            ' Errors go to the handler. Each combo has its own Try, so a failure here does not
            ' stop the expense combo from loading.
            gp_ExceptionHandler(ex, False, "")
        End Try

        ' Same pattern for expense fee schedules: the provider-specific text column, active rows
        ' only, and a blank first entry.
        Try
            Dim lsSql As String = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                lsSql = "SELECT FSExpID, FSExpID & "" |. ""  & FSName   as myText "
            End If

            lsSql = lsSql & " FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"

            Dim dt As DataTable = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSql, 0, 10, Session("MaximumRecords"), True)
            Dim drFS As DataRow = dt.NewRow
            drFS(0) = ""
            dt.Rows.InsertAt(drFS, 0)

            cmbFSExp.DataSource = dt
            cmbFSExp.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

End Class
