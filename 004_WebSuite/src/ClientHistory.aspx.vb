' Shows one client's transaction history in a paged, sortable grid, with a running balance total.
' Page_Load checks that the session is still valid and sets labels from session values. On the
' first request it resets the stored total and loads page one; every later request shows the total
' already stored in session. fp_FillHistoryGrid builds a single UNION query over invoices,
' payments, retainers, credits, debits and write-offs for the session's client, counts it for the
' pager, binds one page and sorts it. The paging, page-size and sort handlers each set grid state
' and then call fp_FillHistoryGrid again, while ItemDataBound restyles rows as they are bound.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb

Public Class ClientHistory
    Inherits BasePage
    Dim l_ds As New DataSet
    ''' <summary>
    ''' Page fields are rebuilt on each request, so this holds the MAX_RECORDS setting only for the
    ''' request that reads it: Page_Load on first load, or fp_FillHistoryGrid on postback.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Empty on every request except one raised by a sort click, where grdClientHistory_SortCommand
    ''' sets it just before refilling the grid.
    ''' </summary>
    Dim sortField As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing or mismatched session marker is treated as an expired session: the message is
        ' written and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        Me.Page.Title = Session("Client_CustomLabel") & " History"

        lblClientHistory.Text = Session("Client_CustomLabel") & " History"
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            grdClientHistory.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If

        ' The client ID and name labels are filled only when the project custom label is set;
        ' otherwise they keep their markup text.
        If Session("gs_Project_CusLabels_0") & "" <> "" Then

            If Session("cClientID") & "" <> "" Then lblClientID.Text = Session("Client_CustomLabel") & " ID : " & Session("cClientID")
            If Session.Item("cClientCompany") & "" <> "" Then lblClientName.Text = Session("Client_CustomLabel") & " Name : " & Session.Item("cClientCompany")

        End If

        grdClientHistory.ShowFooter = True

        If Not Page.IsPostBack Then

            gp_FillNumofGridRowsDropdown(ddRows)

            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

            ' Reset before filling, because fp_FillHistoryGrid adds each row's amount to it on
            ' first load only.
            Session("TotAmt") = 0

            fp_FillHistoryGrid(0)

        End If

        ' Runs on every request before any postback event handler, so it shows the total stored in
        ' session, not one computed now.
        lblTotAmt.Text = "Total: " & Format(Session("TotAmt"), "C")

    End Sub

    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        Try

            Dim l_rows As Integer
            Dim l_dt As DataTable
            Dim tmpDV As DataView
            Dim l_TotalRows As Integer
            Dim l_ds As New Data.DataSet
            Dim sSQL1 As String
            Dim stsql As String
            Dim i As Integer

            l_dt = Nothing

            If PageNumber = 0 Then
                grdClientHistory.CurrentPageIndex = 0
            Else
                grdClientHistory.CurrentPageIndex = PageNumber
            End If

            grdClientHistory.PageSize = ddRows.SelectedValue

            ' Doubling single quotes keeps a client ID that contains an apostrophe inside the SQL
            ' string literal.
            sSQL1 = " AND (TransactionTable.ClientID='" & Replace(Session.Item("cClientID") & "", "'", "''") & "') "

            ' Seven selects share one column shape so UNION can join them, and UNION also drops
            ' exactly duplicated rows. Invoices and applied retainers come from rows with no
            ' PayID; the other types come from rows whose Payment method picks the type. Payment,
            ' credit, debit and write-off amounts are negated so they reduce the total: an invoice
            ' of 100 and a payment of 40 give rows of 100 and -40, which sum to 60.
            stsql = "SELECT ' Invoice' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, TransactionTable.TransactionInvBillAmt AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID, TransactionTable.ClientID "
            stsql = stsql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID=Payment.PayID "
            stsql = stsql & " WHERE (((TransactionTable.PayID) Is Null) " & sSQL1 & " ) "
            stsql = stsql & " UNION "
            stsql = stsql & "SELECT '.   Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            stsql = stsql & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            stsql = stsql & " WHERE (((TransactionTable.PayID) Is Not Null) " & sSQL1 & " ) AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')"
            stsql = stsql & "UNION "
            stsql = stsql & "SELECT '.   Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID, TransactionTable.ClientID "
            stsql = stsql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID=Payment.PayID "
            stsql = stsql & " WHERE (((TransactionTable.PayID) Is Null) AND (TransactionTable.InvRetainerAmtApplied>0) " & sSQL1 & " ) "
            stsql = stsql & " UNION "
            ' Method 'A' is not excluded from the Payment select above, so such a row appears both
            ' as a negated Payment and as a positive Retainer Used, and the two cancel in the
            ' total.
            stsql = stsql & "SELECT '.   Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            stsql = stsql & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            stsql = stsql & " WHERE ((Payment.PayMethod = 'A') AND ((TransactionTable.PayID) Is Not Null) " & sSQL1 & " ) "
            stsql = stsql & " UNION "
            stsql = stsql & "SELECT '.   Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            stsql = stsql & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            stsql = stsql & " WHERE (((TransactionTable.PayID) Is Not Null) " & sSQL1 & " ) AND (Payment.PayMethod='3')"
            stsql = stsql & " UNION "
            stsql = stsql & "SELECT '.   Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            stsql = stsql & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            stsql = stsql & " WHERE (((TransactionTable.PayID) Is Not Null) " & sSQL1 & " ) AND  (Payment.PayMethod='6')"
            stsql = stsql & " UNION "
            stsql = stsql & "SELECT '.   Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            stsql = stsql & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            stsql = stsql & " WHERE (((TransactionTable.PayID) Is Not Null) " & sSQL1 & " ) AND  (Payment.PayMethod='4')"

            ' The whole result is fetched to count it and to total it. The count feeds VirtualItemCount,
            ' which sets how many pages the pager offers, while gf_GetDataTable returns one page.
            Dim l_allDt As DataTable = gf_GetDataTable2(Session("cnGlobal"), stsql, True)
            l_rows = l_allDt.Rows.Count


            If Not IsNothing(l_rows) Or l_rows < 1 Then l_TotalRows = l_rows Else l_TotalRows = 1
            ' With 53 rows and 25 rows per page, the pager offers 3 pages.
            grdClientHistory.VirtualItemCount = l_TotalRows

            ' With no rows the method returns before binding, so the grid keeps whatever
            ' visibility and data it already had.
            If l_TotalRows > 0 Then
                grdClientHistory.Visible = True
            Else
                Exit Sub
            End If

            If Not Page.IsPostBack Then
                l_dt = gf_GetDataTable(Session("cnGlobal"), stsql, CShort(PageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords, True)

                ' TotAmt is added to only on first load, from all rows of the history. Postbacks
                ' show the stored value.
                For i = 0 To l_allDt.Rows.Count - 1
                    Session("TotAmt") = Session("TotAmt") + l_allDt.Rows(i).Item("Amount")
                Next
            Else
                ' MAX_RECORDS is re-read here because the field starts at zero on each request,
                ' and only the first load reads it in Page_Load.
                fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
                l_dt = gf_GetDataTable(Session("cnGlobal"), stsql, CShort(PageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords, False)
            End If

            tmpDV = l_dt.DefaultView
            ' The default order is by invoice, then date, but it applies only to the rows of the
            ' single page returned, not to the whole history.
            tmpDV.Sort = "Invoice, TranDate"

            If sortField <> "" Then
                ' The flag is kept in this page's ViewState, so it keeps its value between requests. Each sort request
                ' flips it, and repeated clicks alternate DESC and ASC.
                If CBool(ViewState("toggle")) Then
                    tmpDV.Sort = sortField & " DESC "
                Else
                    tmpDV.Sort = sortField & " ASC "
                End If
                ViewState("toggle") = Not CBool(ViewState("toggle"))
            End If

            grdClientHistory.DataSource = tmpDV

            grdClientHistory.DataBind()

        Catch ex As Exception
            ' Any failure in the query or the binding goes to the shared handler, and the grid is
            ' not rebound.
            gp_ExceptionHandler(ex, True, "")
        End Try
    End Sub
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        ' The registered script runs when the response loads in the browser and closes the window;
        ' registering the same type and key again adds no second copy.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ClientHistory), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        ' Registers the same closing script as cmdClose_Click, for the link control.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ClientHistory), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub
    Protected Sub grdClientHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdClientHistory.ItemDataBound
        ' Trim is needed because the query gives invoice rows a leading space in TranType; other
        ' types start with a dot and keep the default background.
        If e.Item.Cells(0).Text.Trim() = "Invoice" Then e.Item.BackColor = System.Drawing.Color.AliceBlue

        ' A third cell of exactly 0 marks a retainer row: a placeholder fourth cell becomes
        ' Retainer (C), the zero is blanked and the type cell is relabelled.
        If e.Item.Cells(2).Text = "0" Then
            If e.Item.Cells(3).Text = "{CLIENT RETAINER}" Then e.Item.Cells(3).Text = "Retainer (C)"
            e.Item.Cells(2).Text = ""
            e.Item.Cells(0).Text = "Retainer"
        End If
    End Sub
    Protected Sub grdClientHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        sortField = e.SortExpression
        ' Sorting keeps the current page index, so only that page's rows are reordered.
        fp_FillHistoryGrid(grdClientHistory.CurrentPageIndex)
    End Sub
    Protected Sub grdClientHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Sub grdClientHistory_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        ' The grid does not change pages by itself; the new index is stored and the page is
        ' fetched again.
        grdClientHistory.CurrentPageIndex = e.NewPageIndex
        fp_FillHistoryGrid(grdClientHistory.CurrentPageIndex)
    End Sub
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A new page size restarts at the first page, since the old index may lie past the new
        ' last page.
        grdClientHistory.CurrentPageIndex = 0
        grdClientHistory.PageSize = ddRows.SelectedValue
        fp_FillHistoryGrid(grdClientHistory.CurrentPageIndex)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
    End Sub


End Class
