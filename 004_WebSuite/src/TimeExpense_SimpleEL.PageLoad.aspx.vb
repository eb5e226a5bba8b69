Imports System.Data.OleDb
Imports System.Web.UI.WebControls

' Members that TimeExpense_SimpleEL's pieces call or that handle its events (Me.Load), and
' that none of its pieces holds, written from their callers and from its twin, the simple time
' card (TimeExpense_SimpleTE), whose Load, grid binding, week filter and save these follow for the
' expense log's own grid (H units, A amounts, ELMemo, hdnELMoreOptions per day; ELID in the table).
Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' gp_HandleSessionTimeout is given the page ViewState before any session value is read.
        ' When the session's stored ID no longer matches the current SessionID, the timeout
        ' message is written and Response.End stops the request.
        gp_HandleSessionTimeout(ViewState)
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Both the expense-log security flag and the simple-log module flag must be True. If
        ' either is False, the request ends after the permission message.
        If Session("MainSecurity_EL") = False OrElse Session("Module_AllowToUse_SEL_Only") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Only the provider name "JET" selects the Access engine. Any other provider value selects
        ' SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Page)

        ' Or evaluates both sides. The setup runs on the first request and on any postback where
        ' SessionExpired holds the string "True".
        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then
            ' This is a per-user setting that defaults to "10". fp_Refresh pads the grid with
            ' blank lines up to this count and limits autofill suggestions to it.
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper())
            Session("ExpenseTableAJAX") = Nothing
            Session("ELSTProjectTableAJAX") = Nothing

            ' The table goes into ViewState before its five blank rows are added. ViewState is
            ' serialized only when the page saves it, so the stored table still includes those
            ' rows.
            DefineDataTable()
            ViewState.Add("CurrentTable", dtNew)
            For iCounter As Integer = 0 To 4
                dtNew.Rows.Add(dtNew.NewRow)
            Next

            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_SetExpenseLogUserSecurity()
            ' The grid is bound here only when SessionExpired is exactly "False". Any other value
            ' skips binding.
            If Session("SessionExpired") = "False" Then fp_bindGrid(dtNew)
            gp_FillTimeExpenseMoreFiltersOptions(ddApplyFilters, "EL")
            If txtSimpleELDate.Text = String.Empty Then txtSimpleELDate.Text = Date.Now.ToShortDateString
            Session("ReturnURL") = "TimeExpense/SimpleEL.aspx"
            fp_GetOtherSettings()
            fp_ControlAttributes()

            ' This builds the employee filter that fp_Refresh appends to its summary totals. It is
            ' either empty or begins with AND. With restricted reading, the filter keeps the
            ' user's own entries, or also those of employees the user manages. Single quotes in
            ' the user ID are doubled.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = " AND ((ExpenseLog.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') OR (ExpenseLog.EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) )"
                Else
                    Session("gs_EmpFilter") = " AND (ExpenseLog.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If

            ' The handler is called directly with Nothing arguments, so it must not depend on
            ' sender or e.
            If Session("SessionExpired") = "False" Then
                fp_GetLastUserInfo()
                txtEmpProj_TextChanged(Nothing, Nothing)
                ' The view the printed expense logs title and list by, as the view-by change sets it.
                Session("ViewBy") = If(cmbViewBy.SelectedIndex = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel"))
                ' With an employee or vendor ID, fp_Refresh loads the week from the database.
                ' Without one, the empty grid only gets its date headers.
                If txtEmpProj.Text <> "" Then
                    fp_Refresh()
                Else
                    fp_FloodDateInGrid()
                    gridELSimple.DataBind()
                End If
            End If

            ' fp_Save compares this GUID with the session copy. If a later request has replaced
            ' the session key, the page is treated as stale.
            Session("SessionEditKey") = Guid.NewGuid.ToString()
            ViewState.Add("SessionEditKey", Session("SessionEditKey"))
        Else
            ' On postback the table the grid was bound to comes back from ViewState.
            dtNew = ViewState("CurrentTable")
        End If
    End Sub

    ''' <summary>
    ''' When fs_SortField is set, fb_Toggle flips on every call. Successive binds therefore
    ''' alternate: with fb_Toggle False the sort is ASC, and the next call gives DESC. fp_Refresh
    ''' also calls this method, so a refresh flips the direction too.
    ''' </summary>
    Private Sub fp_bindGrid(ByVal pDT As DataTable)
        Try
            Dim pdv As DataView = pDT.DefaultView
            If fs_SortField <> "" Then
                If fb_Toggle = True Then
                    pdv.Sort = fs_SortField & " DESC "
                Else
                    pdv.Sort = fs_SortField & " ASC "
                End If
                fb_Toggle = Not fb_Toggle
            End If
            gridELSimple.DataSource = pdv
            gridELSimple.DataBind()
        Catch ex As Exception
            ' Any exception goes to gp_ExceptionHandler, and the grid keeps its previous binding.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ' The week that holds pDate, from the company's first day of the week, as an ELDate filter;
    ' fromDate and toDate get its bounds.
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As DateTime,
                                   Optional ByVal RptPrint As Boolean = False,
                                   Optional ByRef fromDate As String = "",
                                   Optional ByRef toDate As String = "") As String
        ' Weekday counts Sunday as 1. With FirstDayOfWeek 2, a Wednesday (4) gives offset -2,
        ' which is Monday. A Sunday (1) gives offset +1, and the -7 then moves it back to the
        ' previous Monday. The start date is therefore never later than pDate.
        Dim pDateFrom As Date = pDate
        Dim pDayOffset As Int16
        If Weekday(pDateFrom, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
            pDayOffset = -1 * (Weekday(pDateFrom, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
            pDateFrom = DateAdd(DateInterval.Day, pDayOffset, pDateFrom)
            If pDayOffset > 0 Then pDateFrom = DateAdd(DateInterval.Day, -7, pDateFrom)
        End If
        Dim pDateTo As Date = DateAdd(DateInterval.Day, 6, pDateFrom)
        ' Session("DateFrom") and the ByRef bounds are set even when RptPrint returns no filter.
        Session("DateFrom") = pDateFrom
        fromDate = pDateFrom
        toDate = pDateTo
        If RptPrint Then Return String.Empty
        ' SQL Server takes quoted date literals, while Access needs # delimiters. Both use
        ' MakeUSDATE.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            Return "ELDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
        End If
        Return "ELDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
    End Function

    ' Saves the week's grid: a day whose units were cleared is deleted, a changed one updated and a
    ' new one added, after the memos that are required are checked for every row.
    Private Sub fp_Save()
        ' When the keys differ and the session key is not empty, the grid is reloaded and the
        ' user's edits are discarded without saving.
        If Session("SessionEditKey") <> Me.ViewState("SessionEditKey") And Session("SessionEditKey") <> "" Then
            fp_Refresh()
            Exit Sub
        End If
        If txtEmpProj.Text.Trim() = "" Then
            Alert.Show("Please select " & Session("gs_Employee_CusLabels_0") & " or " & Session("VNDRCustonLabel") & " ID from the list.", "", False, "", Me.Page.Title)
            Exit Sub
        End If

        Dim ldWeekStart As Date
        Dim lsFrom As String = ""
        ' Cell i of each line is saved on ldWeekStart plus i days. This matches the day slots that
        ' fp_Refresh fills from FirstDayOfWeek.
        GetDateFilter("Week", CDate(txtSimpleELDate.Text), True, lsFrom, "")
        ldWeekStart = CDate(lsFrom)

        ' The first pass checks every cell before anything is written. One missing required memo
        ' aborts the whole save with no record changed. The last argument tells fp_IsMemoRequired
        ' whether the cell is a new entry.
        For j As Integer = 0 To gridELSimple.Rows.Count - 1
            For i As Integer = 0 To 6
                Dim lsUnits As String = CType(gridELSimple.Rows(j).FindControl("H" & i), TextBox).Text
                Dim lsMemo As String = CType(gridELSimple.Rows(j).FindControl("ELMemo" & i), TextBox).Text
                Dim lsELID As String = ""
                ' Grid lines beyond the table's rows have no stored entry. Appending "" turns
                ' DBNull into an empty string.
                If j < dtNew.Rows.Count Then lsELID = dtNew.Rows(j).Item("ELID" & i) & ""
                If lsUnits <> "" AndAlso lsMemo = "" AndAlso fp_IsMemoRequired(j, i, lsELID = "") Then
                    Alert.Show("The highlighted expense record(s) were not saved because they require memo.", "AlertMemo", False, "", Me.Page.Title)
                    Exit Sub
                End If
            Next
        Next

        Dim lsError As String
        ' The second pass writes changes. A line without both a project and an expense ID is
        ' skipped entirely, including deletes of its cleared cells.
        For j As Integer = 0 To gridELSimple.Rows.Count - 1
            Dim lsProjectID As String = CType(gridELSimple.Rows(j).FindControl("txtProjectID"), TextBox).Text
            Dim lsExpID As String = CType(gridELSimple.Rows(j).FindControl("txtExpID"), TextBox).Text
            Dim lsDescription As String = CType(gridELSimple.Rows(j).FindControl("txtELDescription"), TextBox).Text
            If lsProjectID = "" OrElse lsExpID = "" Then Continue For
            For i As Integer = 0 To 6
                Dim lsUnits As String = CType(gridELSimple.Rows(j).FindControl("H" & i), TextBox).Text
                Dim lsAmount As String = CType(gridELSimple.Rows(j).FindControl("A" & i), TextBox).Text
                Dim lsMemo As String = CType(gridELSimple.Rows(j).FindControl("ELMemo" & i), TextBox).Text
                Dim lsOptions As String = CType(gridELSimple.Rows(j).FindControl("hdnELMoreOptions" & i), HiddenField).Value
                Dim lsELID As String = "", lsOldUnits As String = "", lsOldAmount As String = "", lsOldMemo As String = ""
                Dim lsOld As String = "", lsOldOptions As String = ""
                ' The old values come from dtNew, restored from ViewState as last bound. Each
                ' cell's edits are compared against these values.
                If j < dtNew.Rows.Count Then
                    lsELID = dtNew.Rows(j).Item("ELID" & i) & ""
                    lsOldUnits = dtNew.Rows(j).Item("H" & i) & ""
                    lsOldAmount = dtNew.Rows(j).Item("A" & i) & ""
                    lsOldMemo = dtNew.Rows(j).Item("ELMemo" & i) & ""
                    lsOldOptions = dtNew.Rows(j).Item("ELMoreOptions" & i) & ""
                    ' The same pipe-joined format is rebuilt below. A changed project, expense or
                    ' description on the line therefore counts as a change for every filled cell.
                    lsOld = dtNew.Rows(j).Item("ProjectID") & "|" & dtNew.Rows(j).Item("ExpID") & "|" & dtNew.Rows(j).Item("ELDescription")
                End If
                Dim lsDate As String = ldWeekStart.AddDays(i).ToShortDateString
                lsError = ""
                ' When gf_TEELLinkedToAP returns True for an existing entry, that cell is neither
                ' deleted nor updated.
                If lsELID <> "" AndAlso mdlTimeExpense.gf_TEELLinkedToAP(lsELID, lsError) Then Continue For
                ' A date outside the allowed range skips the cell, even for deletes. The alert is
                ' shown only when units were entered.
                If Not ff_AdjustDateBeyondSystemSettings(lsDate) Then
                    If lsUnits <> "" Then Alert.Show("Some of your expense entry(s) cannot be saved because your security settings restrict you from saving an expense entry(s) whose entry date falls before and after the specified date range as set in Global Settings.", "InsertAlert", False, "", Me.Page.Title)
                    Continue For
                End If
                lsError = ""
                ' An empty cell with an entry ID is deleted. A filled cell without an ID is
                ' inserted. A filled cell with an ID is updated only if units, amount, memo,
                ' options or the line's key fields changed. An empty cell without an ID does
                ' nothing.
                If lsUnits = "" AndAlso lsELID <> "" Then
                    fp_Delete(lsELID, lsProjectID, lsExpID)
                ElseIf lsUnits <> "" AndAlso lsELID = "" Then
                    If Session("giELAllowAddNew") = True Then
                        If Not saveExpenseLog(lsDate, lsUnits, lsAmount, lsExpID, txtEmpProj.Text, lsProjectID, lsDescription, lsError, lsMemo, lsOptions) AndAlso lsError <> "" Then
                            Alert.Show(lsError, "InsertAlert", False, "", Me.Page.Title)
                        End If
                    Else
                        Alert.Show("Your security settings do not allow to add new expense entries.", "InsertAlert", False, "", Me.Page.Title)
                    End If
                ElseIf lsUnits <> "" AndAlso (lsUnits <> lsOldUnits OrElse lsAmount <> lsOldAmount OrElse lsMemo <> lsOldMemo OrElse lsOptions <> lsOldOptions _
                        OrElse lsOld <> lsProjectID & "|" & lsExpID & "|" & lsDescription) Then
                    If Session("giELAllowUpdate") = True Then
                        ' The memo-changed flag is passed so updateExpenseLog can tell whether the
                        ' memo needs writing.
                        If Not updateExpenseLog(lsDate, lsUnits, lsAmount, lsExpID, txtEmpProj.Text, lsProjectID, lsDescription, lsELID, lsError, lsMemo <> lsOldMemo, lsMemo, lsOptions) AndAlso lsError <> "" Then
                            Alert.Show(lsError, "UpdateAlert", False, "", Me.Page.Title)
                        End If
                    Else
                        Alert.Show("Your security settings do not allow to update existing expense entries.", "UpdateAlert", False, "", Me.Page.Title)
                    End If
                End If
            Next
        Next

        ' The key is renewed before fp_Refresh reloads the grid from the database. fp_Refresh
        ' renews it once more.
        Session("SessionEditKey") = System.Guid.NewGuid.ToString()
        Me.ViewState.Add("SessionEditKey", Session("SessionEditKey"))
        fp_Refresh()
        Me.txtBufferState.Value = "0"
    End Sub

End Class
