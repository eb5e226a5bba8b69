Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Public Class wbfrmPrintTC
    Inherits System.Web.UI.Page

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sSQL, sEmpFilter, sScalar, sSource As String
        Dim dt As DataTable
        Dim drNew As DataRow
        Dim bcField As BoundColumn
        Dim sViewBy As String = Session("ViewBy")
        Dim sEmpCustomLabel As String = Session("gs_Employee_CusLabels_0")
        Dim sProjectCustomLabel As String = Session("gs_Project_CusLabels_0")
        Dim sVendorCustomLabel As String = Session("VNDRCustonLabel")
        Dim sAdditionalWhere As String
        sEmpFilter = ""

        ' Only the first request builds the report. Sort postbacks rebuild the SQL and the data in
        ' SortCommand.
        If Not Page.IsPostBack Then
            Try
                sSource = Request.QueryString("Source")
                'Right now, TimeCodes can be called from WeekView, SimpleView or TimeCodeView.  Depending on where it
                'is called we have a different WHERE condition stored in the session which we set as the TC_Where here.
                If sSource = "WeekView" Then
                    ' Any other Source value, including a missing one, falls through to the
                    ' TCSV_Where filter.
                    Session("TC_Where") = Session("TCWV_Where")
                ElseIf sSource = "SimpleTE" Then
                    Session("TC_Where") = Session("TCST_Where")
                Else
                    Session("TC_Where") = Session("TCSV_Where")
                End If

                lnkShowMemos.Attributes.Add("href", "javascript:PrintTEReport('" & ScriptUrlLiteral(sSource) & "','TC2')")
                ' "&Show=Time" is added after encoding so it stays raw and becomes part of the
                ' query string passed to PrintTEReport.
                lnkShowMemoswithTime.Attributes.Add("href", "javascript:PrintTEReport('" & ScriptUrlLiteral(sSource) & "&Show=Time','TC2')")
                'Header Info for the report
                lblCoName.Text = Session("gs_CoName")
                lblAddress.Text = Session("gs_CoAddress")
                lblCity.Text = Session("gs_CoCity") & ", " & Session("gs_CoState") & " " & Session("gs_CoZip")

                If Trim(Session("gs_CoPhone") & "") <> "" Then
                    ' A phone of digits only, such as 2125550100, formats as (212)-555-0100; any
                    ' other text is shown as stored.
                    lblPhone.Text = "Tel: " & If(IsNumeric(Session("gs_CoPhone")), Format(CDbl(Session("gs_CoPhone")), "(###)-###-####"), Session("gs_CoPhone"))
                End If

                If Trim(Session("gs_CoFax") & "") <> "" Then
                    lblFax.Text = "Fax " & If(IsNumeric(Session("gs_CoFax")), Format(CDbl(Session("gs_CoFax")), "(###)-###-####"), Session("gs_CoFax"))
                End If

                lblPrintedOn.Text = "Printed on: " & Today

                lblID.Text = Session("ItemID")
                ' Both the Employee and the Vendor view resolve the ID name from the Employee
                ' table.
                If (sViewBy = sEmpCustomLabel) Or (sViewBy = sVendorCustomLabel) Then
                    ' Single quotes are doubled so the ID stays inside the SQL string literal.
                    sSQL = "SELECT EmpFName + ' ' + EmpLName as ID FROM Employee WHERE EmployeeID='" & Replace(lblID.Text, "'", "''") & "'"
                    sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    lblID.Text = Session("ItemID") & " " & sScalar
                    If (sViewBy = sVendorCustomLabel) Then
                        lblEmpProj.Text = sVendorCustomLabel
                        lblReportTitle.Text = sVendorCustomLabel & " Time Records"
                    Else
                        lblEmpProj.Text = sEmpCustomLabel
                        lblReportTitle.Text = sEmpCustomLabel & " Time Records"
                    End If

                Else 'Viewing By Tasks
                    lblProjName.Visible = True
                    'change label text for project name....it is visible only for task view
                    'saw the changes in the task view option
                    lblProjName.Text = sProjectCustomLabel & " Name"
                    lblProjNameText.Visible = True
                    lblEmpProj.Text = sProjectCustomLabel
                    lblReportTitle.Text = sProjectCustomLabel & " Time Records"

                    'fetch the project name....I can see the project name in the table
                    Try
                        sSQL = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(lblID.Text, "'", "''") & "'"
                        ' A failed lookup is swallowed, leaving the project name blank while the
                        ' rest of the report still builds.
                        lblProjNameText.Text = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    Catch
                        'ProjectID is empty for this task view.
                    End Try
                End If

                sAdditionalWhere = ""
                If Not Session("CalledFromInvoiceDetails") Is Nothing Then
                    If Session("CalledFromInvoiceDetails") = True Then
                        'Called from InvoiceDetails...get the FullWhere and JOIN TransactionTable
                        sAdditionalWhere = "INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID " & Session("TC_Where")
                        ' This overwrites the stored filter with the JOIN prefix. SortCommand
                        ' reads Session("TC_Where") again, so sorting keeps the invoice join. The
                        ' reset from the view-specific filter above runs first on each load, so
                        ' the join is never added twice.
                        Session("TC_Where") = sAdditionalWhere
                    End If
                End If
                'The SELECT statement depends on whether the ViewBy option is set to Employee / Vendor OR Projects

                If (sViewBy = sEmpCustomLabel) Or (sViewBy = sVendorCustomLabel) Then
                    sSQL = "SELECT TEDate, TimeEntry.ProjectID as ID, ProjectName, TimeEntry.ActivityID, TEDescription,aHours, TEOT"
                    If Session("HasCustomField1") = "True" Then
                        sSQL = sSQL & ", TEOther1 "
                    End If

                    sSQL = sSQL & "  FROM TimeEntry " & Session("TC_Where") & Session("fs_OrderBy") & ";"

                    'Also change the SortExpression property for the first column to ProjectID so that
                    'sorting works ok.
                    gridTEPrint.Columns.Item(1).SortExpression = "ProjectID"
                Else 'For Project view, name the 2nd column as "EmployeeID"

                    sSQL = "SELECT TEDate, TimeEntry.EmployeeID as ID,  ProjectName, TimeEntry.ActivityID, TEDescription, aHours, TEOT"
                    If Session("HasCustomField1") = "True" Then
                        sSQL = sSQL & ", TEOther1 "
                    End If

                    sSQL = sSQL & "  FROM TimeEntry " & Session("TC_Where")

                    'Change where condition if we are ViewingBy Employee and NOT Showing All
                    If Session("giTERUDNUrTEs") = False Then
                        ' This limits project-view rows and totals to the current user. The same
                        ' filter is rebuilt in SortCommand so sorted results match.
                        Session("gs_EmpFilter") = " AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                    Else
                        Session("gs_EmpFilter") = ""
                    End If
                    sEmpFilter = Session("gs_EmpFilter")

                    sSQL = sSQL & Session("gs_EmpFilter") & Session("fs_OrderBy") & ";"

                    'Also change the SortExpression property for the first column to EmpID so that
                    'sorting works ok.
                    gridTEPrint.Columns.Item(1).SortExpression = "EmployeeID"
                    ' Column indexes refer to the grid's declared columns. Inserting a column
                    ' ahead of them shifts which one is hidden or re-keyed.
                    gridTEPrint.Columns.Item(5).Visible = False
                End If

                'Fill the datagrid with the dataset which contains the TimeEntry datarows
                dt = New DataTable
                ' The row cap comes from Session("MaximumRecords"). The SUM queries are not
                ' capped, so the totals can cover more rows than are listed.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), True)

                'The TC_Where is specific to each view and has the Date condition added from the user select dates.
                sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & ";"
                sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                ' When the total sum comes back empty, no total row is added and none of the five
                ' hour labels is set. The sub-totals below are only queried when a total exists.
                If sScalar <> "" Then

                    'Add the total row to the DataView and Bind the DG to it.
                    sScalar = FormatNumber(sScalar, Session("No_Decimals"))
                    ' The total is appended as an extra data row with only aHours filled, so it is
                    ' always the last grid row. Sorting re-queries and re-appends it, which keeps
                    ' it last.
                    drNew = dt.NewRow()
                    drNew("aHours") = sScalar
                    dt.Rows.Add(drNew)

                    lblTotalHrs.Text = sScalar

                    ' Session("TC_Where") must already contain a WHERE clause, since these
                    ' conditions are appended with AND.
                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEOT <> 0) " & sEmpFilter & ";"
                    sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    ' An empty sub-total shows as 0 rather than blank. The OT and regular sums,
                    ' and the billable and non-billable sums, partition the total only where TEOT
                    ' and TEBill are never NULL.
                    If sScalar = "" Then sScalar = "0"
                    sScalar = FormatNumber(sScalar, Session("No_Decimals"))
                    lblOTHrs.Text = sScalar

                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEOT = 0) " & sEmpFilter & ";"
                    sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If sScalar = "" Then sScalar = "0"
                    sScalar = FormatNumber(sScalar, Session("No_Decimals"))
                    lblRegHrs.Text = sScalar

                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEBill <> 0) " & sEmpFilter & ";"
                    sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If sScalar = "" Then sScalar = "0"
                    sScalar = FormatNumber(sScalar, Session("No_Decimals"))
                    lblBHours.Text = sScalar

                    sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & " AND (TEBill = 0) " & sEmpFilter & ";"
                    sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                    If sScalar = "" Then sScalar = "0"
                    sScalar = FormatNumber(sScalar, Session("No_Decimals"))
                    lblNBHours.Text = sScalar
                End If

                'Add the Custom1 data column if the data exists
                If Session("HasCustomField1") = "True" Then
                    bcField = New BoundColumn
                    bcField.HeaderText = Session("LabelCustomField1")
                    bcField.DataField = "TEOther1"
                    bcField.Visible = True
                    ' The column is only added when TEOther1 is part of the SELECT. Otherwise
                    ' binding to that field would fail.
                    gridTEPrint.Columns.Add(bcField)
                End If

                gridTEPrint.DataSource = dt
                gridTEPrint.DataBind()
            Catch ex As Exception
                ' On any failure only the message is written, and the grid is left unbound.
                Response.Write("An Error Occurred while intializing report. Error: " & ex.Message)
            End Try

        End If
    End Sub


    'Encodes a value for use inside a single-quoted string literal of a javascript: URL.
    Private Shared Function ScriptUrlLiteral(ByVal sValue As String) As String
        ' Nothing becomes an empty string, so the href still forms a valid call.
        If sValue Is Nothing Then Return ""
        ' JavaScriptStringEncode escapes quotes and backslashes for the script literal.
        ' EscapeDataString then percent-encodes that result, because the browser URL-decodes a
        ' javascript: href before running it. Reversing the order would let decoding undo the
        ' script escaping.
        Return Uri.EscapeDataString(System.Web.HttpUtility.JavaScriptStringEncode(sValue))
    End Function

    Private Sub gridTEPrint_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTEPrint.SortCommand
        Dim dt As DataTable
        Dim sSQL, sScalar, sEmpFilter, sNewSort, sCurSort As String
        Dim drNew As DataRow
        Dim bcField As BoundColumn
        Dim sViewBy As String = Session("ViewBy")
        Dim sEmpCustomLabel As String = Session("gs_Employee_CusLabels_0")
        Dim sProjectCustomLabel As String = Session("gs_Project_CusLabels_0")
        Dim sVendorCustomLabel As String = Session("VNDRCustonLabel")
        sEmpFilter = ""

        'Get the new SortExpression property and use it to generate new SQL statement adding the
        'new ORDER BY expression to it.
        'Get current sort expression and switch it from ASC to DESC.
        'Save the new order by expression in the Session("fs_LastSortOrder") variable.
        'This SHOULD have been stored as a property of the DG but the DG loses all properties
        'during postbacks and so doesn't help.  (Viewstate now has to be enabled).
        sCurSort = e.SortExpression.ToString

        'The ID column sorts by ProjectID when Viewing By Employee or Vendor,
        'otherwise by EmployeeID.
        If sCurSort = "ID" Then
            If (sViewBy = sEmpCustomLabel) Or (sViewBy = sVendorCustomLabel) Then
                sCurSort = "ProjectID"
            Else
                sCurSort = "EmployeeID"
            End If
        End If

        ' Repeated clicks on the same field alternate between ASC and DESC based on
        ' fs_LastSortOrder. A different field always starts ASC.
        If Session("fs_LastSortField") = sCurSort Then
            If Session("fs_LastSortOrder") = "ASC" Then
                sNewSort = sCurSort & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                sNewSort = sCurSort & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            sNewSort = sCurSort & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If
        Session("fs_LastSortField") = sCurSort

        'Same Code as Page Load
        'The SELECT statement depends on whether the ViewBy option is set to Employee/Vendor OR Projects
        'The 2nd column header title is set to either Employee ID/Vendor ID or Project ID
        If (sViewBy = sEmpCustomLabel) Or (sViewBy = sVendorCustomLabel) Then
            sSQL = "SELECT TEDate, ProjectID as ID, ProjectName, ActivityID, TEDescription,aHours, TEOT"
            If Session("HasCustomField1") = "True" Then
                sSQL = sSQL & ", TEOther1 "
            End If
            ' The sort order replaces Session("fs_OrderBy") for this request only. The session
            ' value itself is not changed.
            sSQL = sSQL & "  FROM TimeEntry " & Session("TC_Where") & " ORDER BY " & sNewSort & ";"

            'Also change the SortExpression property for the first column to ProjectID so that
            'sorting works ok.
            gridTEPrint.Columns.Item(1).SortExpression = "ProjectID"
        Else 'For Project view, name the 2nd column as "EmployeeID"

            sSQL = "SELECT TEDate, EmployeeID as ID,  ProjectName, ActivityID, TEDescription, aHours, TEOT"
            If Session("HasCustomField1") = "True" Then
                sSQL = sSQL & ", TEOther1 "
            End If

            'Change where condition if we are ViewingBy Employee and NOT Showing All
            If Session("giTERUDNUrTEs") = False Then
                Session("gs_EmpFilter") = " AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            Else
                Session("gs_EmpFilter") = ""
            End If
            sEmpFilter = Session("gs_EmpFilter")

            sSQL = sSQL & "  FROM TimeEntry " & Session("TC_Where") & sEmpFilter & " ORDER BY " & sNewSort & ";"

            'Also change the SortExpression property for the first column to EmpID so that
            'sorting works ok.
            gridTEPrint.Columns.Item(1).SortExpression = "EmployeeID"
            gridTEPrint.Columns.Item(5).Visible = False
        End If

        'Fill a datatable the with the dataset which contains datarows 
        dt = New DataTable
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), True)

        'The TC_Where is specific to each view and has the Date condition added from the user select dates.
        sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & ";"
        sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        If sScalar <> "" Then

            'Add the total row to the DataView and Bind the DG to it.
            sScalar = FormatNumber(sScalar, Session("No_Decimals"))
            drNew = dt.NewRow()
            drNew("aHours") = sScalar
            dt.Rows.Add(drNew)

            lblTotalHrs.Text = sScalar

            ' The AND order differs from Page_Load, but both are plain conjunctions, so the sums
            ' are the same.
            sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & " AND (TEOT <> 0);"
            sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If sScalar = "" Then sScalar = "0"
            sScalar = FormatNumber(sScalar, Session("No_Decimals"))
            lblOTHrs.Text = sScalar

            sSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry " & Session("TC_Where") & sEmpFilter & " AND (TEOT = 0);"
            sScalar = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If sScalar = "" Then sScalar = "0"
            sScalar = FormatNumber(sScalar, Session("No_Decimals"))
            lblRegHrs.Text = sScalar

        End If

        'Add the Custom1 data column if the data exists
        If Session("HasCustomField1") = "True" Then
            bcField = New BoundColumn
            bcField.HeaderText = Session("LabelCustomField1")
            bcField.DataField = "TEOther1"
            bcField.Visible = True
            gridTEPrint.Columns.Add(bcField)
        End If

        gridTEPrint.DataSource = dt
        gridTEPrint.DataBind()

    End Sub
End Class
