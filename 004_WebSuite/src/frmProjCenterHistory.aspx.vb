Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing


Partial Class ProjectCenter_frmProjCenterHistory
    Inherits BasePage
    Private f_ds As New DataSet
    Private fs_sortField As String = String.Empty
    Private Shared fb_toggle As Boolean
    ' create a dataset to hold records which are displayed in detail grid.
    Public _dsVendorBillsAndPruchaseOrder As New DataSet
    ''' <summary>
    ''' Row count set by fp_FillHistoryGrid from a COUNT(*) of the project's transactions and given
    ''' to the grid as VirtualItemCount. The same method then sets it to 1000. The purchase order
    ''' and vendor bill binds pass whatever value it holds at that point to gf_GetDataTable.
    ''' </summary>
    Private fi_TotalRows As Integer
    Private fi_SortVisited As Int16 = 0
    ''' <summary>
    ''' Starts at 0 and is compared with 0 in Page_Load, which is what lets the first-load invoice
    ''' fill run.
    ''' </summary>
    Dim lv_check As Object = 0


    ''' <summary>
    ''' Every request goes through the session check. On the first (non-postback) request only, the
    ''' code then sets default sorts, applies security, relabels the page and binds the invoice
    ''' list. Later requests are handled by the control event handlers.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When Session("ID") does not match the current session ID, for example when it is empty
        ' in a new session, the timeout message is written and Response.End stops the request, so
        ' nothing below runs.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' The default sorts must exist before fp_implementsecruity, because that method can call
        ' ddProjectHistory_SelectedIndexChanged, whose invoice path concatenates
        ' Session("SortInvoiceField").ToString into the ORDER BY. It also runs before
        ' fp_DisplayCustomLabels, so such a call sees the drop-down items with their markup text,
        ' not the custom labels.
        If Not Page.IsPostBack Then
            Session("TotAmt_projcenter") = 0
            fp_sortSessionInitialize()
            fp_implementsecruity()
            ' Binding and DDL according to User Grid selection
            Call fp_DisplayCustomLabels()

            If lv_check = 0 Then
                fp_FillHistoryGrid()
            End If
            ' The total is built by the ItemDataBound handlers during binding, so it is read only
            ' after fp_FillHistoryGrid. A zero or missing total leaves the label untouched.
            If (Not Session("TotAmt_projcenter") Is Nothing) AndAlso Session("TotAmt_projcenter") <> 0 Then
                lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each list keeps its sort as a field/order pair in session. The invoice and retainer pairs
    ''' are concatenated straight into ORDER BY clauses and toggled by the sort handlers, so their
    ''' field names must match the column aliases of those queries (TranDate for invoices, Date for
    ''' retainers).
    ''' </summary>
    Private Sub fp_sortSessionInitialize()
        '======================================= Set Default Sort =====================================================
        Session("SortRetainerField") = "Date"
        Session("SortRetainerOrder") = "ASC"

        Session("SortInvoiceField") = "TranDate"
        Session("SortInvoiceOrder") = "ASC"

        ' The purchase order and vendor bill pairs start with no field, and the sort handler takes
        ' no action for those lists.
        Session("SortPrjPOField") = ""
        Session("SortPrjPOOrder") = "ASC"

        Session("SortVBField") = ""
        Session("SortVBOrder") = "ASC"
    End Sub

    ''' <summary>
    ''' Rebuilds grdProjectHistory's columns from a DataTable, in table order. Cell positions used
    ''' elsewhere depend on this order: Amount is index 9 of the regrouped PurchaseOrder table and
    ''' index 8 of VendorBills, which is what grdProjectHistory_ItemDataBound reads.
    ''' </summary>
    Private Sub fp_MakeGridColumns(ByVal dt As DataTable)
        ' This procedure add invisible columns in the grid so that posting back during filtering
        ' does not erase the column.

        grdProjectHistory.Columns.Clear()


        For i As Integer = 0 To dt.Columns.Count - 1

            ' The standard column "Select" should not be duplicated
            ' because it is already added programatically
            If dt.Columns(i).Caption <> "Sel" Then

                Dim bc As New BoundColumn

                bc.HeaderText = dt.Columns(i).Caption
                bc.DataField = dt.Columns(i).ColumnName

                ' Helper columns stay bound but hidden, so their values remain on each item
                ' without being displayed.
                If dt.Columns(i).ColumnName = "ClientID" _
                   Or dt.Columns(i).ColumnName = "PODetailID" _
                   Or dt.Columns(i).ColumnName = "Units" _
                   Or dt.Columns(i).ColumnName = "UR" _
                   Or dt.Columns(i).ColumnName = "ProjectID" Then
                    bc.Visible = False
                Else
                    bc.Visible = True
                End If

                ' The VendorBills check runs after the general one and sets Visible in both
                ' branches, so for that table its own list alone decides visibility.
                If dt.TableName = "VendorBills" Then
                    If dt.Columns(i).ColumnName = "VendorBillID" _
                    Or dt.Columns(i).ColumnName = "TransactionID" _
                    Or dt.Columns(i).ColumnName = "TEBillStatus" _
                    Or dt.Columns(i).ColumnName = "ProjectID" Then
                        bc.Visible = False
                    Else
                        bc.Visible = True
                    End If

                End If

                ' Type objects are unique per type, so comparing references with Is identifies the
                ' column's type. {0:d} renders a short date and {0:c} a currency amount in the
                ' current culture.
                If dt.Columns(i).DataType Is System.Type.GetType("System.DateTime") Then
                    bc.DataFormatString = "{0:d}"
                End If

                If dt.Columns(i).DataType Is System.Type.GetType("System.Decimal") Then
                    bc.DataFormatString = "{0:c}"
                End If

                Me.grdProjectHistory.Columns.Add(bc)

            End If
        Next


    End Sub

    ''' <summary>
    ''' Sets the page headings and the second and third drop-down item texts from session custom
    ''' labels. ddProjectHistory_SelectedIndexChanged matches the selected text against these same
    ''' session values, so the texts written here and the comparisons there must stay in step.
    ''' </summary>
    Private Sub fp_DisplayCustomLabels()
        ' Updates the Project labels of the drop down list and Project ID,Name

        Try
            lblProjHistory.Text = Session("gs_Project_CusLabels_0") & " History:"
            ' The ID and name lines are written only when the custom project label is set. The
            ' stored values are HTML-encoded because they are placed into label text as markup.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then

                ' Display the Project ID in the Project History page
                If Session("ProjectID_projcenter") & "" <> "" Then
                    lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID : " & HttpUtility.HtmlEncode(Session("ProjectID_projcenter") & "")
                End If

                ' Displays the Project Name in the Project History page 
                If Session("ProjectName_projcenter") & "" <> "" Then
                    lblProjName.Text = Session("gs_Project_CusLabels_0") & " Name : " & HttpUtility.HtmlEncode(Session("ProjectName_projcenter") & "")
                End If

            End If

            If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
                ' Assumes the drop-down has at least three items in fixed order. Any exception
                ' here, including an out-of-range index, is caught and discarded, and the
                ' remaining labels are left unchanged.
                ddProjectHistory.Items(1).Text = CStr(Session("PurchaseOrder_CustomLabel"))
            End If


            If Session("VNDRCustonLabel") & "" <> "" Then
                ' The " Bills" suffix is the exact text the selection handler compares against to
                ' route to BindVendorBill.
                ddProjectHistory.Items(2).Text = CStr(Session("VNDRCustonLabel") & " Bills")

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binds grdProjectHistory with the project's invoice history. It counts the project's
    ''' transactions for paging, builds a seven-part UNION of invoices with their payments, retainer
    ''' use, credits, debits and write-offs, sorts by the session invoice sort and binds the
    ''' requested page. PageNumber is a zero-based page index, and 0 resets to the first page.
    ''' </summary>
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)

        ' Sets the number of rows to display in each page of the gridview control.
        Dim sql As String
        Dim dt As DataTable
        Dim projid As String

        grdProjectHistory.PageSize = ddRows.SelectedValue
        Try
            '--------------Bind History grid ------------

            sql = ""
            projid = Session("ProjectID_projcenter")


            ' A missing session value also exits here, because VB treats Nothing as equal to "" in
            ' string comparison. Apostrophes are doubled because the ID is placed inside quoted
            ' SQL literals.
            If projid = "" Then Exit Sub
            projid = projid.Replace("'", "''")

            If PageNumber = 0 Then
                grdProjectHistory.CurrentPageIndex = 0
            Else
                grdProjectHistory.CurrentPageIndex = PageNumber
            End If


            grdProjectHistory.PageSize = ddRows.SelectedValue

            ' The count feeds VirtualItemCount, from which the DataGrid derives its page count
            ' under custom paging; for example, 45 transactions at 20 rows per page gives 3 pages.
            ' A count of 0 leaves Visible as it was.
            fi_TotalRows = gf_ExecuteQueryScalar("Select COUNT(*) FROM TransactionTable Where TransactionTable.ProjectID = '" & projid & "';", Session("cnGlobal"), "Double")
            grdProjectHistory.VirtualItemCount = fi_TotalRows


            If fi_TotalRows > 0 Then
                grdProjectHistory.Visible = True
            End If

            ' SELECTS ALL INVOICE NUMBERS AND THEIR CORRESPONDING PAYMENTS , CREDITS, WRITE OFFS AND DEBITS {IF EXISTS}
            'SELECTS ONLY IF PAYMENT ID EXISTS
            sql = "SELECT ' Invoice' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "TransactionTable.TransactionInvBillAmt AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (TransactionTable.PayID IS NULL) AND (TransactionTable.ProjectID = '" & projid & "') " _
                & "UNION " _
                & "SELECT '.   Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, " _
                & "TransactionTable.PayID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (TransactionTable.PayID IS NOT NULL) AND (TransactionTable.ProjectID = '" & projid & "') AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')" _
                & "UNION " _
                & "SELECT '.   Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (TransactionTable.InvRetainerAmtApplied>0) AND (TransactionTable.PayID IS NULL) " _
                & "AND (TransactionTable.ProjectID = '" & projid & "') " _
                & "UNION " _
                & "SELECT '.   Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, " _
                & "TransactionTable.PayID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (Payment.PayMethod = 'A') AND (TransactionTable.PayID IS NOT NULL) " _
                & "AND (TransactionTable.ProjectID = '" & projid & "') " _
                & "UNION " _
                & "SELECT '.   Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, " _
                & "TransactionTable.PayID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (TransactionTable.PayID IS NOT NULL) " _
                & "AND (TransactionTable.ProjectID = '" & projid & "') AND (Payment.PayMethod='3') " _
                & "UNION " _
                & "SELECT '.   Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, " _
                & "TransactionTable.PayID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (TransactionTable.PayID IS NOT NULL) " _
                & "AND (TransactionTable.ProjectID = '" & projid & "') AND (Payment.PayMethod='6') " _
                & "UNION " _
                & "SELECT '.   Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, " _
                & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, " _
                & "TransactionTable.PayID AS TranID " _
                & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID " _
                & "WHERE (TransactionTable.PayID IS NOT NULL) " _
                & "AND (TransactionTable.ProjectID = '" & projid & "') AND (Payment.PayMethod='4') "

            ' The union lists each unpaid transaction as an Invoice row and each paid one as a
            ' Payment, Credit, Debit or Write-off row depending on PayMethod ('3', '6', '4';
            ' anything else is a Payment). Those amounts are negated, so summing the column
            ' subtracts them from invoice amounts, while retainer rows stay positive. A PayMethod
            ' 'A' row matches both the Payment and Retainer Used parts. UNION drops exact
            ' duplicate rows, and because ORDER BY applies to the whole union, the session field
            ' must be one of its aliases.
            sql += "ORDER BY " & Session("SortInvoiceField").ToString & " " & Session("SortInvoiceOrder").ToString & ";"
            ' Reset before DataBind because grdProjectHistory_ItemDataBound adds each bound item's
            ' amount to this session total.
            Session("TotAmt_projcenter") = 0

            dt = Nothing
            fi_TotalRows = 1000

            ' Any exception from the count, the query or the bind is caught and discarded, leaving
            ' the grid as it was last bound.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sql, PageNumber, ddRows.SelectedValue, fi_TotalRows, False)
            grdProjectHistory.DataSource = dt
            grdProjectHistory.DataBind()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the project's purchase orders, one row per order. It loads one row per order line and
    ''' gives each line its received units and a status. It then regroups the lines by ProjectID and
    ''' POID into a new PurchaseOrder table, which replaces the first in
    ''' _dsVendorBillsAndPruchaseOrder and is bound to grdProjectHistory.
    ''' </summary>
    Private Sub BindPurchaseOrders()

        Dim da_PODetail As OleDbDataAdapter
        Dim dt_PODetail, dt_grouped, dt As DataTable
        Dim lv_projectId, str_sql As String
        Dim dr_grouped, dr_child_1, dr_Parent, dr_child_2, dr_child_3 As DataRow
        Dim lv_quantity As Decimal


        Try

            lv_projectId = Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''")


            dt_grouped = New DataTable
            str_sql = ""
            ' Clearing first lets the raw table be addressed as Tables(0) right after it is added.
            Me._dsVendorBillsAndPruchaseOrder.Tables.Clear()

            ' Select clause for purchase order.
            str_sql = "SELECT MAX(PurchaseOrder.PONumber) AS PONumber, MAX(PurchaseOrder.VendorID) AS VendorID, MAX(PurchaseOrder.ClientID) AS ClientID, MAX(PurchaseOrder.PODate) AS PODate, "

            ' Under the SQL provider the IDs are cast to text before MAX; with the other provider
            ' they are aggregated as they are. Since rows are grouped by PODetailID, each MAX
            ' simply returns that line's single header value.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                str_sql += "MAX(CAST(PurchaseOrder.POID AS VARCHAR(100))) AS POID, MAX(CAST(PurchaseOrderDetail.PODetailID AS VARCHAR(100))) "
            Else
                str_sql += "MAX(PurchaseOrder.POID) AS POID, MAX(PurchaseOrderDetail.PODetailID) "
            End If


            ' From clause for purchase order
            str_sql += "AS PODetailID, MAX(PurchaseOrderDetail.ProjectID) AS ProjectID, SUM(PurchaseOrderDetail.Units) AS Units, SUM(PurchaseOrderDetail.Units * PurchaseOrderDetail.Rate) AS Amount, " _
                & "'' AS Status, 0 AS UR FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = PurchaseOrderDetail.POID) " _
                & "WHERE PurchaseOrderDetail.ProjectID = '" & lv_projectId & "' " _
                & "GROUP BY PurchaseOrderDetail.PODetailID " _
                & ";"

            ' The query carries placeholder Status ('') and UR (0) columns that the loop below
            ' fills in. Amount is Units times Rate summed per line, so 4 units at 25 gives 100.
            dt_PODetail = New DataTable
            da_PODetail = New OleDbDataAdapter(str_sql, CType(Session("cnGlobal"), OleDbConnection))

            da_PODetail.Fill(dt_PODetail)
            _dsVendorBillsAndPruchaseOrder.Tables.Add(dt_PODetail)
            ' The filled table is renamed so the rest of the method can address it as
            ' "PurchaseOrder".
            _dsVendorBillsAndPruchaseOrder.Tables(0).TableName = "PurchaseOrder"
            dt_PODetail = Nothing
            da_PODetail.Dispose()

            ' This section deals with the purchase Order header which has multiple line items.In the same order it calculates
            ' Sum of units Received, Net Amount and the Status .The Purchase order Detail id is created as guid character when the header is created .
            ' This function groups the line Items and head


            str_sql = "SELECT  PurchaseOrderReceived.PODetailID, SUM(UnitsReceived) AS UR FROM PurchaseOrderReceived INNER JOIN PurchaseOrderDetail " _
                & "ON PurchaseOrderReceived.PODetailID = PurchaseOrderDetail.PODetailID " _
                & "WHERE PurchaseOrderDetail.ProjectID = '" & lv_projectId & "' " _
                & "GROUP BY PurchaseOrderReceived.PODetailID;"

            dt_grouped.TableName = "PurchaseOrderReceived"

            ' Received units per order line for this project, already summed per PODetailID, used
            ' as a lookup table in the loop below.
            dt_grouped = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), str_sql, 1, fi_TotalRows, 10, False)

            ' Tables in the dataset that do not set CaseSensitive themselves inherit this setting.
            ' The Select and RowFilter string matches on PurchaseOrder and VendorBills below
            ' therefore ignore letter case, for example in GUID text.
            _dsVendorBillsAndPruchaseOrder.CaseSensitive = False
            For Each dr_grouped In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Rows

                ' Reset per line so received units never carry over to the next line.
                lv_quantity = 0

                ' Here it selects each row in the PO Detail and sum all the units recieved.
                ' The status will also be set based on Units received.
                'If the units received is 0 it is " Open" , if the Units Received and Units are same   then status "Closed"
                'if units received is less than the actual units then status "Partially Closed"


                For Each dr_child_1 In dt_grouped.Select("PODetailID='" & dr_grouped("PODetailID").ToString & "'")
                    lv_quantity += Decimal.Parse(dr_child_1("UR").ToString)
                Next

                ' Status compares received with ordered units: 0 gives Open, equal gives Closed,
                ' and fewer gives Partially Received (for example, 10 ordered and 4 received).
                ' More received than ordered leaves the '' placeholder. These per-line statuses
                ' are recomputed for the whole order further down.
                If lv_quantity = 0 Then
                    dr_grouped("Status") = "Open"
                ElseIf Decimal.Parse(dr_grouped("Units").ToString) = lv_quantity Then
                    dr_grouped("Status") = "Closed"
                ElseIf Decimal.Parse(dr_grouped("Units").ToString) > lv_quantity Then
                    dr_grouped("Status") = "Partially Received"
                End If

                ' The summed received units are stored on the line so the regrouping can add them
                ' per order.
                dr_grouped("UR") = lv_quantity


            Next


            ' Typed target table with one row per order. Its column order fixes grid cell
            ' positions: POID is first (hidden after binding) and Amount is at index 9.
            dt = New DataTable("PurchaseOrder")
            dt.Columns.Add("POID", GetType(String))
            dt.Columns.Add("PONumber", GetType(String))
            dt.Columns.Add("VendorID", GetType(String))
            dt.Columns.Add("ClientID", GetType(String))
            dt.Columns.Add("PODate", GetType(DateTime))
            dt.Columns.Add("PODetailID", GetType(Guid))
            dt.Columns.Add("ProjectID", GetType(String))
            dt.Columns.Add("Units", GetType(Decimal))
            dt.Columns.Add("UR", GetType(Decimal))
            dt.Columns.Add("Amount", GetType(Decimal))
            dt.Columns.Add("Status", GetType(String))

            ' To avoid duplicate rows this code creates a dataview where the two columns are distinct.

            For Each dr_Parent In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.ToTable(True, "ProjectID", "POID").Rows

                ' ToTable(True, "ProjectID", "POID") yields distinct pairs, so each order gets
                ' exactly one new row however many lines it has.
                dr_child_2 = dt.NewRow

                ' Totals start at 0 so the += below adds to a number rather than DBNull.
                dr_child_2("UR") = 0
                dr_child_2("Units") = 0
                dr_child_2("Amount") = 0

                ' Adds up units, received units and amount over the order's lines. Header fields
                ' are copied from each line, so the last line wins, which matters only for
                ' PODetailID since the rest repeat across lines. Example: lines of 5 ordered/5
                ' received and 3 ordered/0 received give Units 8 and UR 5.
                For Each dr_child_3 In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Select("ProjectID='" & dr_Parent("ProjectID").ToString & "' AND POID='" & dr_Parent("POID").ToString & "'")

                    dr_child_2("Units") += Decimal.Parse(dr_child_3("Units").ToString)
                    dr_child_2("UR") += Decimal.Parse(dr_child_3("UR").ToString)
                    dr_child_2("Amount") += Decimal.Parse(dr_child_3("Amount").ToString)

                    dr_child_2("PODetailID") = dr_child_3("PODetailID")

                    dr_child_2("POID") = dr_child_3("POID").ToString
                    dr_child_2("PONumber") = dr_child_3("PONumber").ToString
                    dr_child_2("VendorID") = dr_child_3("VendorID").ToString
                    dr_child_2("ClientID") = dr_child_3("ClientID").ToString
                    ' The date goes through its string form and is parsed back by the DateTime
                    ' column, so it depends on the current culture's date format.
                    dr_child_2("PODate") = dr_child_3("PODate").ToString
                    dr_child_2("ProjectID") = dr_child_3("ProjectID").ToString
                Next

                ' Same rule as the line statuses, applied to order totals. With the example above,
                ' 8 ordered and 5 received gives Partially Received.
                If Decimal.Parse(dr_child_2("UR").ToString) = 0 Then
                    dr_child_2("Status") = "Open"
                ElseIf Decimal.Parse(dr_child_2("Units").ToString) = Decimal.Parse(dr_child_2("UR").ToString) Then
                    dr_child_2("Status") = "Closed"
                ElseIf Decimal.Parse(dr_child_2("Units").ToString) > Decimal.Parse(dr_child_2("UR").ToString) Then
                    dr_child_2("Status") = "Partially Received"
                End If

                dt.Rows.Add(dr_child_2)
            Next

            ' remove the table from the database since it has duplicate rows
            _dsVendorBillsAndPruchaseOrder.Tables.Remove("PurchaseOrder")
            ' adds the new created table
            _dsVendorBillsAndPruchaseOrder.Tables.Add(dt)

            ' Binding code for Grid for Purchase Order

            grdProjectHistory.DataSource = Nothing
            ' The raw table has by now been swapped for the regrouped one under the same name, so
            ' this lookup returns one row per order. Columns are rebuilt from that table before
            ' binding.
            Call fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))
            ' Binding a DataTable binds its DefaultView, so this filter limits the grid to the
            ' current project's rows. With CaseSensitive off, the match ignores case.
            _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.RowFilter = "ProjectID='" & lv_projectId & "'"
            grdProjectHistory.DataSource = _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder")
            grdProjectHistory.DataBind()
            ' Hidden after DataBind. Column 0 is POID because columns were added in table order.
            grdProjectHistory.Columns(0).Visible = False


            ' Every registration uses the same type and the key "toggleDiv", and ClientScript
            ' keeps only the first registration per type and key in a request. Only the first
            ' displayGrid call registered in a request is emitted.
            Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Shows the project's vendor bills, one row per bill. It totals each bill's time entries and
    ''' expense log lines, merges the two sources per bill, derives a billed status from the
    ''' TimeExpense rows and binds the result. Unlike the other binders, the query part has no Try,
    ''' so a failure there propagates to the caller.
    ''' </summary>
    Private Sub BindVendorBill()

        Dim str_sql As String = ""
        Dim dt_TimeEntry, dt_VendorBills, dt_grouped, _dt As DataTable
        Dim _Amount As Decimal
        Dim lv_account_id As String
        Dim dr_grouped, dr_child_1, dr_child_2 As DataRow


        dt_grouped = New DataTable

        lv_account_id = Session("ProjectID_projcenter").ToString.Trim


        str_sql = "SELECT "

        ' Same provider split as for purchase orders: under SQL the IDs are cast to text before
        ' MAX.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            str_sql += "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "
        Else
            str_sql += "MAX(VendorBill.VendorBillID) "
        End If

        str_sql += "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            str_sql += "MAX(CAST(TimeEntry.TransactionID AS VARCHAR(100))) "
        Else
            str_sql += "MAX(TimeEntry.TransactionID) "
        End If

        str_sql += "AS TransactionID, MAX(TimeEntry.TEBillStatus) AS TEBillStatus, "
        ' Each time entry's amount is WUD times hours times rate, plus three percentage taxes on
        ' that base. For example, WUD 1 and 2 hours at 50 with taxes 5, 0, 0 gives 100 + 5 = 105.
        str_sql += "SUM(((TimeEntry.WUD * TEHours * TEBillRate) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax1) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax2) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax3) / 100))) AS Amount "
        str_sql += "FROM VendorBill, TimeEntry WHERE (VendorBill.VendorBillID = TimeEntry.VendorBillID) "
        str_sql += "AND (TimeEntry.ProjectID = '" & lv_account_id.Replace("'", "''") & "') "
        str_sql += "GROUP BY VendorBill.VendorBillID "

        ' The expense half groups ExpenseLog charges per bill the same way. A bill with both time
        ' and expense lines yields one row from each half.
        str_sql += "UNION SELECT "

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            str_sql += "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "
        Else
            str_sql += "MAX(VendorBill.VendorBillID) "
        End If

        str_sql += "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            str_sql += "MAX(CAST(ExpenseLog.TransactionID AS VARCHAR(100))) "
        Else
            str_sql += "MAX(ExpenseLog.TransactionID) "
        End If

        str_sql += "AS TransactionID, MAX(ExpenseLog.ELBilled) AS TEBillStatus, SUM(ExpenseLog.ELChgAmt) AS Amount "
        str_sql += "FROM VendorBill, ExpenseLog WHERE (VendorBill.VendorBillID = ExpenseLog.VendorBillID) "
        str_sql += "AND (ExpenseLog.ProjectID = '" & lv_account_id.Replace("'", "''") & "') "
        str_sql += "GROUP BY VendorBill.VendorBillID "

        str_sql += ";"

        dt_grouped = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), str_sql, 1, fi_TotalRows, 10, False)
        dt_VendorBills = New DataTable("VendorBills")

        dt_VendorBills.Columns.Add("BillNumber", GetType(String))
        dt_VendorBills.Columns.Add("VendorID", GetType(String))
        dt_VendorBills.Columns.Add("BillDate", GetType(DateTime))
        dt_VendorBills.Columns.Add("BillDueDate", GetType(DateTime))
        dt_VendorBills.Columns.Add("VendorBillID", GetType(Guid))
        dt_VendorBills.Columns.Add("TransactionID", GetType(Guid))
        dt_VendorBills.Columns.Add("TEBillStatus", GetType(String))
        dt_VendorBills.Columns.Add("ProjectID", GetType(String))
        dt_VendorBills.Columns.Add("Amount", GetType(Decimal))
        dt_VendorBills.Columns.Add("Status", GetType(String))

        dt_TimeEntry = New DataTable
        ' Distinct VendorBillIDs from the combined result, one per bill.
        dt_TimeEntry = dt_grouped.DefaultView.ToTable(True, "VendorBillID")

        For Each dr_child_2 In dt_TimeEntry.Rows
            dr_grouped = dt_VendorBills.NewRow

            _Amount = 0

            ' Merges the time and expense rows of one bill. Amounts are summed and the other
            ' fields come from the last matching row, so 105 of time plus 40 of expense gives
            ' Amount 145.
            For Each dr_child_1 In dt_grouped.Select("VendorBillID='" & dr_child_2("VendorBillID").ToString & "'")
                dr_grouped("VendorBillID") = dr_child_1("VendorBillID")
                dr_grouped("BillNumber") = dr_child_1("BillNumber")
                dr_grouped("VendorID") = dr_child_1("VendorID")
                dr_grouped("BillDate") = dr_child_1("BillDate")
                dr_grouped("BillDueDate") = dr_child_1("BillDueDate")
                dr_grouped("TransactionID") = dr_child_1("TransactionID")
                dr_grouped("TEBillStatus") = dr_child_1("TEBillStatus")
                _Amount = _Amount + Decimal.Parse(dr_child_1("Amount").ToString)
            Next

            dr_grouped("Amount") = _Amount

            ' ProjectID is taken from the session, which is what the RowFilter below matches
            ' against.
            dr_grouped("ProjectID") = lv_account_id

            ' Add the row to the data table
            dt_VendorBills.Rows.Add(dr_grouped)
        Next


        _dt = New DataTable

        Try
            ' For each bill, the lowest and highest TEBillStatus among its TimeExpense rows
            ' classify it: N/P gives Partially Billed, P/P gives Billed, N/N gives Not Billed. Any
            ' other pair, or no result, leaves Status empty, because the query's 'Not Billed'
            ' placeholder is not copied into this table. Example: statuses N, P, P give min N and
            ' max P, so Partially Billed.
            For Each dr_ParentTable As DataRow In dt_VendorBills.Rows
                str_sql = "SELECT MIN(TimeExpense.TEBillStatus) AS BS_MIN,MAX( TimeExpense.TEBillStatus) AS BS_MAX "
                str_sql += "FROM TimeExpense WHERE VendorBillID="

                ' The GUID is written as a quoted braced string under SQL and in the {guid {...}}
                ' escape form otherwise.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    str_sql += "'{" + dr_ParentTable("VendorBillID").ToString + "}';"
                Else
                    str_sql += " {guid {" + dr_ParentTable("VendorBillID").ToString + "}};"
                End If

                _dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), str_sql, 1, fi_TotalRows, 10, False)
                If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                    Dim MIN_STATUS As String = _dt.Rows(0).Item("BS_MIN") & ""
                    Dim Max_STATUS As String = _dt.Rows(0).Item("BS_MAX") & ""

                    If MIN_STATUS = "N" AndAlso Max_STATUS = "P" Then
                        dr_ParentTable("Status") = "Partially Billed"
                    ElseIf MIN_STATUS = "P" AndAlso Max_STATUS = "P" Then
                        dr_ParentTable("Status") = "Billed"
                    ElseIf MIN_STATUS = "N" AndAlso Max_STATUS = "N" Then
                        dr_ParentTable("Status") = "Not Billed"
                    End If
                End If
            Next
        Catch ex As Exception
            ' Errors in the status pass are reported through gp_ExceptionHandler, and the bills
            ' are still bound with whatever statuses were set.
            gp_ExceptionHandler(ex, False, "")
        End Try


        ' Adding the data to the DataSet
        _dsVendorBillsAndPruchaseOrder.Tables.Add(dt_VendorBills)

        grdProjectHistory.DataSource = Nothing
        ' Same bind sequence as for purchase orders: columns built from the table, a project
        ' RowFilter on its DefaultView, then the bind. Amount lands in cell 8 for the total.
        Call fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))
        _dsVendorBillsAndPruchaseOrder.Tables("VendorBills").DefaultView.RowFilter = "ProjectID='" & lv_account_id & "'"
        grdProjectHistory.DataSource = _dsVendorBillsAndPruchaseOrder.Tables("VendorBills")
        grdProjectHistory.DataBind()
        Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)

    End Sub

    ''' <summary>
    ''' Runs per grid item during DataBind. It shades invoice rows and relabels rows whose third
    ''' cell is "0". For data items it adds the row's amount to the session total, choosing the
    ''' amount cell by the bound table's name.
    ''' </summary>
    Protected Sub grdProjectHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectHistory.ItemDataBound
        Dim TableName As String
        If e.Item.Cells(0).Text = "Invoice" Then e.Item.BackColor = Color.AliceBlue
        ' Cell 2 is the Invoice column of the invoice query, so a row with invoice number 0 shows
        ' Retainer as its type.
        If e.Item.Cells(2).Text = "0" Then e.Item.Cells(0).Text = "Retainer"

        ' The DataSource must be a DataTable here. For the purchase order and vendor bill lists,
        ' the name is the one their binders give the table.
        TableName = CType(grdProjectHistory.DataSource, DataTable).TableName

        ' Header, footer and pager items are skipped, since their cells hold no amount.
        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item
                ' For "WS", cell 3 is the position of the Amount alias in the invoice query. Cells
                ' 9 and 8 are Amount in the PurchaseOrder and VendorBills tables.
                If TableName = "WS" Then
                    Session("TotAmt_projcenter") += CDbl(e.Item.Cells(3).Text)
                ElseIf TableName = "PurchaseOrder" Then
                    Session("TotAmt_projcenter") += CDbl(e.Item.Cells(9).Text)
                ElseIf TableName = "VendorBills" Then
                    Session("TotAmt_projcenter") += CDbl(e.Item.Cells(8).Text)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Rebinds the invoice list at the new zero-based page index, re-querying with the stored sort.
    ''' </summary>
    Protected Sub grdProjectHistory_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectHistory.PageIndexChanged
        ' Note this even will fire when the page number or page size is changed.
        grdProjectHistory.CurrentPageIndex = e.NewPageIndex
        fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' A new page size can push the old page index out of range, so the list restarts at the first
    ''' page.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        grdProjectHistory.CurrentPageIndex = 0
        Call fp_FillHistoryGrid()
    End Sub

    ''' <summary>
    ''' Clicking the current sort column flips between ASC and DESC; clicking another column sorts
    ''' it ascending. For example, TranDate ASC clicked on TranDate becomes DESC, and clicking
    ''' Amount then gives Amount ASC. Only the invoice list is re-sorted; the other branches do
    ''' nothing.
    ''' </summary>
    Protected Sub grdProjectHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectHistory.SortCommand
        If ddProjectHistory.Text = "Invoices" Then
            If Session("SortInvoiceField") = e.SortExpression Then
                If Session("SortInvoiceOrder") = "ASC" Then
                    Session("SortInvoiceOrder") = "DESC"
                Else
                    Session("SortInvoiceOrder") = "ASC"
                End If
            Else
                Session("SortInvoiceField") = e.SortExpression
                Session("SortInvoiceOrder") = "ASC"
            End If

            Call fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
            Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)
        ElseIf ddProjectHistory.Text = Session("PurchaseOrder_CustomLabel") Then

        ElseIf ddProjectHistory.Text = Session("VNDRCustonLabel") & " Bill" Then

        End If
    End Sub

    ''' <summary>
    ''' Routes the selected list to its binder by item text, so the text must match the labels set
    ''' in fp_DisplayCustomLabels. The total is reset first and shown after binding because the
    ''' ItemDataBound handlers build it during DataBind. Paging stays on for invoices but is turned
    ''' off for purchase orders and vendor bills, so all their rows are bound and counted. Retainers
    ''' bind a separate grid.
    ''' </summary>
    Protected Sub ddProjectHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProjectHistory.SelectedIndexChanged
        Session("TotAmt_projcenter") = 0
        If ddProjectHistory.Text = "Invoices" Then
            grdProjectHistory.AllowPaging = True
            Call fp_FillHistoryGrid()
            Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)
        ElseIf ddProjectHistory.Text = Session("PurchaseOrder_CustomLabel") Then
            grdProjectHistory.AllowPaging = False
            Call BindPurchaseOrders()
        ElseIf ddProjectHistory.Text = Session("VNDRCustonLabel") & " Bills" Then
            grdProjectHistory.AllowPaging = False
            Call BindVendorBill()
        ElseIf ddProjectHistory.Text = "Retainers" Then
            Call fp_BindRetainerHistory()
        End If
        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
    End Sub


    ''' <summary>
    ''' When security is on and the user is not SUPERVISOR, it reads two permission strings and
    ''' derives read flags for vendor bills and purchase orders. It then disables the drop-down
    ''' items the user may not read and binds the current selection. Otherwise it selects the first
    ''' item.
    ''' </summary>
    Private Sub fp_implementsecruity()
        ' Sets the user rights so that respective drop down items are hidden

        Dim i, k As Int16 ' Loop counter 
        Dim securitystr As String ' To hold 'UserRights' string
        Dim ar_Securitystr(12), ar_Securitystr_PO(14) As Byte ' Array to hold permisson character in security string 

        ' Both flags default to allowed, so they become False only when a permission string says
        ' so.
        Session("giVB_AllowRead_pc") = True
        Session("giPurchaseOrder_AllowRead_pc") = True

        Try
            'If Invoices Expense(IR) Without security is selected in the grid then execute the block
            If ((Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR")) Then


                'VENDOR BILL ---------------------------------------------------------

                ' Initialize the array with '1' 
                For i = 0 To 12
                    ar_Securitystr(i) = "1"
                Next

                ' Read deniedpermission string from table
                securitystr = gf_GetSecuritySettings(46, Session("gs_UserID"), Session("cnGlobal"), True, False)

                ' Empty fields between pipes are filled with "1". Each Replace pass is
                ' non-overlapping, so runs of empty fields need repeated passes: "|0|||1|" becomes
                ' "|0|1||1|" after one pass and "|0|1|1|1|" after two.
                securitystr = securitystr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Extract the Removes first and last '|' characters ( username string first character and last character)
                ' since there are not in security flag we need to remove those to get true security flag string
                If Left(securitystr, 1) = "|" Then
                    ' Dropping the outer pipes leaves the flags at even positions. "|0|1|1|1|"
                    ' becomes "0|1|1|1", and the loop reads "0", "1", "1", "1" into elements 0 to
                    ' 3.
                    securitystr = Mid(securitystr, 2, securitystr.Length - 2)
                End If

                ' Begin comparing character of security flag
                For i = 0 To Len(Trim(securitystr)) - 1 Step 2
                    ' Each flag character is converted to Byte. A non-digit throws and keeps the
                    ' "1" set just before, and entries beyond the array's 13 slots are dropped by
                    ' the empty Catch blocks.
                    Try
                        ar_Securitystr(k) = "1"
                    Catch
                    End Try
                    Try
                        ar_Securitystr(k) = securitystr.Substring(i, 1)
                    Catch
                    End Try
                    k += 1
                Next


                ' Only the first flag decides read access: a 0 turns vendor bill reading off.
                If ar_Securitystr(0) = 0 Then
                    Session("giVB_AllowRead_pc") = False

                End If

                'PURCHASE ORDER  ---------------------------------------------------------

                ' Initialize the array with '1' 
                For i = 0 To 14
                    ar_Securitystr_PO(i) = "1"
                Next

                ' Read deniedpermission string from table
                securitystr = gf_GetSecuritySettings(44, Session("gs_UserID"), Session("cnGlobal"), True, False)

                securitystr = securitystr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Extract the Removes first and last '|' characters ( username string first character and last character)
                ' since there are not in security flag we need to remove those to get true security flag string
                If Left(securitystr, 1) = "|" Then
                    securitystr = Mid(securitystr, 2, securitystr.Length - 2)
                End If

                ' Begin comparing character of security flag
                For j As Integer = 0 To Len(Trim(securitystr)) - 1 Step 2
                    Try
                        ar_Securitystr_PO(j) = "1"
                    Catch
                    End Try
                    Try
                        ar_Securitystr_PO(j) = securitystr.Substring(j, 1)
                    Catch
                    End Try
                    j += 1
                Next


                ' Likewise, only element 0, taken from the first character, decides purchase order
                ' reading.
                If ar_Securitystr_PO(0) = 0 Then
                    Session("giPurchaseOrder_AllowRead_pc") = False
                End If

                'Hide the drop down items if the user does not have proper rights.

                'Invoices
                If Not (Session("MainSecurity_IR") = True) Then
                    ddProjectHistory.Items(0).Enabled = False
                Else
                    If Not Session("AllowRead_IR") = True Then
                        ddProjectHistory.Items(0).Enabled = False
                    End If
                End If


                ' Purchase Order 
                If Not (Session("MainSecurity_PurchaseOrder") = True) Then
                    ' Each item is disabled unless both its main security flag and its read flag
                    ' are True.
                    ddProjectHistory.Items(1).Enabled = False
                ElseIf Not Session("giPurchaseOrder_AllowRead_pc") = True Then
                    ddProjectHistory.Items(1).Enabled = False
                End If

                'Vendor Bill 
                If Not (Session("MainSecurity_VendorBill") = True) Then
                    ddProjectHistory.Items(2).Enabled = False
                ElseIf Not Session("giVB_AllowRead_pc") = True Then
                    ddProjectHistory.Items(2).Enabled = False
                End If

                ' Binds the currently selected list now, since the first-load code in Page_Load
                ' binds only the invoice list.
                ddProjectHistory_SelectedIndexChanged(Nothing, Nothing)
            Else
                ' Without security the first item is selected, matching the invoice list that
                ' Page_Load binds.
                ddProjectHistory.SelectedIndex = 0
            End If


        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Sets the help link target on every request, just before rendering.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_history_tab.htm','false')")
    End Sub

    ' ________________________________________________________________________________________________
    ' ------------------------------------ Collapsbile Panel code for Retainer ------------------------
    ' ________________________________________________________________________________________________
    Private Sub fp_BindRetainerHistory()
        ' Binds gridRetainerHistory with retainer activity, sorted by the session retainer sort.
        ' It includes retainer payments (invoice number '0'), negated, plus RetainerHistory
        ' entries. These cover the current project or, for a main project, the project and every
        ' descendant.
        Dim str_sql As String
        Dim str_project_filter As String
        Dim dt As DataTable
        Try
            Dim str_ProjectID As String
            Dim arr_sbprojects() As String
            Dim str_SbProject As String
            ' For a main project the filter covers the tree returned by fp_GetAllSubProjects,
            ' which starts from Session("ProjectID") rather than Session("ProjectID_projcenter").
            ' The filter starts as Nothing, which VB concatenates as an empty string.
            If Session("ProjectStatus") IsNot Nothing AndAlso Session("ProjectStatus") <> "" AndAlso Session("ProjectStatus").ToString = "Main" Then
                str_ProjectID = fp_GetAllSubProjects(Session("ProjectID"))
                arr_sbprojects = str_ProjectID.Split(Chr(254))
                For Each str_SbProject In arr_sbprojects
                    str_project_filter = str_project_filter & "TransactionTable.ProjectID='" & str_SbProject.Replace("'", "''") & "' OR "
                Next
                ' Trims the trailing " OR ": for IDs A and B the filter becomes
                ' TransactionTable.ProjectID='A' OR TransactionTable.ProjectID='B'.
                str_project_filter = str_project_filter.Remove(str_project_filter.LastIndexOf(" OR "))
            Else
                str_project_filter = "TransactionTable.ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "' "
            End If

            ' Column aliases come from this first SELECT, and the second is matched by position.
            ' So 'Retainer', InvoiceDate, TransactionInvNum and TransactionInvBillAmt fill Type,
            ' Date, Invoice and Amount, and TransactionID fills both ID columns.
            str_sql = "SELECT ' - Payment' AS [Type],Payment.PayDate AS [Date],'-' AS [Invoice],-(TransactionTable.TransactionPayAmtApplied) AS [Amount],TransactionTable.TransactionID AS [TransactionID],Payment.PayID AS [PayID],TransactionTable.ProjectID AS [ProjectID] "
            str_sql = str_sql & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "

            str_sql = str_sql & "WHERE ( (TransactionTable.TransactionPayAmtApplied<>0)  "
            str_sql = str_sql & "AND (TransactionTable.TransactionInvNum='0') "
            str_sql = str_sql & "AND (" & str_project_filter & ")) "

            str_sql = str_sql & "UNION ALL "

            str_sql = str_sql & "SELECT 'Retainer' ,InvoiceDate ,TransactionInvNum ,TransactionInvBillAmt,TransactionID,TransactionID,ProjectID FROM RetainerHistory "
            ' The same filter is reused for RetainerHistory by swapping the table prefix.
            str_sql = str_sql & "WHERE (" & str_project_filter.Replace("TransactionTable.", "RetainerHistory.") & ")"

            ' The ORDER BY applies to the whole UNION ALL, so the session field must be one of the
            ' aliases above. The default is Date ASC.
            str_sql += "ORDER BY " & Session("SortRetainerField") & " " & Session("SortRetainerOrder")

            str_sql = str_sql & ";"

            dt = Nothing
            dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), str_sql, True)
            gridRetainerHistory.DataSource = dt
            gridRetainerHistory.DataBind()
        Catch ex As Exception
        End Try
        ' Registered even when the query fails. Under the shared "toggleDiv" key, it is dropped if
        ' another displayGrid call was already registered in the same request.
        Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid('retainer');", True)
    End Sub

    ''' <summary>
    ''' Returns the given project ID followed by all its descendants, depth first, joined by
    ''' Chr(254). One query runs per project visited. Example: root R with children C1 and C2, where
    ''' C1 has child G, gives R, C1, G, C2, with children in the order the query returns them.
    ''' </summary>
    Private Function fp_GetAllSubProjects(ByVal strRootProject As String)
        Dim i, lv_project_count As Integer
        Dim strProjectIDs As String = strRootProject
        Dim str_sql As String
        Dim dt As New DataTable

        str_sql = "Select ProjectID from Project where ParentProjectID = '" & strRootProject.Replace("'", "''") & "'"

        dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), str_sql, True)

        lv_project_count = dt.Rows.Count
        If lv_project_count > 0 Then
            For i = 0 To lv_project_count - 1
                strProjectIDs = strProjectIDs & Chr(254) & fp_GetAllSubProjects(dt.Rows(i).Item("ProjectID"))
            Next
        End If

        Return strProjectIDs
    End Function

    ''' <summary>
    ''' Adds each data item's Amount (cell 3, the fourth alias) to the session total. An item whose
    ''' text cannot be converted is skipped by the empty Catch.
    ''' </summary>
    Private Sub gridRetainerHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRetainerHistory.ItemDataBound
        Try

            If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem) Then
                Session("TotAmt_projcenter") += CDbl(e.Item.Cells(3).Text)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same toggle rule as the invoice sort, kept in the retainer session pair, after which the
    ''' retainer grid is rebound.
    ''' </summary>
    Private Sub gridRetainerHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridRetainerHistory.SortCommand
        Try
            If Session("SortRetainerField") = e.SortExpression.ToString Then
                If Session("SortRetainerOrder") = "ASC" Then
                    Session("SortRetainerOrder") = "DESC"
                Else
                    Session("SortRetainerOrder") = "ASC"
                End If
            Else
                Session("SortRetainerField") = e.SortExpression
                Session("SortRetainerOrder") = "ASC"
            End If

            fp_BindRetainerHistory()

        Catch ex As Exception

        End Try
    End Sub

End Class
