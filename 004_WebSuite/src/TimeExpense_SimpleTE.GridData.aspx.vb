' Supports the simple time entry grid page. It binds a table to gridTESimple with a sort direction
' that alternates between calls, and caches employee, vendor, project and activity lookup tables
' in session for AJAX use. It also builds a date-range filter aligned to the week start kept in
' Session("FirstDayOfWeek"), and defines the columns of a week-shaped row table. Finally it steps
' the period date back a week and then refreshes. Shared state lives in session values, fb_Toggle,
' f_dtNew and txtPeriodDate, and GetDateFilter writes the aligned start date to
' Session("DateFrom").
Imports System.Data.OleDb

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Binds pDT through its DefaultView, so the sort expression is stored on the table's own
    ''' default view and stays on it for later uses of that view. Any exception goes to
    ''' gp_ExceptionHandler instead of propagating.
    ''' </summary>
    Private Sub fp_bindGrid(pDT As DataTable)

        Try

            Dim pdv As DataView = Nothing

            pdv = pDT.DefaultView

            If fs_SortField <> "" Then

                ' fb_Toggle True sorts descending and False ascending.
                If fb_Toggle = True Then

                    pdv.Sort = fs_SortField & " DESC "

                Else

                    pdv.Sort = fs_SortField & " ASC "

                End If

                ' Flipping after each sort means two calls with the same fs_SortField give
                ' opposite orders. With an empty sort field the flag is left unchanged.
                fb_Toggle = Not fb_Toggle

            End If

            'Bind the dataview to the grid.
            gridTESimple.DataSource = pdv
            gridTESimple.DataBind()


        Catch ex As Exception

            mdlGProc.gp_ExceptionHandler(ex, False, "")

        End Try
    End Sub

    ''' <summary>
    ''' Copies the page and session settings onto obj_GetDataTable and then fetches five active
    ''' lookup tables into session keys. Every setting has to be in place before the GetDataTable
    ''' calls that read them.
    ''' </summary>
    Private Sub fp_FillSessionsForAjax()

        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentProjectID = Session("TCST_CurrentProjectID")
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' A missing session value gives a limit of 1000 records.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' When a temporary project id is in session, the project control flag is recomputed from
        ' the database through the session connection. Otherwise any earlier
        ' Session("UseProjectCtrl") value is reused, and False is used if none exists.
        If Session("STC_TempProjectID_PC") IsNot Nothing Then
            Session("UseProjectCtrl") = mdlTimeExpense.gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString().Trim(), CType(Session("cnGlobal"), OleDbConnection))
        End If

        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTE_ApplyPConEC")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")
        obj_GetDataTable.ProjectManagerSecurity = Session("gi_TEAllow_RUD_ProjMgrOnly")

        Session("TcSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "", 999)
        Session("TcSTEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Vendors, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "", 999)

        ' ProjectFieldNames is set right before each project fetch. The first project table is
        ' built with the id first and the second with the name first, for example "P1 |. Design"
        ' and then "Design |. P1". The name-first setting stays on obj_GetDataTable after this
        ' method returns.
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "", 999)

        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "ByProjectName", 999)

        Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.SimpleTimeCardPage, "", 999)

    End Sub

    ''' <summary>
    ''' Works out a period whose start is the nearest date on or before pDate that falls on the
    ''' configured first day of the week. It returns a TEDate BETWEEN filter, or an empty string
    ''' when RptPrint is True. Either way the bounds are passed back through fromDate and toDate.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String,
                                   ByVal pDate As DateTime,
                                   Optional ByVal RptPrint As Boolean = False,
                                   Optional ByRef fromDate As String = "",
                                   Optional ByRef toDate As String = "") As String

        Dim pDateFrom As String = "01/01/1900"
        Dim pDateTo As String = "01/01/2099"
        Dim pDayOffset As Int16

        If pPeriod = "WEEK" Then  ' Load week data
            pDateFrom = pDate

            ' Weekday with Sunday first returns 1 to 7, so Session("FirstDayOfWeek") is compared
            ' on that same scale.
            If Weekday(CDate(pDateFrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                ' A negative offset moves back to the week start. For example, with a start of 2
                ' (Monday) and a Wednesday (4), the offset is -(4-2) = -2, which lands on Monday.
                pDayOffset = -1 * (Weekday(CDate(pDateFrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                pDateFrom = DateAdd(DateInterval.Day, pDayOffset, CDate(pDateFrom))

                ' A positive offset would move forward past pDate. For example, a Sunday (1) with
                ' a Monday start gives +1, and the extra -7 steps back to the previous Monday.
                If pDayOffset > 0 Then pDateFrom = DateAdd(DateInterval.Day, -7, CDate(pDateFrom))
            End If

            ' The end date is inclusive, so adding 6 days covers seven days, such as Monday
            ' through Sunday.
            pDateTo = DateAdd("d", 6, CDate(pDateFrom))
            Session("DateFrom") = pDateFrom


        ElseIf pPeriod = "BI-WEEKLY" Then
            pDateFrom = pDate

            If Weekday(CDate(pDateFrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                pDayOffset = -1 * (Weekday(CDate(pDateFrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                pDateFrom = DateAdd(DateInterval.Day, pDayOffset, CDate(pDateFrom))

                If pDayOffset > 0 Then pDateFrom = DateAdd(DateInterval.Day, -7, CDate(pDateFrom))
            End If

            ' Adding 13 days gives a fourteen-day inclusive span.
            pDateTo = DateAdd("d", 13, CDate(pDateFrom))
            Session("DateFrom") = pDateFrom

        Else 'If perdiod is MON..SUN

            ' Any period value other than WEEK or BI-WEEKLY, including an empty one, gets the same
            ' seven-day span as WEEK.
            pDateFrom = pDate

            If Weekday(CDate(pDateFrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                pDayOffset = -1 * (Weekday(CDate(pDateFrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                pDateFrom = DateAdd(DateInterval.Day, pDayOffset, CDate(pDateFrom))

                If pDayOffset > 0 Then pDateFrom = DateAdd(DateInterval.Day, -7, CDate(pDateFrom))
            End If

            pDateTo = DateAdd("d", 6, CDate(pDateFrom))
            Session("DateFrom") = pDateFrom

        End If


        ' Both bounds are strings here. Passing them through CDate leaves fromDate and toDate
        ' holding the text form of a parsed date.
        pDateFrom = CDate(pDateFrom)
        pDateTo = CDate(pDateTo)


        fromDate = pDateFrom
        toDate = pDateTo

        pDateFrom = CDate(pDateFrom)
        pDateTo = CDate(pDateTo)

        If RptPrint = False Then
            ' The SQL provider gets quoted date literals. Every other provider falls through to
            ' pound-delimited literals, and both forms are formatted by MakeUSDATE.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                Return "TEDate BETWEEN '" & MakeUSDATE(CDate(pDateFrom), False) & "' AND '" & MakeUSDATE(CDate(pDateTo), False) & "'"
            End If
            Return "TEDate BETWEEN #" & MakeUSDATE(CDate(pDateFrom), False) & "# AND #" & MakeUSDATE(CDate(pDateTo), False) & "#"

        ElseIf RptPrint = True Then
            ' Report mode needs only the bounds, so no filter text is built.
            fromDate = pDateFrom
            toDate = pDateTo
            Return String.Empty

        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Defines 8 row-level columns followed by seven day slots numbered 0 to 6, each holding the
    ''' same 11 per-day fields, for 85 columns in total. Columns added by name alone are of type
    ''' String. Adding a name that already exists throws, so this must run only once on a table that
    ''' does not yet have these columns.
    ''' </summary>
    Private Sub DefineDataTable()
        f_dtNew.Columns.Add("ProjectID")
        f_dtNew.Columns.Add("ProjectName")
        f_dtNew.Columns.Add("ActivityID")
        f_dtNew.Columns.Add("TEDescription")
        f_dtNew.Columns.Add("RowTotal")
        f_dtNew.Columns.Add("IncomeAccountID")
        f_dtNew.Columns.Add("ExpenseAccountID")
        f_dtNew.Columns.Add("ClassID")

        ' Slot 0 lists TEPosted after TEXtraWork while slots 1 to 6 list it after ApprovalStatus,
        ' so only lookups by column name give the same field across every slot.
        f_dtNew.Columns.Add("H0")
        f_dtNew.Columns.Add("TEID0")
        f_dtNew.Columns.Add("TEBill0")
        f_dtNew.Columns.Add("TEBillStatus0")
        f_dtNew.Columns.Add("ApprovalStatus0")
        f_dtNew.Columns.Add("TEMemo0")
        f_dtNew.Columns.Add("TEOT0")
        f_dtNew.Columns.Add("TEXtraWork0")
        f_dtNew.Columns.Add("TEPosted0")
        f_dtNew.Columns.Add("TEHours0")
        f_dtNew.Columns.Add("HasLinkedFiles0")

        f_dtNew.Columns.Add("H1")
        f_dtNew.Columns.Add("TEID1")
        f_dtNew.Columns.Add("TEBill1")
        f_dtNew.Columns.Add("TEBillStatus1")
        f_dtNew.Columns.Add("ApprovalStatus1")
        f_dtNew.Columns.Add("TEPosted1")
        f_dtNew.Columns.Add("TEMemo1")
        f_dtNew.Columns.Add("TEOT1")
        f_dtNew.Columns.Add("TEXtraWork1")
        f_dtNew.Columns.Add("TEHours1")
        f_dtNew.Columns.Add("HasLinkedFiles1")

        f_dtNew.Columns.Add("H2")
        f_dtNew.Columns.Add("TEID2")
        f_dtNew.Columns.Add("TEBill2")
        f_dtNew.Columns.Add("TEBillStatus2")
        f_dtNew.Columns.Add("ApprovalStatus2")
        f_dtNew.Columns.Add("TEPosted2")
        f_dtNew.Columns.Add("TEMemo2")
        f_dtNew.Columns.Add("TEOT2")
        f_dtNew.Columns.Add("TEXtraWork2")
        f_dtNew.Columns.Add("TEHours2")
        f_dtNew.Columns.Add("HasLinkedFiles2")

        f_dtNew.Columns.Add("H3")
        f_dtNew.Columns.Add("TEID3")
        f_dtNew.Columns.Add("TEBill3")
        f_dtNew.Columns.Add("TEBillStatus3")
        f_dtNew.Columns.Add("ApprovalStatus3")
        f_dtNew.Columns.Add("TEPosted3")
        f_dtNew.Columns.Add("TEMemo3")
        f_dtNew.Columns.Add("TEOT3")
        f_dtNew.Columns.Add("TEXtraWork3")
        f_dtNew.Columns.Add("TEHours3")
        f_dtNew.Columns.Add("HasLinkedFiles3")

        f_dtNew.Columns.Add("H4")
        f_dtNew.Columns.Add("TEID4")
        f_dtNew.Columns.Add("TEBill4")
        f_dtNew.Columns.Add("TEBillStatus4")
        f_dtNew.Columns.Add("ApprovalStatus4")
        f_dtNew.Columns.Add("TEPosted4")
        f_dtNew.Columns.Add("TEMemo4")
        f_dtNew.Columns.Add("TEOT4")
        f_dtNew.Columns.Add("TEXtraWork4")
        f_dtNew.Columns.Add("TEHours4")
        f_dtNew.Columns.Add("HasLinkedFiles4")

        f_dtNew.Columns.Add("H5")
        f_dtNew.Columns.Add("TEID5")
        f_dtNew.Columns.Add("TEBill5")
        f_dtNew.Columns.Add("TEBillStatus5")
        f_dtNew.Columns.Add("ApprovalStatus5")
        f_dtNew.Columns.Add("TEPosted5")
        f_dtNew.Columns.Add("TEMemo5")
        f_dtNew.Columns.Add("TEOT5")
        f_dtNew.Columns.Add("TEXtraWork5")
        f_dtNew.Columns.Add("TEHours5")
        f_dtNew.Columns.Add("HasLinkedFiles5")

        f_dtNew.Columns.Add("H6")
        f_dtNew.Columns.Add("TEID6")
        f_dtNew.Columns.Add("TEBill6")
        f_dtNew.Columns.Add("TEBillStatus6")
        f_dtNew.Columns.Add("ApprovalStatus6")
        f_dtNew.Columns.Add("TEPosted6")
        f_dtNew.Columns.Add("TEMemo6")
        f_dtNew.Columns.Add("TEOT6")
        f_dtNew.Columns.Add("TEXtraWork6")
        f_dtNew.Columns.Add("TEHours6")
        f_dtNew.Columns.Add("HasLinkedFiles6")


    End Sub

    ''' <summary>
    ''' Moves txtPeriodDate back exactly seven days and reloads the page data, for example from the
    ''' 15th to the 8th of the same month.
    ''' </summary>
    Private Sub fp_PreviousWeek()

        Dim pNewDate As String = ""
        Dim pDateNew As Date
        Dim txDate As Date = CDate(txtPeriodDate.Text)

        ' The date is rebuilt from its day, month and year through gf_ConvertDateToString. The
        ' result is then parsed by DateValue before the subtraction.
        pNewDate = gf_ConvertDateToString(txDate.Day, CDate(txtPeriodDate.Text).Month, CDate(txtPeriodDate.Text).Year)

        pDateNew = DateAdd(DateInterval.Day, -7, DateValue(pNewDate))
        ' The new date is written back as text and becomes the input that fp_Refresh reads.
        txtPeriodDate.Text = pDateNew

        fp_Refresh(False)

    End Sub
End Class
