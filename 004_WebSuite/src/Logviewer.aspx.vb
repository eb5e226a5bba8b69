' Serves an ASP.NET page that lists audit entries read from monthly text log files, filters them
' by user, module or action and by a date period, and binds the result to a paged, sortable
' DataGrid. Page_Load checks the session and permission flags and rebuilds the empty LogTable
' schema on every request. On first load it restores the user's saved filter settings before the
' first fill. Every fill goes through fp_PopulateGrid, which calls lp_ReadFromFile; that method
' picks the files for the period, splits each line into fields and passes each one through
' lp_AddToLogView (date filter) to lp_addToDataTable (row build). The page number lives in
' Session, the sort direction in ViewState, and HiddenField1 flags a filter change so the grid
' returns to page 0.
Imports System.IO
Imports System.Globalization
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic

Public Class Logviewer
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Rebuilt empty by fp_MakeLogDataTables on each request and refilled by lp_ReadFromFile, so
    ''' nothing in it survives a postback; fp_PopulateGrid binds its default view.
    ''' </summary>
    Dim LogTable As New DataTable
    ''' <summary>
    ''' Set together with weekdayEnd by lp_weekSettings; the Week filter in lp_AddToLogView reads
    ''' both.
    ''' </summary>
    Dim weekdayStart As Date
    ''' <summary>
    ''' Last moment of the week: weekdayStart plus seven days minus one second, so entries timed
    ''' late on the final day still fall inside.
    ''' </summary>
    Dim weekdayEnd As Date
    ''' <summary>
    ''' Read from the MAX_RECORDS setting on first load only; as a page field it holds zero on later
    ''' postbacks.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Not kept across requests, so each postback sorts by DateTime again unless a sort click sets
    ''' it; only the direction in toggle persists.
    ''' </summary>
    Dim sortfield As String = "DateTime"    'default
    ''' <summary>
    ''' Kept in ViewState, so each user and page has its own, and each sort click flips it. It
    ''' starts False, so until the first click DateTime sorts DESC (newest first); the first click
    ''' gives ASC.
    ''' </summary>
    Private Property toggle As Boolean
        Get
            Return CBool(ViewState("toggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("toggle") = value
        End Set
    End Property

    'Required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Hides the grid column of the dimension being filtered, since every shown row would repeat
    ''' the chosen value: index 1 (user) hides column 2, index 2 (module) hides column 3, index 3
    ''' (action) hides column 4, and index 0 shows all three. The Case strings match the integer
    ''' index through conversion.
    ''' </summary>
    Private Sub fp_ToggleLabels()
        Select Case cmbViewBy.SelectedIndex
            Case "0"
                lblAction.Text = ""
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(3).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "1"
                lblAction.Text = "User"
                gridLogviewer.Columns(2).Visible = False
                gridLogviewer.Columns(3).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "2"
                lblAction.Text = "Module"
                gridLogviewer.Columns(3).Visible = False
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "3"
                lblAction.Text = "Action"
                gridLogviewer.Columns(4).Visible = False
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(3).Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Central refresh: picks the page, reloads LogTable from the log files, sets the warning and
    ''' print link from the row count, applies the sort and binds. PageNumber -1 means no explicit
    ''' page, so the page is taken from HiddenField1 and Session as below.
    ''' </summary>
    Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = -1, Optional ByVal NotAllRows As Boolean = False, Optional ByVal selectedUser As String = "")

        Dim ds As New DataSet
        Dim dv As DataView
        Dim rowNum As Integer
        Dim isValidData As Boolean

        Try

            ' Example: after a period change HiddenField1 is "True", so the grid resets to page 0,
            ' clears the selection and stores 0 in Session; a later refresh with the flag back at
            ' "False" restores that stored page.
            If PageNumber = -1 Then          'loop connection coming from asshigned filter - zero page
                If HiddenField1.Value = "True" Then
                    gridLogviewer.CurrentPageIndex = 0: gridLogviewer.SelectedIndex = -1
                    HiddenField1.Value = "False"
                    Session("logViewer_PageNumber") = 0
                Else                                                         'regular connection from clicking by user
                    gridLogviewer.CurrentPageIndex = CInt(Session("logViewer_PageNumber"))
                End If
            Else                                                                         'regular connection from clicking on page link
                gridLogviewer.CurrentPageIndex = PageNumber
            End If

            'also job of ddAssignedFS_changed
            gridLogviewer.PageSize = ddRows.SelectedValue

            ' Fills LogTable; on a missing file or empty content it returns with the table empty,
            ' which the count check below turns into the warning.
            lp_ReadFromFile()

            If LogTable.Rows.Count > 0 Then
                rowNum = LogTable.Rows.Count
            Else
                rowNum = 0
            End If

            ' Security is applied only when rows exist; with no read right fp_ImplementSecurity
            ' ends the response here.
            If rowNum > 0 Then
                lnkPrint.Enabled = True
                fp_ImplementSecurity()
                gridLogviewer.Visible = True
                lblWarning.Style.Add("display", "none")
                lblWarning.Text = ""
            Else
                gridLogviewer.Visible = False
                lnkPrint.Enabled = False
                lblWarning.Style.Add("display", "block")
                lblWarning.Text = "No log records were found in your compnay file."
                Exit Sub
            End If

            ' The DateTime column is typed DateTime in LogTable, so a DateTime sort is
            ' chronological rather than textual.
            dv = LogTable.DefaultView

            If sortfield <> "" Then
                If toggle = True Then
                    dv.Sort = sortfield & " ASC"
                Else
                    dv.Sort = sortfield & " DESC"
                End If
            End If
            gridLogviewer.DataSource = dv
            gridLogviewer.DataBind()

        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills cmbAction with the choices for the current view mode and then refreshes the grid from
    ''' page 0. Mode 0 hides the list, 1 lists user IDs from the database, 2 lists module names
    ''' shown with the session's custom labels, and 3 lists fixed action names. Exceptions outside
    ''' the user query are swallowed without a message.
    ''' </summary>
    Private Sub fp_FillList()
        Try
            ' Stores the selected ListItem object itself, not its index or text.
            Session("ViewBy") = cmbViewBy.SelectedItem 'stores last choise for the purpose of returning back to lv from invoice review screen

            ' 08.27.09
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    cmbAction.Visible = False
                Case 1
                    Dim dbCommand As OleDbDataAdapter
                    Dim dt As New DataTable
                    cmbAction.Visible = True

                    Try
                        Dim sqlstr As String = "SELECT EmployeeID FROM WebUsers ORDER BY EmployeeID;"
                        ' Uses the shared OleDbConnection kept in Session("cnGlobal"); Fill opens
                        ' it if closed and returns it to that state.
                        dbCommand = New OleDbDataAdapter(sqlstr, CType(Session("cnGlobal"), OleDbConnection))
                        cmbAction.DataSource = Nothing
                        cmbAction.DataTextField = Nothing
                        If Not dt Is Nothing Then
                            dt.Rows.Clear()
                        End If
                        dbCommand.Fill(dt)

                        ' Appended after Fill, so SUPERVISOR comes after the sorted IDs; the user
                        ' filter in lp_ReadFromFile compares field 1 of each log line with this
                        ' text.
                        Dim dr As DataRow 'adds DBA to the list of users for LV and Acct Review purposes
                        dr = dt.NewRow
                        dr("EmployeeID") = "SUPERVISOR"

                        dt.Rows.Add(dr)

                        cmbAction.DataSource = dt
                        cmbAction.DataTextField = "EmployeeID"
                        cmbAction.DataBind()
                    Catch ex As Exception
                        gp_ExceptionHandler(ex, True, "")
                    End Try

                Case 2
                    Dim alist As New ArrayList
                    cmbAction.Visible = True

                    alist.Clear()
                    cmbAction.DataSource = Nothing
                    cmbAction.DataTextField = Nothing
                    ' Label entries here are turned back into stored module names by
                    ' lf_getCustomName; an entry it does not map is compared against the log as
                    ' its own text.
                    alist.Add(Session("gs_Employee_CusLabels_0"))
                    alist.Add(Session("VNDRCustonLabel"))
                    alist.Add(Session("Client_CustomLabel"))
                    alist.Add(Session("gs_Project_CusLabels_0"))
                    alist.Add(Session("TECustomLabel"))
                    alist.Add(Session("ELCustomLabel"))
                    alist.Add(Session("Budget_CustomLabel"))
                    alist.Add(Session("Estimate_CustomLabel"))
                    alist.Add(Session("Activity_CustomLabel"))
                    alist.Add(Session("EC_CustomLabel"))
                    alist.Add(Session("CompanyCustomLabel"))
                    alist.Add(Session("ClientCon_CustomLabel"))

                    alist.Add("Invoice Review")
                    alist.Add("Billing Review")
                    alist.Add("Payment")
                    alist.Add("Manual Invoice")
                    alist.Add("Expense Fee Schedule")
                    alist.Add("Service Fee Schedule")
                    alist.Add("Billing Schedule")
                    alist.Add("Currency Manager")
                    alist.Add("Terms")
                    alist.Add("Settings")
                    ' Group entries are recognised in lf_getCustomName by the " Group" suffix and
                    ' the label they contain.
                    alist.Add(Session("Client_CustomLabel") & " Group")
                    alist.Add(Session("gs_Employee_CusLabels_0") & " Group")
                    alist.Add(Session("gs_Project_CusLabels_0") & " Group")
                    alist.Add(Session("Activity_CustomLabel") & " Group")
                    alist.Add(Session("VNDRCustonLabel") & " Group")
                    alist.Add(Session("EC_CustomLabel") & " Group")
                    alist.Add("Security")
                    alist.Add("Credit Memo")
                    alist.Add("Retainer History")
                    alist.Add(Session("gs_Project_CusLabels_0") & " Control")
                    alist.Add(Session("gs_Project_CusLabels_0") & " Notes")
                    alist.Add(Session("VNDRCustonLabel") & " Bills")
                    alist.Add("Chart of Accounts")
                    alist.Add(Session("PurchaseOrder_CustomLabel"))
                    alist.Add("Received Items")
                    alist.Add("Report List")
                    alist.Add("Report Permissions")
                    alist.Add("Attachments")
                    alist.Add("Memorized Invoices")
                    alist.Add("PTO")
                    alist.Add("Notes Category List")
                    alist.Add("Allocate Hours and Units")
                    alist.Add("To-Do Tasks")
                    alist.Add("Custom List")
                    alist.Add("Workflow")
                    alist.Add("Login")
                    alist.Add(Session("gs_Project_CusLabels_0") & "center")

                    cmbAction.DataSource = alist
                    ' Sorting after assigning DataSource still takes effect, because DataBind
                    ' reads the same ArrayList instance when it runs.
                    alist.Sort()
                    cmbAction.DataBind()

                Case 3
                    Dim alist As New ArrayList
                    cmbAction.Visible = True
                    cmbAction.DataSource = Nothing
                    cmbAction.DataTextField = Nothing

                    ' These texts are matched exactly against field 3 of each log line by the
                    ' action filter.
                    alist.Add("New")
                    alist.Add("Modify")
                    alist.Add("Delete")
                    alist.Add("Bill")
                    alist.Add("Reverse")
                    alist.Add("Started")
                    alist.Add("Stopped")
                    alist.Add("Voided")
                    cmbAction.DataSource = alist
                    cmbAction.DataBind()

            End Select
            ' Flags a filter change so fp_PopulateGrid starts at page 0 instead of the page saved
            ' in Session.
            HiddenField1.Value = "True"
            fp_PopulateGrid()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the flags that fp_SetLogViewerSecurity stored in Session; with security off it
    ''' changes nothing. No read right writes the permission message and stops the request; no print
    ''' right disables the print link and removes the onclick that Page_Load added.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        If Session("gb_SecurityOn") = False Then Exit Sub '-- No Security
        If Session("giLV_AllowRead") = False Then
            ' -- No view permission
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giLV_AllowDelete") = False Then
        End If
        If Session("giLV_AllowPrint") = False Then
            lnkPrint.Enabled = False
            lnkPrint.Attributes.Remove("onclick")
        End If
    End Sub

    Private Sub fp_SetControlSizes()
        cmbViewBy.Style.Add("width", "120px")
        cmbAction.Style.Add("width", "185px")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> (Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        '01.06.07
        If Session("MainSecurity_LOGVIEWER") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request before any event handler, because LogTable starts empty each time
        ' and the handlers that fill it need its columns.
        fp_MakeLogDataTables()      'make appropriate DataTables

        If Not Page.IsPostBack Then
            ' First-load order matters: the security flags are stored before fp_ImplementSecurity
            ' reads them, and the date boxes get today before fp_getLastSettings may overwrite
            ' them with saved values.
            gp_FillNumofGridRowsDropdown(ddRows)                    'fp_FillNumofRows
            lnkPrint.Attributes.Add("onclick", "javascript:ff_PrintLog('divPrint');")
            fp_SetLogViewerSecurity()
            fp_ImplementSecurity()
            txtLogFrom.Text = Today
            txtLogTo.Text = Today
            ' May call fp_FillList, which already fills the grid once; the call below fills it
            ' again with the same settings.
            fp_getLastSettings()
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, "")
            ' Stored as the string "0"; fp_PopulateGrid converts it with CInt.
            Session("logViewer_PageNumber") = "0"
            HiddenField1.Value = "False"

            ' Passes the culture's short date pattern to the page in lower case with a two-digit
            ' year, e.g. "M/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            fp_PopulateGrid()
        End If
        ' In view mode 0 cmbAction is hidden, so the period and date controls move left into its
        ' space; otherwise they sit to its right.
        If cmbViewBy.SelectedIndex = 0 Then
            Label1.Style.Add("left", "125px")
            cmbPeriod.Style.Add("left", "125px")

            pnlFrom.Style.Add("left", "220px")
            pnlTo.Style.Add("left", "334px")
        Else

            Label1.Style.Add("left", "405px")
            cmbPeriod.Style.Add("left", "405px")

            pnlFrom.Style.Add("left", "500px")
            pnlTo.Style.Add("left", "614px")

        End If
    End Sub


    ''' <summary>
    ''' Called from Page_PreRender on every request, so the client handlers are present on each
    ''' render. Each filter control passes the id of HiddenField1 to the client function
    ''' checkStatus.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/log_viewer.htm',false)")
        lnkRefresh.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbAction.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbViewBy.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbPeriod.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        ddRows.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
    End Sub

    ''' <summary>
    ''' Turns the group security string for item 35 into read, delete and print flags in Session.
    ''' All three start as allowed and are cleared only when security is on and the matching digit
    ''' is 0.
    ''' </summary>
    Private Sub fp_SetLogViewerSecurity()
        Dim y As Short 'Holds Array Size
        Dim aintSecurity(3) As Byte
        Dim strSecurity As String
        Dim ctr As Short 'used in FOR loops
        Session("giLV_AllowRead") = True
        Session("giLV_AllowDelete") = True
        Session("giLV_AllowPrint") = True

        For ctr = 0 To 3
            aintSecurity(ctr) = CByte("1")
        Next ctr

        'Get Group Security Settings
        strSecurity = gf_GetSecuritySettings(35, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' Replace works on non-overlapping matches, so one pass turns "|||" into "|1||" and
        ' repeating it fills the remaining gaps. Example: "0|||" becomes "0|1||" and then
        ' "0|1|1|", so empty slots read as 1, allowed.
        strSecurity = strSecurity.Replace("||", "|1|")
        strSecurity = strSecurity.Replace("||", "|1|")
        strSecurity = strSecurity.Replace("||", "|1|")
        y = 0
        ' Reads every second character, assuming one-character values between single separators:
        ' "0|1|1|" gives positions 0, 2 and 4, i.e. read 0, delete 1, print 1. Past the fourth
        ' value the array index fails and the error is swallowed, as is a non-digit, leaving that
        ' slot at 1.
        For ctr = 0 To (Len(Trim(strSecurity)) - 1) Step 2
            Try
                aintSecurity(y) = strSecurity.Substring(ctr, 1)
            Catch ex As Exception
            End Try
            y = y + 1
        Next ctr

        'Implement the Group Settings
        If Session("gb_SecurityOn") = True Then

            If aintSecurity(0) = 0 Then
                Session("giLV_AllowRead") = False
            End If
            If aintSecurity(1) = 0 Then
                Session("giLV_AllowDelete") = False
            End If
            If aintSecurity(2) = 0 Then
                Session("giLV_AllowPrint") = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the user's last filter choices from the LOGVIEWER_DisplaySettings setting, read in
    ''' the comma-separated order fp_SaveSetings writes: view index, list index, period index, From
    ''' date, To date, row count.
    ''' </summary>
    Private Sub fp_getLastSettings()
        Dim saPrevValues() As String
        Dim sUserID, s_frame As String
        Dim p_DateFrom, p_DateTo As Date

        Try
            sUserID = UCase(Session("gs_UserID"))

            'returns  1) ViewBy, 2) the ViewBy field value (SUPERVISOR, all users (other then supervisor), Module etc), 3) Month/Day/Week/All 4)From 5) To 6) ddAsignedFS.selected
            s_frame = 0 'started session values "0,0,Month,7/1/06,7/31/06,10"
            s_frame = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "LOGVIEWER_DisplaySettings", s_frame, True, sUserID)
            saPrevValues = Split(s_frame, ",")


            If UBound(saPrevValues) > 2 Then
                cmbViewBy.SelectedIndex = saPrevValues(0)
                cmbAction.SelectedIndex = saPrevValues(1)
                cmbPeriod.SelectedIndex = saPrevValues(2) 'Month/Day/Week

                p_DateFrom = CDate(saPrevValues(3))
                p_DateTo = CDate(saPrevValues(4))
                ddRows.SelectedValue = saPrevValues(5)
                txtLogFrom.Text = p_DateFrom
                txtLogTo.Text = p_DateTo

                ' Called after cmbViewBy is set, since both read its index; fp_FillList also
                ' rebinds cmbAction and refreshes the grid.
                fp_ToggleLabels()
                fp_FillList()
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current filters in the six-field order fp_getLastSettings reads, e.g.
    ''' "2,5,1,&lt;from&gt;,&lt;to&gt;,25" for module view, the sixth list entry, the second period
    ''' and 25 rows. A date box that CDate cannot parse throws and nothing is written.
    ''' </summary>
    Private Sub fp_SaveSetings()
        Dim lsSettingValue As String
        Dim sUserID As String

        Try
            sUserID = (Session("gs_UserID")).ToUpper()

            lsSettingValue = ""
            lsSettingValue = cmbViewBy.SelectedIndex
            lsSettingValue = lsSettingValue & "," & cmbAction.SelectedIndex
            lsSettingValue = lsSettingValue & "," & cmbPeriod.SelectedIndex
            lsSettingValue = lsSettingValue & "," & gf_ConvertDateToString(CDate(txtLogFrom.Text).Day, CDate(txtLogFrom.Text).Month, CDate(txtLogFrom.Text).Year)
            lsSettingValue = lsSettingValue & "," & gf_ConvertDateToString(CDate(txtLogTo.Text).Day, CDate(txtLogTo.Text).Month, CDate(txtLogTo.Text).Year)
            lsSettingValue = lsSettingValue & "," & ddRows.SelectedValue
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LOGVIEWER_DisplaySettings", lsSettingValue, True, sUserID)

        Catch ex As Exception
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the monthly log files for the chosen period, joins their text, splits it into lines
    ''' and fields, and hands lines matching the view filter to lp_AddToLogView. Any error ends the
    ''' read silently, keeping whatever rows were already added.
    ''' </summary>
    Private Sub lp_ReadFromFile()

        Dim logFile As String
        Dim SR As StreamReader
        Dim slLogContent As Object
        Dim aaLogArray() As String
        Dim aaRow() As Object
        Dim db As String
        Dim comments As Object
        Dim varTemp1 As String
        Dim varTemp2 As Object
        Dim ctr1, ctr2, ctr3 As Integer
        Dim lsLogPath As String
        Dim lsStop As String
        Dim li_day As Date
        Dim li_month As Date
        Dim weekBegins As String
        Dim weekArray() As String
        Dim j As Integer
        Dim unitsBegin As Date
        Dim unitsLast As Date

        LogTable.Clear()
        slLogContent = ""
        ' The LogPath setting falls back to the application's physical folder when blank or not an
        ' existing directory, and gets a trailing backslash before names are appended.
        lsLogPath = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", System.Web.HttpContext.Current.Session("gs_SettingPath")).ToString

        If lsLogPath.Trim = "" Then
            lsLogPath = HttpContext.Current.Request.PhysicalApplicationPath
        End If

        If Not System.IO.Directory.Exists(lsLogPath) Then
            lsLogPath = HttpContext.Current.Request.PhysicalApplicationPath
        End If

        If Not lsLogPath.EndsWith("\") Then
            lsLogPath = lsLogPath & "\"
        End If

        ' In HOST mode each database ID has its own subfolder and is also the file name prefix;
        ' the second backslash check below covers the appended folder.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            Try
                lsLogPath = lsLogPath + System.Web.HttpContext.Current.Session("DBID")
                db = System.Web.HttpContext.Current.Session("DBID")
            Catch
            End Try
        Else
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    db = Session("DBName")
                    ' Dir$ returns only the file name of the matching database file without its
                    ' folder, or an empty string when none matches.
                    db = Dir$(db)
                Case Else
                    db = Session("gs_InitialCatalog")
            End Select
        End If


        If Not lsLogPath.EndsWith("\") Then
            lsLogPath = lsLogPath & "\"
        End If

        Try
            ' Month, Week and Day all read the single file for the From date's month; Week and Day
            ' then narrow rows in lp_AddToLogView.
            If cmbPeriod.Text.Trim = "Month" Or cmbPeriod.Text.Trim = "Week" Or cmbPeriod.Text.Trim = "Day" Then
                If txtLogFrom.Text.Length > 0 And txtLogTo.Text.Length > 0 Then
                    ' The name ends with the month without padding and then the four-digit year,
                    ' e.g. month 3 gives "3" followed by the year and ".txt", month 12 gives "12".
                    logFile = lsLogPath & db & "_Log_WS2015_" & CDate(txtLogFrom.Text).Month & CDate(txtLogFrom.Text).Year & ".txt"
                    If Not File.Exists(logFile) Then
                        Exit Sub
                    End If
                    SR = New StreamReader(logFile, System.Text.Encoding.Default)
                    slLogContent = SR.ReadToEnd()
                Else
                    Exit Sub
                End If
            ElseIf cmbPeriod.Text.Trim = "Custom" Then

                ' Counts month boundaries between the two dates, so the loop reads difference + 1
                ' files. Example: From in November and To in February of the next year give 3, and
                ' months 11, 12, 1 and 2 are read, the wrap at 13 advancing the year.
                Dim difference As Integer = DateDiff(DateInterval.Month, CDate(gf_ConvertDateToString(CDate(txtLogFrom.Text).Day, CDate(txtLogFrom.Text).Month, CDate(txtLogFrom.Text).Year)), CDate(gf_ConvertDateToString(CDate(txtLogTo.Text).Day, CDate(txtLogTo.Text).Month, CDate(txtLogTo.Text).Year))) 'calculate how many months difference
                Dim fromMonth As Integer = CDate(txtLogFrom.Text).Month
                Dim fromYear As Integer = CDate(txtLogFrom.Text).Year

                For ctr3 = 0 To difference
                    If fromMonth = 13 Then
                        fromMonth = 1
                        fromYear = fromYear + 1
                    End If

                    logFile = lsLogPath & db & "_Log_WS2015_" & fromMonth.ToString & fromYear.ToString & ".txt"
                    If File.Exists(logFile) Then
                        SR = New StreamReader(logFile, System.Text.Encoding.Default)
                        slLogContent = slLogContent & SR.ReadToEnd
                        SR.Close()
                    End If

                    fromMonth = fromMonth + 1
                Next

                ' Missing files are skipped; only when none yields text does the method return
                ' with an empty table.
                If slLogContent.Trim = "" Then Exit Sub
            Else

                ' Any other period, such as Year, reads all twelve month files of the From date's
                ' year.
                For I As Integer = 1 To 12
                    logFile = lsLogPath & db & "_Log_WS2015_" & I & CDate(txtLogFrom.Text).Year & ".txt"
                    If File.Exists(logFile) Then
                        SR = New StreamReader(logFile, System.Text.Encoding.Default)
                        slLogContent = slLogContent & SR.ReadToEnd
                        SR.Close()
                    End If
                Next
                If slLogContent.Trim = "" Then Exit Sub

            End If

            SR.Close()

            If slLogContent.Trim <> "" Then
                Dim ch_line As Object = slLogContent
                Dim ch_line1 As Object
                Dim ch_line2 As Object
                Dim rowCheck() As String

                ch_line1 = ch_line
                ch_line2 = ch_line1

                If ch_line2.Trim <> "" Then
                    ' Splitting on line feed handles both line endings; with CRLF the carriage
                    ' return stays in the piece after the final delimiter, leaving the five data
                    ' fields intact.
                    rowCheck = Split(ch_line2, vbLf)    'change to \n the reason is that firstly it was written as printLn and then as writeLine
                End If

                ' The view mode text is compared with integers, so the drop-down values must
                ' convert to 0 to 3; each branch then sets column visibility the same way
                ' fp_ToggleLabels does.
                Select Case cmbViewBy.Text.Trim
                    Case 0 'ALL users
                        For ctr1 = 0 To (rowCheck.Length - 1)
                            ' Fields are 0 date-time, 1 user, 2 module, 3 action, 4 entry ID. The
                            ' inner loop body runs at most once and only when the line holds a
                            ' delimiter, so blank lines are skipped; an error drops just that
                            ' line.
                            aaRow = Split(rowCheck(ctr1), "~ö~")
                            Try
                                For ctr2 = 0 To (UBound(aaRow) - 1)
                                    lp_AddToLogView(aaRow)
                                    Exit Try
                                Next ctr2
                            Catch
                            End Try
                        Next ctr1

                        gridLogviewer.Columns(4).Visible = True 'makes visible module
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = True

                    Case 1 'One specific user
                        For ctr1 = 0 To (rowCheck.Length - 1)
                            aaRow = Split(rowCheck(ctr1), "~ö~")
                            Try
                                For ctr2 = 0 To UBound(aaRow) - 1
                                    ' Matches the user exactly, or against the lower-case form of
                                    ' the selection.
                                    If aaRow(1).Trim = cmbAction.Text.Trim OrElse aaRow(1).Trim = cmbAction.Text.Trim.ToString.ToLower Then
                                        lp_AddToLogView(aaRow)
                                    End If
                                    Exit Try
                                Next ctr2
                            Catch
                            End Try
                        Next ctr1

                        gridLogviewer.Columns(4).Visible = True 'makes visible module
                        gridLogviewer.Columns(2).Visible = False
                        gridLogviewer.Columns(3).Visible = True

                    Case 2 'Catacory(MODULE)

                        If cmbAction.Text.Trim <> "" Then
                            For ctr1 = 0 To (rowCheck.Length - 1)
                                aaRow = Split(rowCheck(ctr1), "~ö~")
                                Try
                                    For ctr2 = 0 To (UBound(aaRow) - 1)
                                        ' Compares field 2 as read from the file, before
                                        ' lp_addToDataTable applies custom labels, with the base
                                        ' name lf_getCustomName derives from the selected label;
                                        ' e.g. the project label matches lines whose field 2 is
                                        ' "Project".
                                        varTemp1 = lf_getCustomName()
                                        If aaRow(2).Trim = varTemp1.Trim Then
                                            lp_AddToLogView(aaRow)
                                            Exit Try
                                        Else
                                            Exit For
                                        End If

                                    Next ctr2
                                Catch
                                End Try
                            Next ctr1
                        End If
                        gridLogviewer.Columns(4).Visible = True ' makes visible user
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = False

                    Case 3 'By Action

                        For ctr1 = 0 To (rowCheck.Length - 1)
                            aaRow = Split(rowCheck(ctr1), "~ö~")
                            Try
                                For ctr2 = 0 To (UBound(aaRow) - 1)
                                    ' Exact, case-sensitive match of field 3 against the chosen
                                    ' action.
                                    If aaRow(3).Trim = cmbAction.Text.Trim Then
                                        lp_AddToLogView(aaRow)
                                        Exit Try
                                    Else
                                        Exit For
                                    End If

                                Next ctr2
                            Catch
                            End Try
                        Next ctr1

                        gridLogviewer.Columns(4).Visible = False
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = True
                End Select
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Selects today's month, day and year in three separate lists; each value must exist in its
    ''' list or SelectedValue throws.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)

        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    Private Sub lp_AddToLogView(ByRef MyDataArray As Object, Optional ByRef I As Integer = 0)
        Dim log_dateTo As Date
        Dim dateFromYear As Date
        Dim fromcountry As String
        Dim tocountry As String
        Dim toLongCountry As String
        Dim dataValue As String
        Dim longCountry As String
        Dim toDate As Date
        Dim fromDate As Date
        Dim arDate() As String
        Dim temp As String
        Dim dateValue As Date
        Dim fromDateWk As Date
        Dim toDateWk As Date

        ' Both bounds are rebuilt through gf_ConvertDateToString from the day, month and year of
        ' the date boxes, so they compare as dates.
        fromDateWk = CDate(gf_ConvertDateToString(CDate(txtLogFrom.Text).Day, CDate(txtLogFrom.Text).Month, CDate(txtLogFrom.Text).Year))
        toDateWk = CDate(gf_ConvertDateToString(CDate(txtLogTo.Text).Day, CDate(txtLogTo.Text).Month, CDate(txtLogTo.Text).Year))

        dataValue = MyDataArray(I)
        fromcountry = "d" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "MM" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "yyyy"
        tocountry = "dd" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "MM" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "yyyy"
        longCountry = "d" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "M" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "yyyy"

        ' A timestamp written in the other day/month order fails IsDate; swapping the first two
        ' separator-delimited parts fixes it, e.g. "25/3/..." under a month-first culture becomes
        ' "3/25/...". The swapped text is written back so later steps see it.
        If Not IsDate(dataValue) Then
            arDate = Nothing
            temp = dataValue
            arDate = temp.Split(System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator)
            temp = arDate(0)
            arDate(0) = arDate(1)
            arDate(1) = temp

            dataValue = Join(arDate, System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator)

            MyDataArray(I) = dataValue
        End If

        Select Case cmbPeriod.Text.Trim
            ' The file read already holds only that month, so every line is added.
            Case "Month"
                lp_addToDataTable(MyDataArray, I)
            Case "Week"
                ' The week is recomputed for each line from the From date; the text field is
                ' compared with the Date bounds through late-bound conversion.
                lp_weekSettings()
                If MyDataArray(I) >= weekdayStart And MyDataArray(I) <= weekdayEnd Then
                    lp_addToDataTable(MyDataArray, I)
                End If
            Case "Day"
                dateValue = MyDataArray(I).Trim
                ' Only the date part counts, and it is matched against the To date.
                If CDate(dateValue.ToShortDateString) = toDateWk Then
                    lp_addToDataTable(MyDataArray, I)
                End If
            Case "Custom"
                dateValue = MyDataArray(I).Trim
                ' Inclusive on both ends by calendar day, so an entry late on the To date is still
                ' included.
                If CDate(dateValue.ToShortDateString) >= fromDateWk And CDate(dateValue.ToShortDateString) <= toDateWk Then
                    lp_addToDataTable(MyDataArray, I)
                End If
            Case "Year"
                ' Picks the order of the 1 January and 31 December bound strings: the three listed
                ' day-first patterns get day before month, any other pattern month before day.
                ' Both bounds use the From date's year.
                If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = fromcountry Or System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = tocountry Or System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = longCountry Then
                    If MyDataArray(I) >= CDate("01" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "01" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & CDate(txtLogFrom.Text).Year) And MyDataArray(I) <= CDate("31" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "12" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & CDate(txtLogFrom.Text).Year) Then
                        lp_addToDataTable(MyDataArray, I)
                    End If
                Else

                    If MyDataArray(I) >= CDate("01" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "01" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & CDate(txtLogFrom.Text).Year) And MyDataArray(I) <= CDate("12" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & "31" & System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator & CDate(txtLogFrom.Text).Year) Then
                        lp_addToDataTable(MyDataArray, I)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets weekdayStart to the start of the week holding the From date and weekdayEnd to one
    ''' second before the next week starts. A week-begin value of "2" starts weeks on Weekday 2,
    ''' anything else on Weekday 1, where Weekday counts Sunday as 1.
    ''' </summary>
    Private Sub lp_weekSettings()
        Dim weekBegins As String
        Dim weekArray As String
        Dim firstWeekDate As Date
        Dim dateIs As Date
        Dim j As Integer

        j = 1
        weekBegins = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CStr(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0)), False, ""))
        dateIs = CDate(gf_ConvertDateToString(CDate(txtLogFrom.Text).Day, CDate(txtLogFrom.Text).Month, CDate(txtLogFrom.Text).Year))
        If Trim(weekBegins) = "" Then
            weekArray = "1"
        Else
            weekArray = weekBegins
        End If
        Select Case weekArray
            Case "2"
                j = 2
            Case Else
                j = 1
        End Select
        ' (Weekday - j + 7) Mod 7 is the number of days since the start day. Example: a Wednesday
        ' has Weekday 4; with j = 2 this is 2, giving the Monday before, and with j = 1 it is 3,
        ' giving the Sunday.
        weekdayStart = DateAdd("d", -((Weekday(dateIs) - j + 7) Mod 7), dateIs)

        Select Case weekArray
            Case "2"
                j = 0
            Case Else
                j = 1
        End Select
        ' Example: a start on a Monday at 00:00 gives an end on the following Sunday at 23:59:59.
        weekdayEnd = DateAdd(DateInterval.Second, -1, DateAdd(DateInterval.Day, 7, weekdayStart))

    End Sub

    ''' <summary>
    ''' Builds one LogTable row from five consecutive fields starting at i. The DateTime column
    ''' converts its text on assignment; a value that does not convert throws before Rows.Add, so
    ''' the row is dropped and the caller's handler skips the line.
    ''' </summary>
    Private Sub lp_addToDataTable(ByRef myDataArray As Object, ByRef i As Integer)

        Dim row As DataRow = LogTable.NewRow()

        row("DateTime") = myDataArray(i + 0)
        row("User") = myDataArray(i + 1)
        ' Replacements run in order on the result so far and are case-sensitive. A name that
        ' contains another must therefore come first to be replaced whole, which is why "Expense
        ' Log" precedes "Expense" and "Client Contact" precedes "Client".
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Employee", Session("gs_Employee_CusLabels_0"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Vendor", Session("VNDRCustonLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Project", Session("gs_Project_CusLabels_0"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Client Contact", Session("ClientCon_CustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Client", Session("Client_CustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Time Entry", Session("TECustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Expense Log", Session("ELCustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Budget", Session("Budget_CustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Estimate", Session("Estimate_CustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Activity", Session("Activity_CustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Expense", Session("EC_CustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Company", Session("CompanyCustomLabel"))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Purchase Order", Session("PurchaseOrder_CustomLabel"))

        ' Field 2 is rewritten in the caller's array as well, since the array is changed in place.
        row("ModuleType") = myDataArray(i + 2) 'winform saves module with custom labels
        row("Action") = myDataArray(i + 3)
        row("EntryID") = myDataArray(i + 4)
        ' Placeholder value; the icon for the Status cell is chosen from the Action text in
        ' gridLogviewer_ItemDataBound.
        row("Status") = "None"

        LogTable.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Maps the label chosen in cmbAction back to the module name stored in log lines, reversing
    ''' the replacements of lp_addToDataTable. Whole-label matches are tried first, then the
    ''' Control, Notes and Bills compounds, then Group entries; text matching none, such as "Invoice
    ''' Review", comes back unchanged.
    ''' </summary>
    Private Function lf_getCustomName() As String
        If Session("gs_Employee_CusLabels_0") = cmbAction.Text.Trim Then
            lf_getCustomName = "Employee"
        ElseIf Session("VNDRCustonLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Vendor"
        ElseIf Session("gs_Project_CusLabels_0") = cmbAction.Text.Trim Then
            lf_getCustomName = "Project"
        ElseIf Session("Client_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Client"
        ElseIf Session("TECustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Time Entry"
        ElseIf Session("ELCustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Expense Log"
        ElseIf Session("Budget_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Budget"
        ElseIf Session("Estimate_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Estimate"
        ElseIf Session("Activity_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Activity"
        ElseIf Session("ClientCon_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Client Contact"
        ElseIf Session("CompanyCustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Company"
        ElseIf Session("EC_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Expense"
        ElseIf Session("gs_Project_CusLabels_0") & " Control" = cmbAction.Text.Trim Then
            lf_getCustomName = "Project Control"
        ElseIf Session("gs_Project_CusLabels_0") & " Notes" = cmbAction.Text.Trim Then
            lf_getCustomName = "Project Notes"
        ElseIf Session("VNDRCustonLabel") & " Bills" = cmbAction.Text.Trim Then
            lf_getCustomName = "Vendor Bills"
        ElseIf Session("PurchaseOrder_CustomLabel") = cmbAction.Text.Trim Then
            lf_getCustomName = "Purchase Order"
        ElseIf InStr(cmbAction.Text.Trim, " Group") <> 0 Then
            If InStr(cmbAction.Text.Trim, Session("gs_Employee_CusLabels_0")) <> 0 Then
                Return "Employee Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("VNDRCustonLabel")) <> 0 Then
                Return "Vendor Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("gs_Project_CusLabels_0")) <> 0 Then
                Return "Project Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("Client_CustomLabel")) <> 0 Then
                Return "Client Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("EC_CustomLabel")) <> 0 Then
                Return "Expense Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("Activity_CustomLabel")) <> 0 Then
                Return "Activity Group"
            End If
            Return cmbAction.Text.Trim
        Else
            Return cmbAction.Text.Trim
        End If
    End Function

    ''' <summary>
    ''' Creates the LOGS table with six columns in the order lp_addToDataTable fills them. DateTime
    ''' is typed so the DataView sort in fp_PopulateGrid orders by time; the other columns sort as
    ''' text.
    ''' </summary>
    Private Sub fp_MakeLogDataTables()
        'Instantiate SortingApp Table

        LogTable = New DataTable("LOGS")
        Dim column1, column2, column3, column4, column5, column6 As DataColumn
        ' Create first column.
        column1 = New DataColumn("DateTime")
        column2 = New DataColumn("User")
        column3 = New DataColumn("ModuleType")
        column4 = New DataColumn("Action")
        column5 = New DataColumn("EntryID")
        column6 = New DataColumn("Status")
        column1.DataType = System.Type.GetType("System.DateTime")
        column2.DataType = System.Type.GetType("System.String")
        column3.DataType = System.Type.GetType("System.String")
        column4.DataType = System.Type.GetType("System.String")
        column5.DataType = System.Type.GetType("System.String")
        column6.DataType = System.Type.GetType("System.Object")

        ' Add columns to DataTables.
        LogTable.Columns.Add(column1)
        LogTable.Columns.Add(column2)
        LogTable.Columns.Add(column3)
        LogTable.Columns.Add(column4)
        LogTable.Columns.Add(column5)
        LogTable.Columns.Add(column6)
    End Sub

    ''' <summary>
    ''' Relabels and hides the filtered column first, then reloads cmbAction for the new mode;
    ''' fp_FillList resets to page 0 and refreshes the grid.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        fp_ToggleLabels()
        fp_FillList()  '07.12.06  
    End Sub

    ''' <summary>
    ''' A change of the selected user, module or action flags a filter change, so the refresh starts
    ''' at page 0.
    ''' </summary>
    Protected Sub DDAssignFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAction.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' A period change also restarts at page 0, since the row set changes.
    ''' </summary>
    Protected Sub cmbPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriod.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' Records delete intent in ViewState; the DataGrid raises ItemCommand before
    ''' SelectedIndexChanged, so gridLogviewer_SelectedIndexChanged sees it on the same postback
    ''' when the delete button is also a select command.
    ''' </summary>
    Protected Sub gridLogviewer_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridLogviewer.ItemCommand
        Dim temp As String
        If e.CommandArgument.ToString.ToUpper = "DELETEROW" Then
            ViewState("action") = "Delete"
        End If
    End Sub

    ''' <summary>
    ''' Saves the new page in Session before refreshing, so later fills without a page argument come
    ''' back to it.
    ''' </summary>
    Protected Sub gridLogviewer_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridLogviewer.PageIndexChanged
        Try
            gridLogviewer.CurrentPageIndex = e.NewPageIndex
            Session("logViewer_PageNumber") = e.NewPageIndex
            fp_PopulateGrid(e.NewPageIndex)
            gridLogviewer.SelectedIndex = -1
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A new page size restarts at page 0, since the old index may lie past the last page.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' Each click flips the direction, even when a different column is clicked.
    ''' </summary>
    Private Sub gridLogviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLogviewer.SortCommand
        sortfield = e.SortExpression
        toggle = Not toggle
        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' Removes from the selected row's month file every line whose timestamp equals the selected
    ''' row's date cell. It reads the whole file, deletes it and writes the kept lines back in
    ''' append mode to the same path; the grid then returns to page 0 and is refilled.
    ''' </summary>
    Private Sub lp_DeleteRow()
        If gridLogviewer.SelectedIndex = -1 Then Exit Sub
        If Session("giLV_AllowDelete") = False Then Exit Sub

        Dim SW As StreamWriter
        Try
            Dim filePath As String
            Dim db As String
            Dim logFile As String
            Dim loDate As Date
            Dim SR As StreamReader
            Dim comments As Object
            Dim lsLogContent As Object
            Dim ch_line1 As Object
            Dim ch_line2 As Object
            Dim aaLogRows() As Object
            Dim varTemp1 As Object
            Dim varTemp2 As Object
            Dim rowCheck() As String
            Dim ctr1, ctr2 As Integer

            Try
                filePath = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", System.Web.HttpContext.Current.Session("gs_SettingPath")).ToString

                If filePath.Trim = "" Then
                    filePath = HttpContext.Current.Request.PhysicalApplicationPath
                End If

                If Not System.IO.Directory.Exists(filePath) Then
                    filePath = HttpContext.Current.Request.PhysicalApplicationPath
                End If

                If Not filePath.EndsWith("\") Then
                    filePath = filePath & "\"
                End If

                If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                    Try
                        filePath = filePath + System.Web.HttpContext.Current.Session("DBID")
                        db = System.Web.HttpContext.Current.Session("DBID")
                    Catch
                    End Try
                Else
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            db = Session("DBName")
                            db = Dir$(db)
                        Case Else
                            db = Session("gs_InitialCatalog")
                    End Select
                End If

                If Not filePath.EndsWith("\") Then
                    filePath = filePath & "\"
                End If

                ' The file month comes from this cell, not from the period filter; every line with
                ' exactly this timestamp is removed, so entries sharing it go together.
                loDate = CDate(gridLogviewer.SelectedItem.Cells(1).Text)
                logFile = filePath + db + "_Log_WS2015_" & loDate.Month & loDate.Year & ".txt"
                lsLogContent = ""
                If Not File.Exists(logFile) Then
                    Exit Sub
                End If
                SR = New StreamReader(logFile, System.Text.Encoding.Default)
                lsLogContent = SR.ReadToEnd()
                SR.Close()
                SR.Dispose()

                If lsLogContent.Trim <> "" Then
                    File.Delete(logFile)
                    ch_line1 = lsLogContent
                    ch_line2 = ch_line1

                    If ch_line2.Trim <> "" Then
                        rowCheck = Split(ch_line2, vbLf)    'change to \n the reason is that firstly it was written as printLn and then as writeLine
                    End If
                    lsLogContent = ""
                    Try
                        ' Append mode on the just-deleted path creates the file anew.
                        SW = New StreamWriter(logFile, True, System.Text.Encoding.Default)
                    Catch
                    End Try

                    For ctr1 = 0 To (rowCheck.Length - 1)
                        aaLogRows = Split(rowCheck(ctr1), "~ö~")
                        Try
                        For ctr2 = 0 To 0
                            If CDate(aaLogRows(ctr2).Trim) <> loDate Then
                                ' Kept lines are rewritten with trimmed fields and a trailing
                                ' delimiter, which drops the carriage return left by the line-feed
                                ' split.
                                lsLogContent = aaLogRows(ctr2).Trim & "~ö~" & aaLogRows(ctr2 + 1).Trim & "~ö~" & aaLogRows(ctr2 + 2).Trim & "~ö~" & aaLogRows(ctr2 + 3).Trim & "~ö~" & aaLogRows(ctr2 + 4).Trim & "~ö~"
                                Try
                                    SW.WriteLine(lsLogContent)
                                Catch
                                End Try
                            End If
                        Next ctr2
                        Catch
                            ' A line whose first field is not a date, or with fewer than five
                            ' fields, is written back unchanged apart from its trailing carriage
                            ' return; blank lines are dropped.
                            If rowCheck(ctr1).Trim <> "" Then SW.WriteLine(rowCheck(ctr1).TrimEnd(ControlChars.Cr))
                        End Try
                    Next ctr1

                    SW.Close()
                    SW.Dispose()
                End If
            Catch
            End Try
        Finally
            ' Runs on every path, including the early exit for a missing file; closing an already
            ' closed writer again is allowed.
            If Not SW Is Nothing Then
                SW.Close()
                SW.Dispose()
            End If
        End Try

        ' Selection and page are cleared before refilling so the grid does not point at a row that
        ' is gone.
        gridLogviewer.SelectedIndex = -1
        gridLogviewer.CurrentPageIndex = 0

        fp_PopulateGrid(0)

    End Sub

    ''' <summary>
    ''' Runs on every request after the event handlers, just before rendering.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        fp_AddControlAttributes()
    End Sub

    Protected Sub gridLogviewer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridLogviewer.SelectedIndexChanged
        ' Deletes only when ItemCommand flagged it, then clears the flag so a later plain
        ' selection deletes nothing.
        If ViewState("action") = "Delete" Then
            lp_DeleteRow()
            ViewState("action") = ""
        End If
    End Sub

    Protected Sub gridLogviewer_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridLogviewer.PreRender
        gp_SpanDataGridFooter(gridLogviewer)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' Refreshes with the current filters, then saves them as the user's defaults for the next
        ' first load.
        fp_PopulateGrid()
        fp_SaveSetings()
    End Sub

    ''' <summary>
    ''' For data rows only: cell 7 follows the delete permission, and the Status link's CSS class is
    ''' picked from the action text in cell 4; actions not listed keep their existing class.
    ''' </summary>
    Protected Sub gridLogviewer_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridLogviewer.ItemDataBound
        Dim lbtnStatus As LinkButton

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(7).Enabled = Session("giLV_AllowDelete")
            Select Case e.Item.Cells(4).Text.ToUpper
                Case "NEW"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-plus")
                Case "MODIFY"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-edit")
                Case "BILL"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-ticket")
                Case "DELETE"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-remove")
                Case "REVERSE"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-reply")
                Case "LOGGED IN"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-user")
                Case "LOGGED OUT"
                    lbtnStatus = e.Item.FindControl("Status")
                    lbtnStatus.Attributes.Remove("class")
                    lbtnStatus.Attributes.Add("class", "icon-off")
            End Select

        End If
    End Sub
End Class
