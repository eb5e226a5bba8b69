#Region " Imports "
Imports System.Drawing
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
#End Region

Partial Public Class ProjectHistory
    Inherits BasePage

    ''' <summary>
    ''' Shared by BindPurchaseOrders and BindVendorBill, which store their grid tables here under
    ''' the names "PurchaseOrder" and "VendorBills". A DataSet cannot hold two tables with the same
    ''' name. BindPurchaseOrders clears the collection before it adds its table, and it removes its
    ''' detail table before adding the merged one.
    ''' </summary>
    Public _dsVendorBillsAndPruchaseOrder As DataSet = New DataSet
    ''' <summary>
    ''' Holds the transaction count that becomes the grid's VirtualItemCount. Later it is
    ''' overwritten with 1000 and passed by position into the gf_GetDataTable calls.
    ''' </summary>
    Dim fi_TotalRows As Integer
    Dim fi_SortVisited As Short = 0
    ''' <summary>
    ''' Like every field here, this is reset on each request because ASP.NET builds a new page
    ''' instance per request. On postbacks fp_FillHistoryGrid therefore finds it empty and rebuilds
    ''' the clause itself.
    ''' </summary>
    Dim fi_WhereClause As String = ""

    ''' <summary>
    ''' On the first request it reads the project from the query string into session, sets labels
    ''' and sort defaults, and fills the invoice view once. On postbacks it only refills the invoice
    ''' view. Control events such as paging, sorting or changing the view run after Load, so their
    ''' handlers rebind over this fill.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lb_IsFillHistoryGrid As Integer = 0
        ' If the session's stored ID does not match the current session, the request is treated as
        ' expired. The message is written and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            lb_IsFillHistoryGrid = 1
            ' The running total starts at zero so that grdProjectHistory_ItemDataBound sums only
            ' the rows bound by the fill below.
            Session("TotAmt") = 0
            ' The project ID is kept in session because every later query and postback reads it
            ' from there, not from the request.
            If Not Request.Params("ProjectHistoryID") Is Nothing Then
                Session("ProjectIDHistoryTab") = Server.UrlDecode(Request.Params("ProjectHistoryID"))
                fi_WhereClause = gf_GetSubLevelsOfProject(Session("ProjectIDHistoryTab"))
                'Since subprojects are also liked to their parentprojects Transactions
                'all the filters must have TransactionTable.
                fi_WhereClause = fi_WhereClause.Replace("ProjectID", "TransactionTable.ProjectID")
            End If
            ' The name is only shown in a label. It is HTML-encoded in fp_DisplayCustomLabels.
            If Not Request.Params("ProjectName") Is Nothing Then
                Session("ProjectName") = Request.Params("ProjectName")
            End If

            fp_DisplayCustomLabels()
            ' This must run before the fill. The invoice query's ORDER BY reads SortInvoiceField
            ' and SortInvoiceOrder from session, and if they were unset the ToString call would
            ' throw inside fp_FillHistoryGrid's empty Catch, leaving the grid unbound.
            fp_sortSessionInitialize()
            fp_FillHistoryGrid()
            ' The total label is only written when the sum is non-zero. Otherwise it keeps its
            ' markup text.
            If Session("TotAmt") IsNot Nothing Then
                If Session("TotAmt") <> 0 Then
                    Me.lblTotAmt.Text = "Total: " & FormatCurrency(CType(Session("TotAmt"), Decimal), CInt(Session("Decimal_Places")))
                End If
            End If
            fp_CheckInvoiceWithBalance()
        End If
        ' The flag stays 0 on every postback, so the invoice grid and the opening-balance button
        ' are rebuilt before any control event handler runs.
        If lb_IsFillHistoryGrid = 0 Then
            fp_FillHistoryGrid()
            fp_CheckInvoiceWithBalance()
        End If
    End Sub

    ''' <summary>
    ''' These are the default sort keys. The invoice and retainer values are pasted straight into
    ''' ORDER BY clauses, so they must be output aliases of those queries: TranDate in
    ''' fp_FillHistoryGrid and Date in fp_BindRetainerHistory.
    ''' </summary>
    Private Sub fp_sortSessionInitialize()
        Session("SortRetainerField") = "Date"
        Session("SortRetainerOrder") = "ASC"
        Session("SortInvoiceField") = "TranDate"
        Session("SortInvoiceOrder") = "ASC"
        Session("SortPrjPOField") = ""
        Session("SortPrjPOOrder") = "ASC"
        Session("SortVBField") = ""
        Session("SortVBOrder") = "ASC"
    End Sub
    ''' <summary>
    ''' Switches the opening-balance button between "Enter" and "Edit" depending on whether the
    ''' project already has a transaction flagged IsBBF=-1. It then wires the button to open the
    ''' manual-invoice window for that invoice number.
    ''' </summary>
    Private Sub fp_CheckInvoiceWithBalance()

        Dim ls_Query As String = String.Empty
        Dim ls_CreditInvNum As String = ""

        ' The rows are ordered by TransactionInvNum descending, so when several flagged rows exist
        ' the value read back is the one listed first.
        ls_Query = "SELECT TransactionInvNum FROM TransactionTable WHERE ProjectID='" & Replace(Session("ProjectIDHistoryTab") & "", "'", "''") & "' AND IsBBF=-1 ORDER BY TransactionInvNum DESC;"
        ls_CreditInvNum = gf_ExecuteQueryScalar(ls_Query, Session("CnGlobal"))

        ' In Visual Basic, comparing a Nothing string with "" gives equality, so a missing result
        ' also takes the "Enter" branch and leaves the invoice number empty in the URL.
        If ls_CreditInvNum <> "" Then
            ' Replace only changes the caption if it contains the word being swapped. A caption
            ' with neither "Enter" nor "Edit" is left as it is.
            Me.btnOpeningBalance.Text = Me.btnOpeningBalance.Text.Replace("Enter", "Edit")
        Else
            Me.btnOpeningBalance.Text = Me.btnOpeningBalance.Text.Replace("Edit", "Enter")
        End If

        ' The trailing "return false" stops the button from posting back, so clicking it only
        ' opens the popup.
        Me.btnOpeningBalance.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Billing/CreateManualInvoice.aspx?fBBFInvNum=" & ls_CreditInvNum & "','CreateMI','status=0,top=230,left=212,toolbar=0,height=710,scrollbars=0,resizable=0, width=810');Nwnd.focus(); return false;")

    End Sub
    ''' <summary>
    ''' Rebuilds the grid's columns from a DataTable in the table's own column order. ItemDataBound
    ''' relies on that order when it reads cells by fixed index.
    ''' </summary>
    Private Sub fp_MakeGridColumns(ByVal dt As DataTable)
        Dim lo_BoundColumn As BoundColumn
        Dim ii As Integer

        ' Clear the Columns collection.
        grdProjectHistory.Columns.Clear()

        ' Add the column headers as text.
        For ii = 0 To dt.Columns.Count - 1
            ' A column captioned "Sel" gets no grid column at all. Every later column therefore
            ' shifts left by one cell index.
            If dt.Columns(ii).Caption <> "Sel" Then
                lo_BoundColumn = New BoundColumn
                lo_BoundColumn.HeaderText = dt.Columns(ii).Caption
                lo_BoundColumn.DataField = dt.Columns(ii).ColumnName
                ' Helper and ID columns are still bound but hidden.
                If dt.Columns(ii).ColumnName = "ClientID" Or dt.Columns(ii).ColumnName = "PODetailID" Or dt.Columns(ii).ColumnName = "Units" Or dt.Columns(ii).ColumnName = "UR" Or dt.Columns(ii).ColumnName = "ProjectID" Then
                    lo_BoundColumn.Visible = False
                Else
                    lo_BoundColumn.Visible = True
                End If
                ' For the VendorBills table this second test sets Visible on every column, so it
                ' replaces the result of the first test. Only VendorBillID, TransactionID,
                ' TEBillStatus and ProjectID end up hidden.
                If dt.TableName = "VendorBills" Then
                    If dt.Columns(ii).ColumnName = "VendorBillID" Or dt.Columns(ii).ColumnName = "TransactionID" Or dt.Columns(ii).ColumnName = "TEBillStatus" Or dt.Columns(ii).ColumnName = "ProjectID" Then
                        lo_BoundColumn.Visible = False
                    Else
                        lo_BoundColumn.Visible = True
                    End If
                End If
                ' DateTime columns use the short-date format and Decimal columns use the currency
                ' format. The cell text that ItemDataBound converts to Double is this formatted
                ' text.
                If dt.Columns(ii).DataType Is System.Type.GetType("System.DateTime") Then
                    lo_BoundColumn.DataFormatString = "{0:d}"
                End If
                If dt.Columns(ii).DataType Is System.Type.GetType("System.Decimal") Then
                    lo_BoundColumn.DataFormatString = "{0:c}"
                End If
                grdProjectHistory.Columns.Add(lo_BoundColumn)
            End If
        Next ii
    End Sub
    ''' <summary>
    ''' Replaces the default captions with the session's custom labels for projects, purchase orders
    ''' and vendors. Project ID and name are HTML-encoded before display.
    ''' </summary>
    Private Sub fp_DisplayCustomLabels()

        Try

            Me.lblProjHistory.Text = Session("gs_Project_CusLabels_0") & " History:"
            If (Session("gs_Project_CusLabels_0") & "") <> "" Then
                If (Session("ProjectIDHistoryTab") & "") <> "" Then
                    Me.lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID : " & Server.HtmlEncode(Session("ProjectIDHistoryTab") & "")
                End If
                If (Session("ProjectName") & "") <> "" Then
                    Me.lblProjName.Text = Session("gs_Project_CusLabels_0") & " Name : " & Server.HtmlEncode(Session("ProjectName") & "")
                End If

            End If

            ' The view dropdown's items at positions 1 and 2 are renamed here. The view handlers
            ' identify the selected view by comparing its Text with these same session labels. If
            ' an exception occurs, the empty Catch leaves the remaining captions unchanged.
            If (Session("PurchaseOrder_CustomLabel") & "") <> "" Then
                Me.ddProjectHistyoryViews.Items(1).Text = Session("PurchaseOrder_CustomLabel")
            End If

            If (Session("VNDRCustonLabel") & "") <> "" Then
                Me.ddProjectHistyoryViews.Items(2).Text = Session("VNDRCustonLabel") & " Bills"
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds and binds the invoice view: invoices, payments, retainer entries, credits, debits and
    ''' write-offs for the project and its sub-levels. All rows come back in one UNION with the same
    ''' six columns. PageNumber 0 means the first page.
    ''' </summary>
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        Dim ls_sql, ls_PrjID As String
        Dim ldt_tmp As DataTable

        grdProjectHistory.PageSize = CInt(ddRows.SelectedValue)
        Try
            ls_sql = ""
            ls_PrjID = Session("ProjectIDHistoryTab")
            ' With no project in session nothing is bound, and the grid keeps whatever it showed
            ' before.
            If ls_PrjID = "" Then : Exit Sub : End If

            If PageNumber = 0 Then
                grdProjectHistory.CurrentPageIndex = 0
            Else
                grdProjectHistory.CurrentPageIndex = PageNumber
            End If

            grdProjectHistory.PageSize = CInt(ddRows.SelectedValue)
            ' The count only covers rows whose ProjectID equals the project itself, not its
            ' sub-levels. It sets the grid's VirtualItemCount and decides whether the grid is
            ' shown.
            fi_TotalRows = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM TransactionTable WHERE TransactionTable.ProjectID = '" & ls_PrjID.Replace("'", "''") & "';", Session("cnGlobal"), "Double")
            grdProjectHistory.VirtualItemCount = fi_TotalRows
            ' A count of zero does not hide the grid. It keeps its earlier Visible state.
            If fi_TotalRows > 0 Then
                grdProjectHistory.Visible = True
            End If
            ' This is the postback path: the field is empty on a new page instance, so the
            ' sub-level filter is rebuilt here exactly as on first load.
            If fi_WhereClause = String.Empty Then
                fi_WhereClause = gf_GetSubLevelsOfProject(Session("ProjectIDHistoryTab"))
                'Since subprojects are also liked to their parentprojects Transactions
                'all the filters must have TransactionTable.
                fi_WhereClause = fi_WhereClause.Replace("ProjectID", "TransactionTable.ProjectID")
            End If

            ' Invoices are rows with no PayID and carry a positive amount. Each branch labels its
            ' rows through TranType, and grdProjectHistory_ItemDataBound tests that label in cell
            ' 0.
            ls_sql = "SELECT ' Invoice' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "TransactionTable.TransactionInvBillAmt AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (TransactionTable.PayID IS NULL) AND " & fi_WhereClause
            ls_sql &= "UNION "
            ' Payment, Credit, Debit and Writeoff rows negate TransactionPayAmtApplied so that
            ' they reduce the running total. For example, an invoice of 500 and a payment of 200
            ' give rows of +500 and −200, totalling 300.
            ls_sql &= "SELECT '.   Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql &= "TransactionTable.PayID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (TransactionTable.PayID IS NOT NULL) AND " & fi_WhereClause
            ' PayMethod values '3', '6' and '4' are left out of the Payment branch because each
            ' has its own labelled branch below.
            ls_sql &= " AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')"
            ls_sql &= "UNION "
            ' Retainer Applied rows are unpaid invoice rows that have a positive retainer amount.
            ' Their amount is added, not negated.
            ls_sql &= "SELECT '.   Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (TransactionTable.InvRetainerAmtApplied>0) AND (TransactionTable.PayID IS NULL) "
            ls_sql &= "AND " & fi_WhereClause
            ls_sql &= "UNION "
            ' A PayMethod 'A' row also passes the Payment branch's filter. It therefore appears
            ' twice: once as a negative Payment and once as a positive Retainer Used. UNION keeps
            ' both because their TranType differs, and they cancel in the total.
            ls_sql &= "SELECT '.   Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql &= "TransactionTable.PayID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (Payment.PayMethod = 'A') AND (TransactionTable.PayID IS NOT NULL) "
            ls_sql &= "AND " & fi_WhereClause
            ls_sql &= "UNION "
            ' Credit, Debit and Writeoff differ only in their TranType text and their PayMethod
            ' filter.
            ls_sql &= "SELECT '.   Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql &= "TransactionTable.PayID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_sql &= "AND " & fi_WhereClause
            ls_sql &= " AND (Payment.PayMethod='3') "
            ls_sql &= "UNION "
            ls_sql &= "SELECT '.   Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql &= "TransactionTable.PayID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_sql &= "AND " & fi_WhereClause
            ls_sql &= " AND (Payment.PayMethod='6') "
            ls_sql &= "UNION "
            ls_sql &= "SELECT '.   Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql &= "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql &= "TransactionTable.PayID AS TranID "
            ls_sql &= "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_sql &= "AND " & fi_WhereClause
            ls_sql &= " AND (Payment.PayMethod='4') "
            ' The ORDER BY applies to the whole UNION, so the session field must name one of the
            ' output aliases (TranType, TranDate, Invoice, Amount, ProjectID or TranID).
            ls_sql += "ORDER BY " & Session("SortInvoiceField").ToString & " " & Session("SortInvoiceOrder").ToString & ";"
            ldt_tmp = Nothing
            ' VirtualItemCount already holds the real count from above. Only the value passed into
            ' gf_GetDataTable becomes 1000.
            fi_TotalRows = 1000
            ldt_tmp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, PageNumber, CShort(ddRows.SelectedValue), fi_TotalRows, False)
            grdProjectHistory.DataSource = ldt_tmp
            grdProjectHistory.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every grid item, including the header. It shades Invoice rows, relabels rows whose
    ''' invoice cell is "0" as Retainer, and adds each data row's amount to Session("TotAmt")
    ''' according to the bound table.
    ''' </summary>
    Protected Sub grdProjectHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectHistory.ItemDataBound
        If e.Item.Cells(0).Text = "Invoice" Then
            e.Item.BackColor = System.Drawing.Color.AliceBlue
        End If
        ' Cell 2 is the Invoice column in the invoice query's order. An invoice number of "0" is
        ' the same marker fp_BindRetainerHistory uses to select retainer payments.
        If e.Item.Cells(2).Text = "0" Then
            e.Item.Cells(0).Text = "Retainer"
        End If
        ' This assumes DataSource is a DataTable, which holds for every bind in this page.
        Dim ls_table As String = DirectCast(grdProjectHistory.DataSource(), DataTable).TableName
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                ' The amount cell differs per table. For WS it is cell 3 (Amount in the invoice
                ' query). For PurchaseOrder it is cell 9, because the merged table's columns are
                ' POID, PONumber, VendorID, ClientID, PODate, PODetailID, ProjectID, Units, UR,
                ' Amount. For VendorBills it is cell 8, where Amount follows eight columns.
                If ls_table = "WS" Then
                    Session("TotAmt") += CType(e.Item.Cells(3).Text, Double)
                ElseIf ls_table = "PurchaseOrder" Then
                    Session("TotAmt") += CType(e.Item.Cells(9).Text, Double)
                ElseIf ls_table = "VendorBills" Then
                    Session("TotAmt") += CType(e.Item.Cells(8).Text, Double)
                End If

        End Select
    End Sub
    ''' <summary>
    ''' The page index is set first and then passed through. Index 0 takes fp_FillHistoryGrid's
    ''' first-page branch.
    ''' </summary>
    Protected Sub grdProjectHistory_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectHistory.PageIndexChanged
        grdProjectHistory.CurrentPageIndex = e.NewPageIndex
        fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' The grid returns to the first page so the current index cannot point past the last page
    ''' under the new page size.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        grdProjectHistory.CurrentPageIndex = 0
        fp_FillHistoryGrid()
    End Sub

    ''' <summary>
    ''' Clicking the current sort column flips between ASC and DESC, while clicking a different
    ''' column sorts it ascending. For example, TranDate ASC becomes TranDate DESC on a second
    ''' click, and a click on Amount gives Amount ASC.
    ''' </summary>
    Protected Sub grdProjectHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectHistory.SortCommand
        If Me.ddProjectHistyoryViews.Text = "Invoices" Then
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
            ' The sort is applied to the current page rather than restarting at page 0. The
            ' startup script calls displayGrid() so the grid stays visible after the postback.
            fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
            Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)
        ElseIf Me.ddProjectHistyoryViews.Text = Session("PurchaseOrder_CustomLabel") Then
            BindPurchaseOrders()
        ElseIf Me.ddProjectHistyoryViews.Text = Session("VNDRCustonLabel") & " Bill" Then
            BindVendorBill()
        End If
    End Sub

    ''' <summary>
    ''' Switches the grid between invoices, purchase orders, vendor bills and retainers, then shows
    ''' the new total.
    ''' </summary>
    Protected Sub ddProjectHistyoryViews_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProjectHistyoryViews.SelectedIndexChanged
        ' The reset discards the amounts already added during Page_Load's postback refill of the
        ' invoice grid. Without it, the total would include both views.
        Session("TotAmt") = 0
        If Me.ddProjectHistyoryViews.Text = "Invoices" Then
            ' Paging is only enabled for the invoice view. The purchase-order and vendor-bill
            ' tables are bound in full.
            grdProjectHistory.AllowPaging = True
            fp_FillHistoryGrid()
            Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)
        ElseIf Me.ddProjectHistyoryViews.Text = Session("PurchaseOrder_CustomLabel") Then
            grdProjectHistory.AllowPaging = False
            BindPurchaseOrders()
        ElseIf Me.ddProjectHistyoryViews.Text = Session("VNDRCustonLabel") & " Bills" Then
            grdProjectHistory.AllowPaging = False
            BindVendorBill()
        ElseIf Me.ddProjectHistyoryViews.Text = "Retainers" Then
            ' Retainers bind a separate grid, gridRetainerHistory, whose own ItemDataBound builds
            ' the total shown below.
            fp_BindRetainerHistory()
        End If

        ' Unlike Page_Load, this always writes the label, even when the total is zero.
        Me.lblTotAmt.Text = "Total: " & FormatCurrency(CType(Session("TotAmt"), Decimal), CInt(Session("Decimal_Places")))
    End Sub

    ''' <summary>
    ''' Loads one row per purchase-order detail line for the project and works out each line's
    ''' received quantity and status. It then merges the lines into one row per project and POID,
    ''' recomputing status on the totals, and binds the result.
    ''' </summary>
    Private Sub BindPurchaseOrders()
        Dim ldt_PurchaseOrder, ldt_PurchaseOrderMerged, ldt_PORecv As DataTable 'Created New for Unique_ID
        Dim lda_Adapter As OleDbDataAdapter
        Dim lc_ProjId As String = Session("ProjectIDHistoryTab").ToString.Trim
        ldt_PORecv = New DataTable

        Dim strSql As String
        ' Clearing first lets the "PurchaseOrder" name be reused, since adding a second table with
        ' the same name would throw.
        _dsVendorBillsAndPruchaseOrder.Tables.Clear()


        strSql = "SELECT MAX(PurchaseOrder.PONumber) AS PONumber, MAX(PurchaseOrder.VendorID) AS VendorID, MAX(PurchaseOrder.ClientID) AS ClientID, MAX(PurchaseOrder.PODate) AS PODate, "
        ' On the SQL provider the IDs are cast to VARCHAR before MAX, because SQL Server's MAX
        ' does not accept uniqueidentifier values.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSql = strSql & "MAX(CAST(PurchaseOrder.POID AS VARCHAR(100))) AS POID, MAX(CAST(PurchaseOrderDetail.PODetailID AS VARCHAR(100))) "
        Else
            strSql = strSql & "MAX(PurchaseOrder.POID) AS POID, MAX(PurchaseOrderDetail.PODetailID) "
        End If
        strSql = strSql & "AS PODetailID, MAX(PurchaseOrderDetail.ProjectID) AS ProjectID, SUM(PurchaseOrderDetail.Units) AS Units, SUM(PurchaseOrderDetail.Units * PurchaseOrderDetail.Rate) AS Amount, "
        ' Status and UR are placeholder columns in the result. The loop below fills them in.
        strSql = strSql & "'' AS Status, 0 AS UR FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = PurchaseOrderDetail.POID) "
        strSql = strSql & "WHERE PurchaseOrderDetail.ProjectID = '" & lc_ProjId.Replace("'", "''") & "' "
        strSql = strSql & "GROUP BY PurchaseOrderDetail.PODetailID "
        strSql = strSql & ";"

        ldt_PurchaseOrder = New DataTable
        lda_Adapter = New OleDbDataAdapter(strSql, CType(Session("cnGlobal"), OleDbConnection))
        lda_Adapter.Fill(ldt_PurchaseOrder)
        _dsVendorBillsAndPruchaseOrder.Tables.Add(ldt_PurchaseOrder)
        _dsVendorBillsAndPruchaseOrder.Tables(0).TableName = "PurchaseOrder"

        ldt_PurchaseOrder = Nothing
        lda_Adapter.Dispose()

        ' Sums received units per detail line of this project. The loop below matches these sums
        ' to order lines by PODetailID.
        strSql = "SELECT  PurchaseOrderReceived.PODetailID, SUM(UnitsReceived) AS UR FROM PurchaseOrderReceived INNER JOIN PurchaseOrderDetail "
        strSql = strSql & "ON PurchaseOrderReceived.PODetailID = PurchaseOrderDetail.PODetailID "
        strSql = strSql & "WHERE PurchaseOrderDetail.ProjectID = '" & lc_ProjId.Replace("'", "''") & "' "
        strSql = strSql & "GROUP BY PurchaseOrderReceived.PODetailID;"


        ldt_PORecv.TableName = "PurchaseOrderReceived"
        ldt_PORecv = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 1, fi_TotalRows, 10, False)
        Dim dr_cal, dr_porecv, dr_tmpPO, dr_tmpPOMerged, dr_tmp As DataRow
        Dim unitRecv As Decimal

        ' With CaseSensitive off, the string comparisons in the Select filters below ignore letter
        ' case.
        _dsVendorBillsAndPruchaseOrder.CaseSensitive = False
        ' Status per line: nothing received means Open, received equal to ordered means Closed,
        ' and less than ordered means Partially Received. For example, 10 ordered and 4 received
        ' gives Partially Received. Receiving more than ordered matches no branch and leaves the
        ' empty Status from the query.
        For Each dr_cal In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Rows
            unitRecv = 0
            For Each dr_porecv In ldt_PORecv.Select("PODetailID='" & dr_cal("PODetailID").ToString & "'")
                unitRecv += Decimal.Parse(dr_porecv("UR").ToString)
            Next
            If unitRecv = 0 Then
                dr_cal("Status") = "Open"
            ElseIf Decimal.Parse(dr_cal("Units").ToString) = unitRecv Then
                dr_cal("Status") = "Closed"
            ElseIf Decimal.Parse(dr_cal("Units").ToString) > unitRecv Then
                dr_cal("Status") = "Partially Received"
            End If
            dr_cal("UR") = unitRecv
        Next

        'Merging PO details based on PO ID, as we need to display Unique_ID only
        '(multiple Project_ID may exist within one POID)
        ldt_PurchaseOrderMerged = New DataTable("PurchaseOrder")
        ldt_PurchaseOrderMerged.Columns.Add("POID", GetType(String))
        ldt_PurchaseOrderMerged.Columns.Add("PONumber", GetType(String))

        ldt_PurchaseOrderMerged.Columns.Add("VendorID", GetType(String))
        ldt_PurchaseOrderMerged.Columns.Add("ClientID", GetType(String))
        ldt_PurchaseOrderMerged.Columns.Add("PODate", GetType(DateTime))
        ldt_PurchaseOrderMerged.Columns.Add("PODetailID", GetType(Guid))

        ldt_PurchaseOrderMerged.Columns.Add("ProjectID", GetType(String))
        ldt_PurchaseOrderMerged.Columns.Add("Units", GetType(Decimal))
        ldt_PurchaseOrderMerged.Columns.Add("UR", GetType(Decimal))
        ldt_PurchaseOrderMerged.Columns.Add("Amount", GetType(Decimal))
        ldt_PurchaseOrderMerged.Columns.Add("Status", GetType(String))

        ' Each distinct ProjectID and POID pair becomes one merged row. Units, UR and Amount are
        ' summed across its lines, while the header fields and PODetailID come from the last
        ' matching line.
        For Each dr_tmp In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.ToTable(True, {"ProjectID", "POID"}).Rows
            dr_tmpPOMerged = ldt_PurchaseOrderMerged.NewRow
            dr_tmpPOMerged("UR") = 0
            dr_tmpPOMerged("Units") = 0
            dr_tmpPOMerged("Amount") = 0
            For Each dr_tmpPO In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Select("ProjectID='" & dr_tmp("ProjectID").ToString & "' AND POID='" & dr_tmp("POID").ToString & "'")
                dr_tmpPOMerged.Item("Units") += Decimal.Parse(dr_tmpPO.Item("Units").ToString)
                dr_tmpPOMerged.Item("UR") += Decimal.Parse(dr_tmpPO.Item("UR").ToString)
                dr_tmpPOMerged.Item("Amount") += Decimal.Parse(dr_tmpPO.Item("Amount").ToString)
                dr_tmpPOMerged("PODetailID") = dr_tmpPO("PODetailID")
                dr_tmpPOMerged("POID") = CType(dr_tmpPO("POID").ToString, String)
                dr_tmpPOMerged("PONumber") = CType(dr_tmpPO("PONumber").ToString, String)
                dr_tmpPOMerged("VendorID") = CType(dr_tmpPO("VendorID").ToString, String)
                dr_tmpPOMerged("ClientID") = CType(dr_tmpPO("ClientID").ToString, String)
                dr_tmpPOMerged("PODate") = CType(dr_tmpPO("PODate").ToString, String)
                dr_tmpPOMerged("ProjectID") = CType(dr_tmpPO("ProjectID").ToString, String)
            Next
            ' Status is recomputed on the merged totals. For example, lines of 5 ordered/5
            ' received and 3 ordered/0 received sum to 8 ordered and 5 received, giving Partially
            ' Received.
            If Decimal.Parse(dr_tmpPOMerged("UR").ToString) = 0 Then
                dr_tmpPOMerged("Status") = "Open"
            ElseIf Decimal.Parse(dr_tmpPOMerged("Units").ToString) = Decimal.Parse(dr_tmpPOMerged("UR").ToString) Then
                dr_tmpPOMerged("Status") = "Closed"
            ElseIf Decimal.Parse(dr_tmpPOMerged("Units").ToString) > Decimal.Parse(dr_tmpPOMerged("UR").ToString) Then
                dr_tmpPOMerged("Status") = "Partially Received"
            End If
            ldt_PurchaseOrderMerged.Rows.Add(dr_tmpPOMerged)
        Next

        ' The detail table must be removed before the merged table, which is also named
        ' "PurchaseOrder", can be added.
        _dsVendorBillsAndPruchaseOrder.Tables.Remove("PurchaseOrder")
        _dsVendorBillsAndPruchaseOrder.Tables.Add(ldt_PurchaseOrderMerged)

        'now merged the PurchaseOrderData based on Unique ID

        grdProjectHistory.DataSource = Nothing

        ' Columns are built from the merged table before binding so that they follow its column
        ' order.
        fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))

        ' A DataTable binds through its DefaultView, so this RowFilter limits the grid to the
        ' session's project.
        _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.RowFilter = "ProjectID='" & Session("ProjectIDHistoryTab").ToString.Trim & "'"
        grdProjectHistory.DataSource = _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder")
        grdProjectHistory.DataBind()
        ' After binding, the first column (POID, from the merged table's order) is hidden.
        grdProjectHistory.Columns(0).Visible = False
        Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)

    End Sub
    ''' <summary>
    ''' Lists the project's vendor bills, excluding IsSystem bills. Time-entry and expense amounts
    ''' are summed per bill, and each bill's billed status comes from the spread of TEBillStatus
    ''' values in TimeExpense.
    ''' </summary>
    Private Sub BindVendorBill()
        ' This function bind Vendor Bill Detail Grid.
        '====================================================================================================================

        '====================================================================================================================
        Dim ls_sql, ls_BillStatusMin, ls_BillStatusMax As String
        Dim ldt_tmp, ldt_VendorBillGroup, ldt_VendorBillGroupDistinct, ldt_BillStatus As DataTable
        Dim ldr_row, ldr_grid, dr_porg As DataRow
        Dim ldec_Amt As Decimal

        ldt_tmp = New DataTable

        'Get Dataset for Vendor Bill/Expense Log of the current project

        ls_sql = "SELECT "
        ' As with purchase orders, the GUID IDs are cast to VARCHAR on the SQL provider before MAX
        ' is applied.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(VendorBill.VendorBillID) "
        End If
        ls_sql = ls_sql & "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(TimeEntry.TransactionID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(TimeEntry.TransactionID) "
        End If
        ls_sql = ls_sql & "AS TransactionID, MAX(TimeEntry.TEBillStatus) AS TEBillStatus, "
        ' The time amount is the base WUD*TEHours*TEBillRate plus three percentage taxes. For
        ' example, WUD 1, 10 hours at 50 with TETax1 10 gives 500 + 50 = 550.
        ls_sql = ls_sql & "SUM(((TimeEntry.WUD * TEHours * TEBillRate) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax1) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax2) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax3) / 100))) AS Amount "
        ls_sql = ls_sql & "FROM VendorBill, TimeEntry WHERE (VendorBill.VendorBillID = TimeEntry.VendorBillID) "
        ls_sql = ls_sql & "AND (TimeEntry.ProjectID = '" & Session("ProjectIDHistoryTab").ToString.Trim.Replace("'", "''") & "') "
        ' exclude system vendorbill systwm vendorbill created for time off for expenses
        ls_sql = ls_sql & " AND (VendorBill.IsSystem=0 OR VendorBill.IsSystem IS NULL) "
        ls_sql = ls_sql & "GROUP BY VendorBill.VendorBillID "
        ' The expense half produces the same columns, so one bill can come back as two rows: one
        ' for time and one for expenses.
        ls_sql = ls_sql & "UNION SELECT "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(VendorBill.VendorBillID) "
        End If
        ls_sql = ls_sql & "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(ExpenseLog.TransactionID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(ExpenseLog.TransactionID) "
        End If
        ls_sql = ls_sql & "AS TransactionID, MAX(ExpenseLog.ELBilled) AS TEBillStatus, SUM(ExpenseLog.ELChgAmt) AS Amount "
        ls_sql = ls_sql & "FROM VendorBill, ExpenseLog WHERE (VendorBill.VendorBillID = ExpenseLog.VendorBillID) "
        ls_sql = ls_sql & "AND (ExpenseLog.ProjectID = '" & Session("ProjectIDHistoryTab").ToString.Trim.Replace("'", "''") & "') "
        ' exclude system vendorbill i.e Vendorbill created for timeoff
        ls_sql = ls_sql & " AND (VendorBill.IsSystem=0 OR VendorBill.IsSystem IS NULL) "
        ls_sql = ls_sql & "GROUP BY VendorBill.VendorBillID "
        ls_sql = ls_sql & ";"

        ldt_tmp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, fi_TotalRows, 10, False)
        'Create Empty VendorBilgroup
        ldt_VendorBillGroup = New DataTable("VendorBills")
        ldt_VendorBillGroup.Columns.Add("BillNumber", GetType(String))
        ldt_VendorBillGroup.Columns.Add("VendorID", GetType(String))
        ldt_VendorBillGroup.Columns.Add("BillDate", GetType(DateTime))
        ldt_VendorBillGroup.Columns.Add("BillDueDate", GetType(DateTime))
        ldt_VendorBillGroup.Columns.Add("VendorBillID", GetType(Guid))
        ldt_VendorBillGroup.Columns.Add("TransactionID", GetType(Guid))
        ldt_VendorBillGroup.Columns.Add("TEBillStatus", GetType(String))
        ldt_VendorBillGroup.Columns.Add("ProjectID", GetType(String))
        ldt_VendorBillGroup.Columns.Add("Amount", GetType(Decimal))
        ldt_VendorBillGroup.Columns.Add("Status", GetType(String))

        'Adding unique BillID of vbill for Grid
        ldt_VendorBillGroupDistinct = New DataTable
        ' Distinct bill IDs drive the grouping. A bill with a 550 time row and a 120 expense row
        ' becomes one grid row with Amount 670.
        ldt_VendorBillGroupDistinct = ldt_tmp.DefaultView.ToTable(True, {"VendorBillID"})
        'add Unique VBill to VendorBill group
        'Sum of total tansaction which belongs to this vbData(Time+Expense). put it in Amount column of Master grid

        For Each dr_porg In ldt_VendorBillGroupDistinct.Rows
            ' Header fields are copied from the last matching row.
            ldr_grid = ldt_VendorBillGroup.NewRow
            ldec_Amt = 0
            For Each ldr_row In ldt_tmp.Select("VendorBillID='" & dr_porg("VendorBillID").ToString & "'")

                ldr_grid("VendorBillID") = ldr_row("VendorBillID")
                ldr_grid("BillNumber") = ldr_row("BillNumber")
                ldr_grid("VendorID") = ldr_row("VendorID")
                ldr_grid("BillDate") = ldr_row("BillDate")
                ldr_grid("BillDueDate") = ldr_row("BillDueDate")
                ldr_grid("TransactionID") = ldr_row("TransactionID")
                ldr_grid("TEBillStatus") = ldr_row("TEBillStatus")
                ldec_Amt += Decimal.Parse(ldr_row("Amount").ToString)

            Next
            ldr_grid("Amount") = ldec_Amt
            ' ProjectID is set to the session project so that the RowFilter applied before binding
            ' keeps every grouped row.
            ldr_grid("ProjectID") = Session("ProjectIDHistoryTab").ToString.Trim
            ldt_VendorBillGroup.Rows.Add(ldr_grid)
        Next

        'populating status of vnder bill
        ldt_BillStatus = New DataTable
        ' Status rules from MIN and MAX: N..P means Partially Billed, P..P means Billed, and N..N
        ' means Not Billed. Any other pair, or no rows, leaves Status empty.
        Try
            For Each ldr_grid In ldt_VendorBillGroup.Rows
                ls_sql = "SELECT MIN(TimeExpense.TEBillStatus) AS BS_MIN, MAX( TimeExpense.TEBillStatus) AS BS_MAX "
                ls_sql = ls_sql & "FROM TimeExpense WHERE VendorBillID="
                ' The GUID literal is written differently per provider: quoted braces for SQL, and
                ' the {guid {...}} form otherwise.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_sql = ls_sql & "'{" & ldr_grid("VendorBillID").ToString & "}';"
                Else
                    ls_sql = ls_sql & " {guid {" & ldr_grid("VendorBillID").ToString & "}};"
                End If

                ldt_BillStatus = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, fi_TotalRows, 10, False)
                If Not ldt_BillStatus Is Nothing AndAlso ldt_BillStatus.Rows.Count > 0 Then
                    ls_BillStatusMin = CType(ldt_BillStatus.Rows(0)("BS_MIN") & "", String)
                    ls_BillStatusMax = CType(ldt_BillStatus.Rows(0)("BS_MAX") & "", String)

                    If ls_BillStatusMin = "N" AndAlso ls_BillStatusMax = "P" Then
                        ldr_grid("Status") = "Partially Billed"
                    ElseIf ls_BillStatusMin = "P" AndAlso ls_BillStatusMax = "P" Then
                        ldr_grid("Status") = "Billed"
                    ElseIf ls_BillStatusMin = "N" AndAlso ls_BillStatusMax = "N" Then
                        ldr_grid("Status") = "Not Billed"
                    End If
                End If
            Next
        Catch ex As Exception
            ' A failure is reported through gp_ExceptionHandler. Bills not yet reached keep an
            ' empty Status, and the grid is still bound below.
            gp_ExceptionHandler(ex, False, "")
        End Try

        _dsVendorBillsAndPruchaseOrder.Tables.Add(ldt_VendorBillGroup)

        'set datasource to null otherwise session store two table of same name and
        ' added added in dataset thow error Table Vendorbill already excist in collection

        grdProjectHistory.DataSource = Nothing
        ' Columns are built from the grouped table. fp_MakeGridColumns hides its ID and
        ' status-code columns.
        fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))
        _dsVendorBillsAndPruchaseOrder.Tables("VendorBills").DefaultView.RowFilter = "ProjectID='" & Session("ProjectIDHistoryTab").ToString.Trim & "'"
        grdProjectHistory.DataSource = _dsVendorBillsAndPruchaseOrder.Tables("VendorBills")
        grdProjectHistory.DataBind()
        Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid();", True)

    End Sub

#Region " Retainer Retainer History "

    ''' <summary>
    ''' Binds the retainer grid. It combines retainer payments recorded against invoice number '0'
    ''' with RetainerHistory rows, for either the project alone or, when ProjectStatus is "Main",
    ''' the project and all its descendants.
    ''' </summary>
    Private Sub fp_BindRetainerHistory()
        Dim ls_ProjectList, ls_sql, ls_ProjectNum, ls_Where As String
        Dim ldt_tmp As DataTable
        Dim larr_projectlist() As String
        Try
            ' A "Main" project expands to a list of project IDs. For example, P1 with children P2
            ' and P3 yields "TransactionTable.ProjectID='P1' OR ...'P2' OR ...'P3'".
            If Not Session("ProjectStatus") Is Nothing AndAlso Session("ProjectStatus") <> "" AndAlso Session("ProjectStatus").ToString = "Main" Then
                ls_ProjectList = fp_GetAllSubProjects(Session("ProjectIDHistoryTab"))
                larr_projectlist = ls_ProjectList.Split(Chr(254))
                For Each ls_ProjectNum In larr_projectlist
                    ls_Where &= "TransactionTable.ProjectID='" & ls_ProjectNum.Replace("'", "''") & "' OR "
                Next
                ' This removes the trailing " OR " added after the last ID.
                ls_Where = ls_Where.Remove(ls_Where.LastIndexOf(" OR "))
            Else
                ls_Where = "TransactionTable.ProjectID='" & Replace(Session("ProjectIDHistoryTab") & "", "'", "''") & "' "
            End If

            ' Payments are negated. The UNION ALL keeps duplicate rows, unlike the invoice query's
            ' UNION.
            ls_sql = "SELECT ' - Payment' AS [Type],Payment.PayDate AS [Date],'-' AS [Invoice],-(TransactionTable.TransactionPayAmtApplied) AS [Amount],TransactionTable.TransactionID AS [TransactionID],Payment.PayID AS [PayID],TransactionTable.ProjectID AS [ProjectID] "
            ls_sql &= "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql &= "WHERE ( (TransactionTable.TransactionPayAmtApplied<>0)  "
            ls_sql &= "AND (TransactionTable.TransactionInvNum='0') "
            ls_sql &= "AND (" & ls_Where & ")) "
            ls_sql &= "UNION ALL "
            ' The same filter is reused for RetainerHistory by swapping the table prefix. The
            ' UNION's column names come from the first SELECT, so sorting on [Date] also orders
            ' the RetainerHistory dates.
            ls_sql &= "SELECT 'Retainer' ,InvoiceDate ,TransactionInvNum ,TransactionInvBillAmt,TransactionID,TransactionID,ProjectID FROM RetainerHistory "
            ls_sql &= "WHERE (" & ls_Where.Replace("TransactionTable.", "RetainerHistory.") & ")"

            ls_sql += "ORDER BY " & Session("SortRetainerField") & " " & Session("SortRetainerOrder")

            ls_sql += ";"
            ldt_tmp = Nothing
            ' Any failure is swallowed by the empty Catch. The displayGrid('retainer') script is
            ' still registered after it.
            ldt_tmp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql, True)
            gridRetainerHistory.DataSource = ldt_tmp
            gridRetainerHistory.DataBind()
        Catch ex As Exception
        End Try
        Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectHistory), "toggleDiv", "displayGrid('retainer');", True)
    End Sub

    ''' <summary>
    ''' Returns the root ID followed by every descendant ID, depth first, joined by Chr(254). For
    ''' example, P1 with child P2 (which has child P4) and child P3 gives P1, P2, P4, P3.
    ''' </summary>
    Private Function fp_GetAllSubProjects(ByVal strRootProject As String)
        Dim ls_projectlist, ls_sql As String
        Dim ldt_project As DataTable
        Dim li_childcount, li_currentrow As Integer
        ls_projectlist = strRootProject
        ' One query is issued per project visited, and the recursion assumes ParentProjectID links
        ' form a tree.
        ls_sql = "Select ProjectID from Project where ParentProjectID = '" & Replace(strRootProject, "'", "''") & "'"

        ldt_project = New DataTable
        ldt_project = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql, True)
        li_childcount = ldt_project.Rows.Count
        If li_childcount > 0 Then
            For li_currentrow = 0 To li_childcount - 1
                ls_projectlist &= Chr(254) & fp_GetAllSubProjects(ldt_project.Rows(li_currentrow)("ProjectID"))
            Next
        End If
        Return ls_projectlist
    End Function
    ''' <summary>
    ''' Uses the same toggle as the invoice sort: the same column flips ASC/DESC, and a new column
    ''' starts ascending. It then rebinds through fp_BindRetainerHistory.
    ''' </summary>
    Private Sub gridRetainerHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridRetainerHistory.SortCommand
        'Get previously stored sorted field

        Try
            If Session("SortRetainerField") = e.SortExpression.ToString Then 'previous==current ?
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
    ''' <summary>
    ''' Adds each data row's Amount (cell 3: Type, Date, Invoice, Amount) to Session("TotAmt"). The
    ''' view handler writes this total to lblTotAmt after binding. A conversion failure on a row is
    ''' swallowed and that row is skipped.
    ''' </summary>
    Protected Sub gridRetainerHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRetainerHistory.ItemDataBound
        Try
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
                Session("TotAmt") += CType(e.Item.Cells(3).Text, Double)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
