' Builds a printable expense-log report for one selected employee, vendor/customer or project,
' using values that other pages left in the session. On the first request Page_Load fills the
' company header, looks up the selected item's display name and queries ExpenseLog with the stored
' WHERE clause, filter and order. It then runs two SUM queries and binds the rows plus a totals
' row to gridELPrint. A header click goes to gridELPrint_SortCommand, which checks the clicked
' expression with IsGridSortExpression, rebuilds the same query with its own ORDER BY and rebinds.
' Both paths write gs_EmpFilter to the session and read ViewBy, EL_Where, cnGlobal,
' gs_DataProvider and No_Decimals.
Imports System.Web.UI
Imports System.Web.UI.WebControls


Public Class wbfrmPrintEL2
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


    ''' <summary>
    ''' Runs the report once, on the first request; sort clicks are postbacks and rebind the grid in
    ''' gridELPrint_SortCommand.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ViewBy As String = Session("ViewBy")
        Dim gs_Employee_CusLabels_0 As String = Session("gs_Employee_CusLabels_0")
        Dim gs_Project_CusLabels_0 As String = Session("gs_Project_CusLabels_0")
        Dim VndrCstButtonCaption As String = Session("VNDRCustonLabel")
        Dim sEmpFilter As String = ""
        ' PNumFormat feeds the non-SQL FORMAT calls; commas become dots, so "#,##0.00" turns into
        ' "#.##0.00".
        Dim PNumFormat As String = gs_NumberFormat.Replace(",", ".")
        If Not Page.IsPostBack Then
            Try
                'Source 
                Dim source As String = Request.QueryString("Source")
                ' When Source is SimpleEL, the simple list's criteria replace EL_Where, so both
                ' the row query and the two total queries below use that filter.
                If source = "SimpleEL" Then
                    Session("EL_Where") = Session("ELST_Where")
                End If
                lblCoName.Text = Session("gs_CoName")
                lblAddress.Text = Session("gs_CoAddress")
                lblCity.Text = Session("gs_CoCity") & ", " & Session("gs_CoState") & " " & Session("gs_CoZip")
                Dim dCoNumber As Double
                ' Appending "" turns a missing session value into an empty string, so Trim does
                ' not fail; an empty phone leaves lblPhone as it is.
                If Trim((Session("gs_CoPhone") & "")) <> "" Then
                    ' A number such as 5551234567 shows as (555)-123-4567; text that cannot be
                    ' read as a number is shown as stored.
                    If Double.TryParse(CStr(Session("gs_CoPhone")), dCoNumber) Then
                        lblPhone.Text = "Tel: " & Format(dCoNumber, "(###)-###-####")
                    Else
                        lblPhone.Text = "Tel: " & CStr(Session("gs_CoPhone"))
                    End If
                End If
                If Trim((Session("gs_CoFax") & "")) <> "" Then
                    ' Follows the phone rule: a numeric fax gets the (###)-###-#### mask and other
                    ' text is shown as stored, after "Fax " with no colon.
                    If Double.TryParse(CStr(Session("gs_CoFax")), dCoNumber) Then
                        lblFax.Text = "Fax " & Format(dCoNumber, "(###)-###-####")
                    Else
                        lblFax.Text = "Fax " & CStr(Session("gs_CoFax"))
                    End If
                End If
                ' Today is turned into text by the current culture's short date format.
                lblPrintedOn.Text = "Printed on: " & CType(Today, String)

                'Show Provided ID or NAME
                lblID.Text = CType(Session("ItemID"), String)

                Dim sqlString As String

                ' Either the employee label or the vendor/customer label means the item is an
                ' employee ID; any other ViewBy value is treated as a project.
                If ViewBy = gs_Employee_CusLabels_0 Or ViewBy = VndrCstButtonCaption Then
                    ' Single quotes in the ID are doubled so the value stays inside the SQL string
                    ' literal.
                    sqlString = "SELECT EmpFName + ' ' + EmpLName as ID FROM Employee WHERE EmployeeID='" & Replace(Me.lblID.Text, "'", "''") & "'"
                    Dim ProjNameText As String = gf_ExecuteQueryScalar(sqlString, CType(Session("cnGlobal"), OleDbConnection))

                    ' The label shows the ID and then the looked-up name; an empty lookup leaves
                    ' just the ID and a space.
                    lblID.Text = Session("ItemID") & " " & ProjNameText

                    If ViewBy = VndrCstButtonCaption Then
                        lblEmpProj.Text = VndrCstButtonCaption
                        lblReportTitle.Text = VndrCstButtonCaption & " Expense Records"
                    Else
                        lblEmpProj.Text = gs_Employee_CusLabels_0
                        lblReportTitle.Text = gs_Employee_CusLabels_0 & " Expense Records"
                    End If
                Else
                    lblProjName.Visible = True
                    lblProjName.Text = gs_Project_CusLabels_0 & " Name"
                    lblProjNameText.Visible = True
                    lblEmpProj.Text = gs_Project_CusLabels_0
                    lblReportTitle.Text = gs_Project_CusLabels_0 & " Expense Records"

                    ' A failed project-name lookup is swallowed, so lblProjNameText stays empty
                    ' and the report still renders.
                    Try
                        sqlString = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(Me.lblID.Text, "'", "''") & "'"
                        Me.lblProjNameText.Text = gf_ExecuteQueryScalar(sqlString, CType(Session("cnGlobal"), OleDbConnection))
                    Catch ex As Exception
                    End Try
                End If


                ' With the SQL provider, clearing column 9's SortExpression removes it from
                ' sorting, and IsGridSortExpression will then reject it too; an out-of-range index
                ' is ignored.
                Try
                    If Session("gs_DataProvider") = "SQL" Then 'SQL
                        gridELPrint.Columns(9).SortExpression = ""
                    End If
                Catch ex As Exception
                End Try

                ' The criteria follow "FROM ExpenseLog" directly and gs_EmpFilter begins with AND,
                ' so EL_Where must hold a complete WHERE clause.
                Dim sCriteria As String = Session("EL_Where")
                If ViewBy = gs_Employee_CusLabels_0 Or ViewBy = VndrCstButtonCaption Then ' Source = EMPLOYEE
                    ' The employee/vendor view lists each row's ProjectID and the project view
                    ' lists its EmployeeID; both are aliased ID so the grid binds one field name.
                    sqlString = "SELECT ELDate, ExpenseLog.ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, "
                    If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
                        ' Reimbursable amount: with Reimbursable -1, ELUnits 2, ELCost 10 and
                        ' ELPaid 0 this gives -1*-1*2*10*ABS(1-0) = 20; ELPaid of 1 or -1 makes
                        ' ABS(1-1) = 0, so paid rows give 0. The value is cast to DECIMAL(14,4)
                        ' and then rounded to No_Decimals places.
                        sqlString += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        sqlString += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo FROM ExpenseLog " & sCriteria
                    Else
                        ' Other providers get the same formula passed through FORMAT with
                        ' PNumFormat, so the column comes back as formatted text and is not
                        ' rounded numerically.
                        sqlString += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & PNumFormat & "') as ELReimbAmt, ELMarkUp, "
                        sqlString = sqlString & " FORMAT(ExpenseLog.ELchgAmt,'" & PNumFormat & "') as ElchgAmt , ELMemo FROM ExpenseLog " & sCriteria
                    End If
                Else ' Source = PROJECT
                    sqlString = "SELECT ELDate, ExpenseLog.EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "
                    If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
                        sqlString += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        sqlString += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo  FROM ExpenseLog " & sCriteria
                    Else
                        sqlString += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & PNumFormat & "') as ELReimbAmt, ELMarkUp, "
                        sqlString = sqlString & " FORMAT(ExpenseLog.ELchgAmt,'" & PNumFormat & "') as ElchgAmt , ELMemo  FROM ExpenseLog " & sCriteria
                    End If

                End If

                'REMOVE PARENTHESES BETWEEN OR CLAUSES AND REPLACE WITH A FILTER
                If Session("giELReadAllEmpData") = False Then
                    ' Users without read-all rights see only their own rows; the user ID is
                    ' quote-doubled like the item ID.
                    Session("gs_EmpFilter") = "AND (ExpenseLog.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                Else
                    Session("gs_EmpFilter") = ""
                End If
                sEmpFilter = Session("gs_EmpFilter")
                ' The filter goes after the criteria and fs_OrderByEL after that, so fs_OrderByEL
                ' must be a full ORDER BY clause or empty.
                sqlString = sqlString & " " & Session("gs_EmpFilter") & " " & Session("fs_OrderByEL") & ";"

                Dim dtQE As New DataTable

                dtQE = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sqlString, 0, 10, CInt(Session("MaximumRecords")), True)

                'get the grid TotalValue
                If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
                    ' The total uses the same criteria and employee filter but no ordering, and it
                    ' does not take the MaximumRecords value passed to gf_GetDataTable.
                    sqlString = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                Else
                    sqlString = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & PNumFormat & "')) FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                End If

                Dim tv As String = gf_ExecuteQueryScalar(sqlString, CType(Session("cnGlobal"), OleDbConnection))

                Dim oRowElchgAmt As DataRow
                ' NewRow gives the totals row the same columns as the result; it is added after
                ' the data rows, so it binds as the grid's last row.
                oRowElchgAmt = dtQE.NewRow

                ' An empty result leaves the total cell blank; otherwise FormatNumber applies
                ' No_Decimals, so 1234.5 with 2 decimals becomes "1,234.50" under en-US settings.
                If tv <> "" Then
                    tv = FormatNumber(tv, CInt(Session("No_Decimals")))
                    oRowElchgAmt.Item("ELchgAmt") = tv
                End If
                'get the grid TotalValue
                If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
                    ' The reimbursement total repeats the per-row formula, casting to
                    ' DECIMAL(14,2) before rounding to No_Decimals.
                    sqlString = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,2))," & Session("No_Decimals") & ")) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                Else
                    sqlString = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & PNumFormat & "')) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & sEmpFilter & ";"
                End If

                tv = gf_ExecuteQueryScalar(sqlString, CType(Session("cnGlobal"), OleDbConnection))

                If tv <> "" Then
                    tv = FormatNumber(tv, CInt(Session("No_Decimals")))
                    oRowElchgAmt.Item("ELReimbAmt") = tv
                End If

                ' The description cell carries HTML, so the totals row shows a bold, right-aligned
                ' label beside the sums.
                oRowElchgAmt.Item("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
                dtQE.Rows.Add(oRowElchgAmt)

                gridELPrint.DataSource = dtQE
                gridELPrint.DataBind()

            Catch ex As Exception
                ' Any failure is written into the page and the grid is left unbound.
                Response.Write("An Error Occurred while intializing report. Error: " & ex.Message)
            End Try
        End If 'ispostback
    End Sub

    ''' <summary>
    ''' Only Item and AlternatingItem rows reach CRTF2Text, which includes the totals row; header
    ''' and footer cells are left as they are.
    ''' </summary>
    Private Sub gridELPrint_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridELPrint.ItemDataBound
        If (e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item) Then
            e.Item.Cells(9).Text = CRTF2Text(e.Item.Cells(9).Text)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds and rebinds the whole report in the order of the clicked column, repeating
    ''' Page_Load's row and total queries.
    ''' </summary>
    Protected Sub gridELPrint_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridELPrint.SortCommand
        Dim ViewBy As String = Session("ViewBy")
        Dim gs_Employee_CusLabels_0 As String = Session("gs_Employee_CusLabels_0")
        Dim gs_Project_CusLabels_0 As String = Session("gs_Project_CusLabels_0")
        Dim VndrCstButtonCaption As String = Session("VNDRCustonLabel")
        Dim PNumFormat As String = gs_NumberFormat.Replace(",", ".")

        Dim dtQE As DataTable
        Dim sFieldQ As String
        Dim sOrderQ As String
        Dim sSqlQ As String
        Dim sSortExp As String = e.SortExpression.ToString

        Try
            If Session("gs_DataProvider") = "SQL" Then 'SQL
                gridELPrint.Columns(9).SortExpression = ""
            End If
        Catch ex As Exception

        End Try
        ' The clicked expression goes straight into ORDER BY, so only text equal to some column's
        ' SortExpression is accepted; anything else leaves the grid as it is.
        If Not IsGridSortExpression(sSortExp) Then
            Exit Sub
        End If
        'REMOVE the units times cost for reimbursable ( the value saved to the database is not correct because the number of decimals varies)
        If sSortExp = "ELReimbAmt" Then
            sSortExp = "(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)))"
        End If
        ' The ID alias is replaced by the real column for the current view: ProjectID for
        ' employee/vendor, EmployeeID for project.
        If sSortExp = "ID" Then
            If ViewBy = gs_Employee_CusLabels_0 Or ViewBy = VndrCstButtonCaption Then
                sSortExp = "ExpenseLog.ProjectID"
            Else
                sSortExp = "ExpenseLog.EmployeeID"
            End If

        End If
        ' Clicking the same field again flips the direction, and a new field starts ascending:
        ' ELDate gives ASC, ELDate again gives DESC, then ELCost gives ASC.
        If Session("fs_LastSortField") = sSortExp Then
            If Session("fs_LastSortOrder") = "ASC" Then
                sOrderQ = sSortExp & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                sOrderQ = sSortExp & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            sOrderQ = sSortExp & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If
        ' The mapped expression is stored, so a later click on column 1, whose SortExpression is
        ' set below to the same text, matches it and toggles.
        Session("fs_LastSortField") = sSortExp


        ' gs_EmpFilter is recomputed here because this postback does not run Page_Load's query
        ' code.
        If Session("giELReadAllEmpData") = False Then
            Session("gs_EmpFilter") = "AND (ExpenseLog.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
        Else
            Session("gs_EmpFilter") = ""
        End If

        'REMOVE PARENTHESES BETWEEN OR CLAUSES AND REPLACE WITH A FILTER

        If ViewBy = gs_Employee_CusLabels_0 Or ViewBy = VndrCstButtonCaption Then ' Source = EMPLOYEE (customer name if applicable)
            sFieldQ = "SELECT ELDate, ExpenseLog.ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, "
            If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
                sFieldQ += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                sFieldQ += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo FROM ExpenseLog "
            Else
                sFieldQ += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & PNumFormat & "') as ELReimbAmt, ELMarkUp, "
                sFieldQ = sFieldQ & " FORMAT(ExpenseLog.ELchgAmt,'" & PNumFormat & "') as ElchgAmt , ELMemo FROM ExpenseLog "
            End If

            ' fs_OrderByEL is not used here; the ORDER BY comes only from sOrderQ, and
            ' fs_OrderByEL is left unchanged.
            sFieldQ = sFieldQ & Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & sOrderQ & ";"

            ' Column 1 now carries the real column name, so later header clicks send
            ' ExpenseLog.ProjectID, which still passes IsGridSortExpression and needs no ID mapping.
            gridELPrint.Columns(1).SortExpression = "ExpenseLog.ProjectID"
        Else
            sFieldQ = "SELECT ELDate, ExpenseLog.EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "
            If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
                sFieldQ += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                sFieldQ += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt , ELMemo  FROM ExpenseLog "
            Else
                sFieldQ += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & PNumFormat & "') as ELReimbAmt, ELMarkUp, "
                sFieldQ = sFieldQ & " FORMAT(ExpenseLog.ELchgAmt,'" & PNumFormat & "') as ElchgAmt , ELMemo  FROM ExpenseLog "
            End If

            sFieldQ = sFieldQ & Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & sOrderQ & ";"

            ' Same as the employee branch: column 1 now carries EmployeeID, so a later click
            ' passes validation and needs no ID mapping.
            gridELPrint.Columns(1).SortExpression = "ExpenseLog.EmployeeID"
        End If


        dtQE = New DataTable

        dtQE = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sFieldQ, 0, 10, CInt(Session("MaximumRecords")), True)
        'get the grid TotalValue
        If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
            ' Totals are built just as in Page_Load and do not depend on the sort order, so they
            ' stay the same after sorting.
            sSqlQ = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            sSqlQ = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & PNumFormat & "')) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If

        Dim tv As String = gf_ExecuteQueryScalar(sSqlQ, CType(Session("cnGlobal"), OleDbConnection))
        Dim oRow As DataRow
        oRow = dtQE.NewRow


        If tv <> "" Then
            tv = FormatNumber(tv, CInt(Session("No_Decimals")))
            oRow.Item("ELchgAmt") = tv
        End If
        'get the grid TotalValue
        If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then 'SQL
            sSqlQ = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,2))," & Session("No_Decimals") & ")) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            sSqlQ = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & PNumFormat & "')) as ELSumReimbAmt FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If

        tv = gf_ExecuteQueryScalar(sSqlQ, CType(Session("cnGlobal"), OleDbConnection))

        If tv <> "" Then
            tv = FormatNumber(tv, CInt(Session("No_Decimals")))
            oRow.Item("ELReimbAmt") = tv
        End If

        oRow.Item("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
        ' Added after the ordered rows, the totals row stays at the bottom whatever the sort
        ' direction.
        dtQE.Rows.Add(oRow)

        gridELPrint.DataSource = dtQE
        gridELPrint.DataBind()

    End Sub

    ''' <summary>
    ''' Returns True only when sortExp matches, ignoring case, the SortExpression of some grid
    ''' column; Nothing or an empty string returns False, so a column whose SortExpression was
    ''' cleared can never match.
    ''' </summary>
    Private Function IsGridSortExpression(ByVal sortExp As String) As Boolean
        If String.IsNullOrEmpty(sortExp) Then Return False
        For Each col As DataGridColumn In gridELPrint.Columns
            If String.Equals(col.SortExpression, sortExp, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

End Class
