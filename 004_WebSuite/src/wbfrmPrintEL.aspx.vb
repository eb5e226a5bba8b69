Option Explicit On

Imports System.Data.OleDb

Partial Public Class wbfrmPrintEL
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
        Dim lacSelect As DataTable
        Dim dr As DataRow
        Dim strSQL As String
        Dim strLastLogin As String
        Dim strCurrentViewBy As String = CStr(Session("ViewBy"))
        Dim sCustLabel1 As String = CStr(Session("gs_Employee_CusLabels_0"))
        Dim sCustLabel2 As String = CStr(Session("gs_Project_CusLabels_0"))
        Dim sCustLabelV As String = CStr(Session("VNDRCustonLabel"))
        Dim sEmp As String = ""
        Dim strCompValue As String = gs_NumberFormat.Replace(",", ".")
        ' Everything below runs only on the first request. A postback, such as a column sort,
        ' skips it and leaves the data loading to gridELPrint_SortCommand, which rebuilds the same
        ' query from the session values stored here.
        If Not (Page.IsPostBack) Then
            Dim strItemID As String
            Try
                strItemID = Request.QueryString("Source")
                ' When the page is opened with Source=SimpleEL, the filter saved under ELST_Where
                ' replaces EL_Where. Every query below then uses that filter.
                If strItemID = "SimpleEL" Then
                    Session("EL_Where") = Session("ELST_Where")
                End If

                ' The Source value is JavaScript-string encoded and then URI-escaped before it
                ' goes inside the javascript: href. This keeps quotes in it from ending the
                ' PrintELReport argument early.
                lnkShowMemos.Attributes.Add("href", "javascript:PrintELReport('" & Uri.EscapeDataString(System.Web.HttpUtility.JavaScriptStringEncode(strItemID)) & "')")
                ' ''Fill out the information neccessary for the printing options
                lblCoName.Text = CStr(Session("gs_CoName"))
                lblAddress.Text = CStr(Session("gs_CoAddress"))
                ' Builds a line such as "City, ST 12345" from three session values. An empty value
                ' just leaves its gap in place.
                lblCity.Text = Session("gs_CoCity") & ", " & Session("gs_CoState") & " " & Session("gs_CoZip")
                If Trim(Session("gs_CoPhone") & "") <> "" Then
                    ' A numeric phone value is formatted as a ten-digit pattern, so 5551234567
                    ' prints as "(555)-123-4567". A non-numeric value, such as one that already
                    ' holds dashes, is shown as stored.
                    lblPhone.Text = "Tel: " & If(IsNumeric(Session("gs_CoPhone")), Format(CDbl(Session("gs_CoPhone")), "(###)-###-####"), Session("gs_CoPhone"))
                End If
                If Trim(Session("gs_CoFax") & "") <> "" Then
                    lblFax.Text = "Fax " & If(IsNumeric(Session("gs_CoFax")), Format(CDbl(Session("gs_CoFax")), "(###)-###-####"), Session("gs_CoFax"))
                End If

                lblPrintedOn.Text = "Printed on: " & Today
                lblID.Text = CStr(Session("ItemID"))
                ' When the view-by label matches the employee or vendor label, the report is for
                ' one employee. Its ID column then lists projects. Otherwise the report is for one
                ' project and its ID column lists employees.
                If strCurrentViewBy = sCustLabel1 Or strCurrentViewBy = sCustLabelV Then
                    ' Single quotes in the ID are doubled so the value stays inside the SQL string
                    ' literal. The employee's first and last names are returned as one column.
                    strSQL = "SELECT EmpFName + ' ' + EmpLName as ID FROM Employee WHERE EmployeeID='" & Replace(Me.lblID.Text, "'", "''") & "'"
                    strLastLogin = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                    ' The label shows the raw ItemID followed by the name that came back in
                    ' strLastLogin.
                    lblID.Text = Session("ItemID") & " " & strLastLogin
                    If strCurrentViewBy = sCustLabelV Then
                        lblEmpProj.Text = sCustLabelV
                        lblReportTitle.Text = sCustLabelV & " Expense Records"
                    Else
                        lblEmpProj.Text = sCustLabel1
                        lblReportTitle.Text = sCustLabel1 & " Expense Records"
                    End If
                Else
                    lblProjName.Visible = True
                    lblProjName.Text = sCustLabel2 & " Name"
                    lblProjNameText.Visible = True
                    lblEmpProj.Text = sCustLabel2
                    lblReportTitle.Text = sCustLabel2 & " Expense Records"
                    ' If the project name lookup fails, the exception is swallowed. The name label
                    ' stays empty and the report still loads.
                    Try
                        'get project name to show next to pid in print
                        strSQL = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(Me.lblID.Text, "'", "''") & "'"
                        lblProjNameText.Text = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                    Catch
                    End Try
                End If
                Dim strTableFrom As String = ""
                ' When the log is opened from invoice details, the TransactionTable join is
                ' prefixed to EL_Where. The StartsWith check stops a second prefix when the page
                ' is loaded again in the same session.
                If Not Session("CalledFromInvoiceDetails") Is Nothing AndAlso Session("CalledFromInvoiceDetails") = True Then
                    Dim strJoin As String = "INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID "
                    If Not (CStr(Session("EL_Where")) & "").StartsWith(strJoin) Then
                        Session("EL_Where") = strJoin & Session("EL_Where")
                    End If
                End If
                ' EL_Where holds the text placed right after "FROM ExpenseLog". It may be a join,
                ' a WHERE clause, or both.
                strTableFrom = Session("EL_Where")

                If strCurrentViewBy = sCustLabel1 Or strCurrentViewBy = sCustLabelV Then
                    strSQL = "SELECT ELDate, ExpenseLog.ProjectID as ID, ExpenseLog.ExpID, ELDescription, ELUnits, ELCost, "

                    ' With the SQL provider, amounts are cast to DECIMAL(14,4) and rounded to
                    ' No_Decimals places in the query. Other providers use FORMAT with
                    ' strCompValue, where commas from gs_NumberFormat were turned into dots: a
                    ' pattern such as "#,##0.00" becomes "#.##0.00".
                    If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
                        ' The reimbursable amount multiplies units by cost, by -1, by
                        ' Reimbursable, and by ABS(1-ABS(ELPaid)). For example, Reimbursable -1,
                        ' units 2, cost 10 and ELPaid 0 give 20. Any ELPaid of 1 or -1 gives 0.
                        strSQL += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        strSQL += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt " & _
                                    "FROM ExpenseLog " & strTableFrom
                    Else
                        strSQL += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & strCompValue & "') as ELReimbAmt, ELMarkUp, "
                        strSQL += " FORMAT(ExpenseLog.ELchgAmt,'" & strCompValue & "') as ElchgAmt " &
                                  "FROM ExpenseLog " & strTableFrom
                    End If
                Else
                    strSQL = "SELECT ELDate, ExpenseLog.EmployeeID as ID,  ExpenseLog.ExpID, ELDescription, ELUnits, ELCost, "

                    If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
                        strSQL += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                        strSQL += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt " & _
                                  "FROM ExpenseLog " & strTableFrom
                    Else
                        strSQL += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & strCompValue & "') as ELReimbAmt, ELMarkUp, "
                        strSQL += " FORMAT(ExpenseLog.ELchgAmt,'" & strCompValue & "') as ElchgAmt " & _
                                  "FROM ExpenseLog " & strTableFrom
                    End If
                End If
                ' Unless the session allows reading all employees' data, rows are limited to the
                ' logged-on user's EmployeeID. The filter starts with AND, so it depends on
                ' EL_Where already holding a WHERE condition.
                If Session("giELReadAllEmpData") = False Then
                    'show only the data of the current logged on employee
                    Session("gs_EmpFilter") = "AND (ExpenseLog.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                Else
                    Session("gs_EmpFilter") = ""
                End If
                ' The filter is kept in sEmp so the two total queries below apply the same
                ' restriction as the row query.
                sEmp = Session("gs_EmpFilter")
                ' The session's fs_OrderByEL clause supplies the initial ordering.
                strSQL += Session("gs_EmpFilter") & Session("fs_OrderByEL") & ";"
                lacSelect = New DataTable
                lacSelect = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)

                ' The charge total is a separate aggregate over the same FROM text and employee
                ' filter, with no ORDER BY. Each amount is rounded before it is summed, so the
                ' total matches the rounded values shown in the rows.
                If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
                    strSQL = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) " &
                    "FROM ExpenseLog " & Session("EL_Where") & sEmp & ";"
                Else
                    strSQL = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & strCompValue & "')) " &
                    "FROM ExpenseLog " & Session("EL_Where") & sEmp & ";"

                End If
                strLastLogin = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                ' The totals row is created from the result table's own schema, so its ELchgAmt,
                ' ELReimbAmt and ELDescription columns exist. It is appended last, so it shows as
                ' the final grid row.
                dr = lacSelect.NewRow
                ' An empty scalar result leaves the total cell blank. FormatNumber applies
                ' No_Decimals digits, so 1234.5 with two decimals becomes "1,234.50" under a
                ' culture that groups by commas.
                If strLastLogin <> "" Then
                    strLastLogin = FormatNumber(strLastLogin, CInt(Session("No_Decimals")))
                    dr.Item("ELchgAmt") = strLastLogin
                End If

                If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
                    ' The reimbursable total casts to DECIMAL(14,2) before rounding, while the row
                    ' values cast to DECIMAL(14,4).
                    strSQL = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,2))," & Session("No_Decimals") & ")) as ELSumReimbAmt " & _
                     "FROM ExpenseLog " & Session("EL_Where") & sEmp & ";"
                Else
                    strSQL = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & strCompValue & "')) as ELSumReimbAmt " & _
                            "FROM ExpenseLog " & Session("EL_Where") & sEmp & ";"
                End If
                strLastLogin = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If strLastLogin <> "" Then
                    strLastLogin = FormatNumber(strLastLogin, CInt(Session("No_Decimals")))
                    dr.Item("ELReimbAmt") = strLastLogin
                End If
                ' The description cell of the totals row carries HTML markup in place of text, to
                ' show a bold, right-aligned "Total(s) :" label.
                dr.Item("ELDescription") = "<B><p align=""right"">Total(s) :</B>"

                lacSelect.Rows.Add(dr)

                gridELPrint.DataSource = lacSelect
                gridELPrint.DataBind()

            Catch ex As Exception
                ' Any failure above is reported by writing the message into the response. The grid
                ' is then left unbound.
                Response.Write("An Error Occurred while intializing report. Error: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles a grid header click. It rebuilds the row query with an ORDER BY for the clicked
    ''' column, re-queries both totals, appends the totals row again and rebinds.
    ''' </summary>
    Protected Sub gridELPrint_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridELPrint.SortCommand


        Dim lacELSelect As DataTable
        Dim dr As DataRow
        Dim strSQL, strLastLogin As String

        Dim strCurrentViewBy As String = CStr(Session("ViewBy"))
        Dim sCustLabel1 As String = CStr(Session("gs_Employee_CusLabels_0"))
        Dim sCustLabel2 As String = CStr(Session("gs_Project_CusLabels_0"))
        Dim sCustLabelV As String = CStr(Session("VNDRCustonLabel"))
        Dim strCompValue As String = gs_NumberFormat.Replace(",", ".")
        Dim strSortExpr As String = e.SortExpression.ToString
        ' ELReimbAmt is an alias of a computed column, so its full expression is substituted for
        ' sorting.
        If strSortExpr = "ELReimbAmt" Then 'computed field
            strSortExpr = "(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)))"
        End If
        ' The ID alias maps to ProjectID or EmployeeID, following the same view rule as Page_Load.
        If strSortExpr = "ID" Then
            If strCurrentViewBy = sCustLabel1 Or strCurrentViewBy = sCustLabelV Then
                strSortExpr = "ExpenseLog.ProjectID"
            Else
                strSortExpr = "ExpenseLog.EmployeeID"
            End If
        End If

        Dim strDirection As String
        ' Clicking the same column again flips its direction. A click on a new column always
        ' starts ascending. So three clicks on one column give ASC, then DESC, then ASC.
        If Session("fs_LastSortField") = strSortExpr Then ' switch sort direction
            If Session("fs_LastSortOrder") = "ASC" Then
                strDirection = strSortExpr & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                strDirection = strSortExpr & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            strDirection = strSortExpr & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If
        ' The resolved expression is stored, not the grid's SortExpression. For ID this is
        ' ExpenseLog.ProjectID or ExpenseLog.EmployeeID, so later comparisons use that form.
        Session("fs_LastSortField") = strSortExpr
        ' The employee filter is rebuilt from the current session flags, not reused from
        ' Page_Load.
        If Session("giELReadAllEmpData") = False Then
            Session("gs_EmpFilter") = "AND (ExpenseLog.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
        Else
            Session("gs_EmpFilter") = ""
        End If
        If strCurrentViewBy = sCustLabel1 Or strCurrentViewBy = sCustLabelV Then

            strSQL = "SELECT ELDate, ExpenseLog.ProjectID as ID, ExpID, ELDescription, ELUnits, ELCost, " 'changes here need to also be made in Rep_ExpenseLog_Personnel and in grid_Apprentice_PrintIT
            If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
                strSQL += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                strSQL += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt " & _
                            "FROM ExpenseLog "
            Else
                strSQL += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & strCompValue & "') as ELReimbAmt, ELMarkUp, "
                strSQL += " FORMAT(ExpenseLog.ELchgAmt,'" & strCompValue & "') as ElchgAmt " & _
                             "FROM ExpenseLog "
            End If
            ' Here the ORDER BY comes from the clicked column in place of fs_OrderByEL. EL_Where
            ' already carries any invoice join that Page_Load added.
            strSQL += Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & strDirection & ";"
            ' The ID column's sort expression is set to the underlying column name that this view
            ' selects as ID.
            gridELPrint.Columns(1).SortExpression = "ExpenseLog.ProjectID"
        Else
            strSQL = "SELECT ELDate, ExpenseLog.EmployeeID as ID,  ExpID, ELDescription, ELUnits, ELCost, "  'changes here need to also be made in Rep_ExpenseLog_Personnel and in grid_Apprentice_PrintIT
            If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
                strSQL += " ROUND(CAST((-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ELReimbAmt, ELMarkUp, "
                strSQL += " ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ") as ElchgAmt " & _
                          "FROM ExpenseLog "
            Else
                strSQL += " FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & strCompValue & "') as ELReimbAmt, ELMarkUp, "
                strSQL += " FORMAT(ExpenseLog.ELchgAmt,'" & strCompValue & "') as ElchgAmt " & _
                          "FROM ExpenseLog "
            End If
            strSQL += Session("EL_Where") & " " & Session("gs_EmpFilter") & " ORDER BY " & strDirection & ";"
            gridELPrint.Columns(1).SortExpression = "ExpenseLog.EmployeeID"
        End If

        lacELSelect = New DataTable
        lacELSelect = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)

        ' The totals use the same EL_Where and employee filter as the row query. Sorting therefore
        ' never changes them, only where they are recomputed.
        If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
            strSQL = "SELECT SUM(ROUND(CAST(ExpenseLog.ELchgAmt AS DECIMAL(14,4))," & Session("No_Decimals") & ")) " &
               "FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            strSQL = "SELECT SUM(FORMAT(ExpenseLog.ELchgAmt,'" & strCompValue & "')) " &
                        "FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If
        strLastLogin = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        dr = lacELSelect.NewRow
        If strLastLogin <> "" Then
            strLastLogin = FormatNumber(strLastLogin, CInt(Session("No_Decimals")))
            dr.Item("ELchgAmt") = strLastLogin
        End If


        If CStr(Session("gs_DataProvider")).ToUpper() = "SQL" Then
            strSQL = "SELECT SUM(ROUND(CAST(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)) AS DECIMAL(14,2))," & Session("No_Decimals") & ")) as ELSumReimbAmt " & _
                 "FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            strSQL = "SELECT SUM(FORMAT(-1*Reimbursable*Elunits*ELcost*ABS(1-ABS(ELPaid)),'" & strCompValue & "')) as ELSumReimbAmt " & _
                        "FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If
        strLastLogin = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        If strLastLogin <> "" Then
            strLastLogin = FormatNumber(strLastLogin, CInt(Session("No_Decimals")))
            dr.Item("ELReimbAmt") = strLastLogin
        End If
        ' The totals row is rebuilt on every sort, because the freshly queried table does not
        ' contain the one added in Page_Load.
        dr.Item("ELDescription") = "<B><p align=""right"">Total(s) :</B>"
        lacELSelect.Rows.Add(dr)
        gridELPrint.DataSource = lacELSelect
        gridELPrint.DataBind()
    End Sub

End Class
