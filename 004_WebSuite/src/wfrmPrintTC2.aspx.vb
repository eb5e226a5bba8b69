Imports System.Data
Imports WELLEZA.Utils.GDataAccess
Imports WELLEZA.Utils.GMath
Imports System.Data.SqlClient
Imports System.Data.OleDb
''' <summary>
''' Page that prints a time card: a header built from session company data, a grid of TimeEntry rows
''' limited by the session where-clause, a totals row, and summary hour labels. Sorting the grid
''' re-queries and rebinds through SortCommand.
''' </summary>
Public Class wbfrmPrintTC2
    Inherits System.Web.UI.Page

    Dim headertext(20) As String
    ''' <summary>
    ''' Set to -1 when no "Start" header cell has been seen. The header pass of ItemDataBound sets
    ''' it, and the item rows bound after the header in the same bind read it.
    ''' </summary>
    Dim indexStartTime As Integer = -1
    Dim indexStopTime As Integer = -1

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the whole report only on the first request; on a postback it does nothing, and
    ''' SortCommand rebinds the grid instead.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim sView As String = Session("ViewBy")
        Dim sEmpName As String = Session("gs_Employee_CusLabels_0")
        Dim sProjName As String = Session("gs_Project_CusLabels_0")
        Dim sVendorName As String = Session("VNDRCustonLabel")

        Dim sSQL As String
        Dim dTotal As String
        Dim sFilter As String
        sFilter = ""

        ' Every step below is inside one Try, so a failure at any step stops the rest of the
        ' report and falls to the Response.Write at the end.
        If Not Page.IsPostBack Then
            Try
                Dim dsPmtTot As DataTable
                Dim sID As String = String.Empty
                Dim sEmpID As String = String.Empty
                Dim sBHours As String = String.Empty
                Dim dRow As DataRow
                lblCoName.Text = Session("gs_CoName")
                lblAddress.Text = Session("gs_CoAddress")
                lblCity.Text = Session("gs_CoCity") & ", " & Session("gs_CoState") & " " & Session("gs_CoZip")

                If Trim(Session("gs_CoPhone") & "") <> "" Then
                    ' A numeric phone is reformatted through a digit mask, so 1234567890 becomes
                    ' "(123)-456-7890"; any value that is not numeric is shown as stored.
                    lblPhone.Text = "Tel: " & If(IsNumeric(Session("gs_CoPhone")), Format(CDbl(Session("gs_CoPhone")), "(###)-###-####"), Session("gs_CoPhone"))
                End If
                If Trim(Session("gs_CoFax") & "") <> "" Then
                    lblFax.Text = "Fax " & If(IsNumeric(Session("gs_CoFax")), Format(CDbl(Session("gs_CoFax")), "(###)-###-####"), Session("gs_CoFax"))
                End If
                lblPrintedOn.Text = "Printed on: " & Today

                ' Starts as the raw item ID. In employee or vendor view it is later replaced by
                ' the ID followed by the looked-up name.
                lblID.Text = Session("ItemID")


                Dim sSource As String = String.Empty
                Dim sShow As String = String.Empty
                sSource = Request.QueryString("Source")
                sShow = Request.QueryString("Show")
                ' Chooses the where-clause for every query on this page. WeekView copies the
                ' weekly clause, SimpleTE keeps whatever TC_Where already holds, and any other
                ' value, including a missing parameter, copies TCSV_Where.
                If sSource = "WeekView" Then
                    Session("TC_Where") = Session("TCWV_Where")
                ElseIf sSource <> "SimpleTE" Then
                    Session("TC_Where") = Session("TCSV_Where")
                End If


                ' Both the employee view and the vendor view look the ID up in the Employee table
                ' and join first and last name with a space.
                If sView = sEmpName Or sView = sVendorName Then
                    sSQL = "SELECT EmpFName + ' ' + EmpLName as ID FROM Employee WHERE EmployeeID='" & Replace(lblID.Text, "'", "''") & "'"
                    sEmpID = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    lblID.Text = Session("ItemID") & " " & sEmpID
                    If sView = sVendorName Then
                        lblEmpProj.Text = sVendorName
                        lblReportTitle.Text = sVendorName & " Time Records"
                    Else
                        lblEmpProj.Text = sEmpName
                        lblReportTitle.Text = sEmpName & " Time Records"
                    End If
                Else
                    lblProjName.Visible = True
                    lblProjName.Text = sProjName & " Name"
                    lblProjNameText.Visible = True
                    lblEmpProj.Text = sProjName
                    lblReportTitle.Text = sProjName & " Time Records"

                    ' The empty Catch leaves the project name blank if the lookup fails, rather
                    ' than aborting the report.
                    Try
                        sSQL = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(lblID.Text, "'", "''") & "'"
                        lblProjNameText.Text = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    Catch
                    End Try
                End If

                'Turn off sorting for joined fields
                Try
                    ' Clears the sort expression of column 9 only for the SQL provider. The empty
                    ' Catch also covers a grid with fewer columns than that.
                    If Session("gs_DataProvider") = "SQL" Then
                        gridTEPrint.Columns(9).SortExpression = ""
                    End If
                Catch
                End Try

                sSQL = Session("TC_Where") & Session("fs_OrderBy")

                If sView = sEmpName Or sView = sVendorName Then
                    ' Aliasing ProjectID or EmployeeID as ID lets one grid column show either
                    ' value. SortCommand maps the sort expression "ID" back to the real column.
                    sSQL = "SELECT TEDate, ProjectID as ID, ProjectName, ActivityID, TEDescription,aHours, TEOT, TEHours, TEMemo"
                    ' TEOther1 is selected only under the same flag that later adds its bound
                    ' column, so the column always has data to bind.
                    If Session("HasCustomField1") = "True" Then
                        sSQL = sSQL & ", TEOther1 "
                    End If
                    If sShow = "Time" Then
                        sSQL = sSQL & ", StartTime as StartTime, StopTime as StopTime "
                    End If
                    ' TC_Where is appended straight after the table name, so it must be a complete
                    ' WHERE clause. fs_OrderBy is appended verbatim and must carry its own ORDER
                    ' BY keyword, or be empty.
                    sSQL += "  FROM TimeEntry " & Session("TC_Where") & Session("fs_OrderBy") & ";"
                    gridTEPrint.Columns(2).SortExpression = "ProjectID"
                Else
                    sSQL = "SELECT TEDate, EmployeeID as ID,  ProjectName, ActivityID, TEDescription, aHours, TEOT,TEHours, TEMemo"
                    If Session("HasCustomField1") = "True" Then
                        sSQL = sSQL & ", TEOther1 "
                    End If
                    If sShow = "Time" Then
                        sSQL = sSQL & ", StartTime as StartTime, StopTime as StopTime "
                    End If
                    sSQL += "  FROM TimeEntry " & Session("TC_Where")

                    ' When the flag is False, the project view is narrowed to the signed-in user's
                    ' own EmployeeID; otherwise every employee's entries for the project are
                    ' shown.
                    If Session("giTERUDNUrTEs") = False Then        'Only one record - the user
                        Session("gs_EmpFilter") = "AND (EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') "
                    Else
                        Session("gs_EmpFilter") = "" 'Multiple Employees
                    End If

                    ' sFilter is reused in every SUM query below, so the totals cover the same
                    ' rows as the grid. It stays empty in employee or vendor view.
                    sFilter = Session("gs_EmpFilter")

                    sSQL += Session("gs_EmpFilter") & Session("fs_OrderBy") & ";"
                    gridTEPrint.Columns(2).SortExpression = "EmployeeID"
                    ' Column 7 is hidden only in the project view.
                    gridTEPrint.Columns(7).Visible = False
                End If

                dsPmtTot = New DataTable
                Dim cnGlobal As OleDbConnection = Session("cnGlobal")
                dsPmtTot = gf_GetDataTable(cnGlobal, sSQL, 0, 10, Session("MaximumRecords"), True)

                ' The grand total is queried separately from the grid data, so it is not limited
                ' by whatever row cap gf_GetDataTable applies.
                sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sFilter & ";"
                dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))

                ' When the sum comes back empty, no totals row is added and every summary label
                ' keeps its markup value.
                If dTotal <> "" Then
                    dTotal = FormatNumber(dTotal, Session("No_Decimals"))
                    ' The totals row is appended last and fills only aHours and TEHours; every
                    ' other field stays DBNull, which ItemDataBound handles for the time columns.
                    dRow = dsPmtTot.NewRow
                    dRow("aHours") = dTotal
                    sSQL = "SELECT SUM(TimeEntry.TEHours) FROM TimeEntry " & Session("TC_Where") & sFilter & ";"
                    sBHours = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))

                    If sBHours <> "" Then
                        dRow("TEHours") = sBHours
                    End If
                    dsPmtTot.Rows.Add(dRow)


                    lblTotalHrs.Text = dTotal

                    ' Overtime and regular hours split the same rows on TEOT being nonzero or
                    ' zero. An empty sum becomes "0" before formatting, so with No_Decimals = 2
                    ' the label reads "0.00".
                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEOT <> 0) " & sFilter & ";"
                    dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If dTotal = "" Then
                        dTotal = "0"
                    End If
                    dTotal = FormatNumber(dTotal, Session("No_Decimals"))
                    lblOTHrs.Text = dTotal

                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEOT = 0) " & sFilter & ";"
                    dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If dTotal = "" Then
                        dTotal = "0"
                    End If
                    dTotal = FormatNumber(dTotal, Session("No_Decimals"))
                    lblRegHrs.Text = dTotal

                    ' The billable and non-billable split works the same way on TEBill.
                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEBill <> 0) " & sFilter & ";"
                    dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If dTotal = "" Then
                        dTotal = "0"
                    End If
                    dTotal = FormatNumber(dTotal, Session("No_Decimals"))
                    lblBHours.Text = dTotal

                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEBill = 0) " & sFilter & ";"
                    dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If dTotal = "" Then
                        dTotal = "0"
                    End If
                    dTotal = FormatNumber(dTotal, Session("No_Decimals"))
                    lblNBHours.Text = dTotal
                End If
                'Add Custom Fields if True
                If Session("HasCustomField1") = "True" Then
                    ' The custom column is appended after the grid's declared columns, matching
                    ' the position of TEOther1 in the select list.
                    Dim bTemp As New Web.UI.WebControls.BoundColumn
                    bTemp.HeaderText = Session("LabelCustomField1")
                    bTemp.DataField = "TEOther1"
                    bTemp.Visible = True
                    gridTEPrint.Columns.Add(bTemp)
                End If
                ' The Start and End columns are added after the custom column, so they are always
                ' the last columns of the grid.
                If sShow = "Time" Then fp_AddStartEndColumns()
                gridTEPrint.DataSource = dsPmtTot
                gridTEPrint.DataBind()

            Catch ex As Exception
                ' The error text is written into the response and the rest of the page still
                ' renders.
                Response.Write("An Error Occurred while intializing report. Error: " & ex.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the same query as Page_Load, but with an ORDER BY taken from the clicked column.
    ''' The sort direction is kept in session between clicks.
    ''' </summary>
    Private Sub gridTEPrint_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTEPrint.SortCommand

        Dim dsPmtTot As DataTable
        Dim sEmpFilter, sOrderBy, sSQL As String
        Dim dTotal As String
        Dim sSortExpression As String
        sSQL = String.Empty
        dTotal = String.Empty

        Dim sView As String = Session("ViewBy")
        Dim sEmpName As String = Session("gs_Employee_CusLabels_0")
        Dim sProjName As String = Session("gs_Project_CusLabels_0")
        Dim sVendorName As String = Session("VNDRCustonLabel")

        sEmpFilter = ""
        Dim sShow As String = Request.QueryString("Show")
        sSortExpression = String.Empty
        sSortExpression = e.SortExpression.ToString()

        'Decide on sort expression
        If sSortExpression = "ID" Then          'Based on view
            ' "ID" is not a real TimeEntry column, so it is turned into ProjectID or EmployeeID to
            ' match the alias used by the current view.
            If sView = sEmpName Or sView = sVendorName Then
                sSortExpression = "ProjectID"
            Else
                sSortExpression = "EmployeeID"
            End If
        End If

        'Turn off sorting for joined fields
        Try
            If Session("gs_DataProvider") = "SQL" Then
                gridTEPrint.Columns(9).SortExpression = ""
            End If
        Catch
        End Try

        'Decide about ascending or descending
        If Session("fs_LastSortField") = sSortExpression Then      'Same field - 
            If Session("fs_LastSortOrder") = "ASC" Then          'Last order was ascending - make this one descending
                sOrderBy = sSortExpression & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                sOrderBy = sSortExpression & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            sOrderBy = sSortExpression & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If

        ' The field is stored so the next click can tell whether the same column was clicked
        ' again.
        Session("fs_LastSortField") = sSortExpression


        If sView = sEmpName Or sView = sVendorName Then
            sSQL = "SELECT TEDate, ProjectID as ID, ProjectName, ActivityID, TEDescription,aHours, TEOT, TEHours, TEMemo"
            If Session("HasCustomField1") = "True" Then
                sSQL = sSQL & ", TEOther1 "
            End If
            If sShow = "Time" Then
                sSQL = sSQL & ", StartTime as StartTime, StopTime as StopTime "
            End If
            ' Here the ORDER BY built above replaces the session fs_OrderBy. The employee and
            ' vendor view applies no employee filter.
            sSQL += "  FROM TimeEntry " & Session("TC_Where") & " ORDER BY " & sOrderBy & ";"
            gridTEPrint.Columns(2).SortExpression = "ProjectID"
        Else
            sSQL = "SELECT TEDate, EmployeeID as ID,  ProjectName, ActivityID, TEDescription, aHours, TEOT,TEHours, TEMemo"
            If Session("HasCustomField1") = "True" Then
                sSQL = sSQL & ", TEOther1 "
            End If
            If sShow = "Time" Then
                sSQL = sSQL & ", StartTime as StartTime, StopTime as StopTime "
            End If
            ' This is the same restriction as in Page_Load, rebuilt here because the filter
            ' decides which rows are listed and totalled.
            If Session("giTERUDNUrTEs") = False Then        'Only one record - the user
                Session("gs_EmpFilter") = " AND (EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') "
            Else
                Session("gs_EmpFilter") = ""
            End If
            sEmpFilter = Session("gs_EmpFilter")
            sSQL += "  FROM TimeEntry " & Session("TC_Where") & sEmpFilter & " ORDER BY " & sOrderBy & ";"
            gridTEPrint.Columns(2).SortExpression = "EmployeeID"
            gridTEPrint.Columns(7).Visible = False
        End If


        dsPmtTot = New DataTable
        Dim cnGlobal As OleDbConnection = Session("cnGlobal")
        dsPmtTot = gf_GetDataTable(cnGlobal, sSQL, 0, 10, Session("MaximumRecords"), True)
        ' The totals row here fills only aHours. Only the total, overtime and regular labels are
        ' recomputed; the billable labels keep their previous values.
        sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & ";"
        dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))

        If dTotal <> "" Then
            dTotal = FormatNumber(dTotal, Session("No_Decimals"))
            Dim dRow As DataRow
            dRow = dsPmtTot.NewRow
            dRow("aHours") = dTotal
            dsPmtTot.Rows.Add(dRow)
            lblTotalHrs.Text = dTotal

            ' The employee filter and the TEOT test are both AND-ed onto TC_Where, so their order
            ' does not change the result.
            sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & " AND (TEOT <> 0);"
            dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If dTotal = "" Then
                dTotal = "0"
            End If
            dTotal = FormatNumber(dTotal, Session("No_Decimals"))
            lblOTHrs.Text = dTotal

            sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & " AND (TEOT = 0);"
            dTotal = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If dTotal = "" Then
                dTotal = "0"
            End If
            dTotal = FormatNumber(dTotal, Session("No_Decimals"))
            lblRegHrs.Text = dTotal

        End If


        'Add Custom Fields if True
        If Session("HasCustomField1") = "True" Then
            Dim bTemp As New Web.UI.WebControls.BoundColumn
            bTemp.HeaderText = Session("LabelCustomField1")
            bTemp.DataField = "TEOther1"
            bTemp.Visible = True
            gridTEPrint.Columns.Add(bTemp)
        End If
        If sShow = "Time" Then fp_AddStartEndColumns()

        gridTEPrint.DataSource = dsPmtTot
        gridTEPrint.DataBind()


    End Sub

    ''' <summary>The Start and End columns of a card printed with its times (Show=Time), added
    ''' after the grid's own columns on every bind.</summary>
    Private Sub fp_AddStartEndColumns()
        Dim bStrtTime As New Web.UI.WebControls.BoundColumn
        Dim bEndTime As New Web.UI.WebControls.BoundColumn
        ' ItemDataBound finds these columns by matching the header texts "Start" and "End"
        ' case-insensitively, so changing these texts stops the time formatting.
        bStrtTime.HeaderText = "Start"
        bStrtTime.DataField = "StartTime"
        bStrtTime.ItemStyle.Width = Unit.Pixel(50)
        bStrtTime.Visible = True
        gridTEPrint.Columns.Add(bStrtTime)

        bEndTime.HeaderText = "End"
        bEndTime.DataField = "StopTime"
        bEndTime.ItemStyle.Width = Unit.Pixel(50)
        bEndTime.Visible = True
        gridTEPrint.Columns.Add(bEndTime)
    End Sub

    ''' <summary>
    ''' The header row is bound first and records where the time columns are; each data row then
    ''' converts its cells using those positions.
    ''' </summary>
    Private Sub gridTEPrint_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTEPrint.ItemDataBound
        Dim cnt As Integer

        If e.Item.ItemType = ListItemType.Header Then
            'Loop thru headers, find Start and End time index
            cnt = e.Item.Controls.Count
            ' Every control in a DataGrid item is a table cell, so the control count is used as
            ' the cell count. If two headers match, the last one wins.
            For intI As Integer = 0 To cnt - 1
                If e.Item.Cells(intI).Text.ToLower = "start" Then : indexStartTime = intI
                End If
                If e.Item.Cells(intI).Text.ToLower = "end" Then : indexStopTime = intI
                End If

            Next
        End If

        If e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.Item Then

            ' Cell 9's text is replaced by the result of mdlGProc.CRTF2Text. The index is fixed,
            ' so inserting a column before it changes which value is converted.
            e.Item.Cells(9).Text = mdlGProc.CRTF2Text(e.Item.Cells(9).Text)

            'bind Start and End time
            If Not indexStartTime = -1 Then
                ' A DBNull start time, as in the totals row, is passed as 0. When Show is not
                ' "Time" the index stays -1, so the StartTime field is never read.
                e.Item.Cells(indexStartTime).Text = ConvertToTimeFormat(If(Not IsDBNull(e.Item.DataItem("StartTime")), e.Item.DataItem("StartTime"), 0))
            End If
            If Not indexStopTime = -1 Then
                e.Item.Cells(indexStopTime).Text = ConvertToTimeFormat(If(Not IsDBNull(e.Item.DataItem("StopTime")), e.Item.DataItem("StopTime"), 0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a value whose integer part is the hour and whose fraction is hundredths of an hour
    ''' into 12-hour text; 13.5 gives "1:30 PM".
    ''' </summary>
    Function GetTime(ByVal stime As String)
        '-- Local variables.
        Dim strTime As String
        Dim dbHour As Short
        Dim strAMPM As String
        Dim dbMinutes As Short
        Dim strMinutes As String

        Dim dbTime As Double

        ' The string is converted implicitly to Double, so non-numeric text throws here.
        dbTime = stime

        '-- Convert to hour and minutes.
        dbHour = Math.Floor(dbTime)
        dbMinutes = System.Math.Round((dbTime - dbHour) * 100)

        '-- Convert to 12 h format.
        strAMPM = "AM"
        ' 13 becomes 1 PM, 12 stays 12 PM, 0 becomes 12 AM, and hours 1 to 11 stay AM.
        If dbHour > 12 Then
            dbHour = dbHour - 12
            strAMPM = "PM"
        ElseIf dbHour = 12 Then
            strAMPM = "PM"
        ElseIf dbHour = 0 Then
            dbHour = 12
        End If

        '-- Convert hundredths of an hour to minutes.
        dbMinutes = 0.6 * dbMinutes
        ' Single-digit minutes get a leading zero, so 4 is shown as "04".
        If dbMinutes < 10 Then
            strMinutes = "0" & dbMinutes.ToString
        Else
            strMinutes = dbMinutes.ToString
        End If

        '-- Form the time string.
        strTime = dbHour.ToString & ":" & strMinutes & " " & strAMPM

        '-- Return the time string.
        Return strTime
    End Function

End Class
