' Shows one vendor's history in a pop-up page: its vendor bills, purchase orders and bill credits,
' each in its own sortable grid with a currency total. On first load Page_Load resets the session
' totals and sort state, then fills the bill and purchase-order grids (working out each row's
' amount and status in memory) and the credits grid. The loaded tables are kept in Session("VH"),
' Session("PO") and Session("Credit") so the sort handlers can rebind them through a DataView
' without querying again. Totals are read back from Session and a hidden field on every request,
' so they stay on screen across postbacks.
#Region "Imports"
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Class Vendor_frmVendorHistory
    Inherits BasePage

#Region "colse the window"

    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        MaintainScrollPositionOnPostBack = False
        ' Registers a script block that closes the browser window once the re-rendered page
        ' reaches the client.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_frmVendorHistory), "Close Window", "<script language=Javascript> window.close(); </script>")

    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        MaintainScrollPositionOnPostBack = False
        ' Same close behaviour as the image button, for the text link.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_frmVendorHistory), "Close Window", "<script language=Javascript> window.close(); </script>")

    End Sub

#End Region

#Region "Page Load"

    ' Declaration dataset  
    Dim l_ds As DataSet = New DataSet
    ''' <summary>
    ''' Any request whose Session("ID") does not match the current session ID gets the timeout
    ''' message and goes no further, because Response.End stops the page there.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            ' Both totals start at zero here because fp_FillHistoryGrid adds every row's amount
            ' into them with +=.
            Session("TotAmt") = 0
            Session("TotPOAmt") = 0
            fp_DisplayCustomLabels()
            fp_FillHistoryGrid()
            fp_FillCredits()
            fp_SortSessionsGrid()
        End If
        ' Totals are rebuilt on each request from Session and the hidden credit field, so
        ' postbacks such as sorting keep showing them.
        lblTotAmt.Text = "Total: " + Format(Session("TotAmt"), "C")
        lblTotAmtPO.Text = "Total: " + Format(Session("TotPOAmt"), "C")
        lblTotAmtCredits.Text = "Total: " + Format(CDbl(hdnTotalCreditAmount.Value), "C")
    End Sub

#End Region

#Region "Sort grid"

    ''' <summary>
    ''' Clears the stored sort column for all three grids, so the first header click on any column
    ''' sorts ascending.
    ''' </summary>
    Public Sub fp_SortSessionsGrid()
        Session("SortPOField") = ""
        Session("SortPOOrder") = "DESC"
        Session("SortVHField") = ""
        Session("SortVHOrder") = "DESC"
        Session("SortCreditField") = ""
        Session("SortCreditOrder") = "DESC"
    End Sub

#End Region

#Region "Display Custom Labels"

    Private Sub fp_DisplayCustomLabels()
        Try
            ' Heading texts come from the custom labels held in Session.
            lblVendorHistory.Text = Session("VNDRCustonLabel") & " History:"
            lblHeadingPO.Text = Session("PurchaseOrder_CustomLabel") & ":"
        Catch Ex As Exception
            gp_ExceptionHandler(Ex, False, "")
        End Try
    End Sub

#End Region

#Region "Fill the Grid"

    ''' <summary>
    ''' Loads the current vendor's bills and purchase orders and, on first load only, adds an Amount
    ''' and a Status to each row before binding both grids. It returns at once when no vendor is in
    ''' Session, and any exception is passed to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        Dim ls_SQL As String
        Dim ldt, dtPurchaseOrder As DataTable
        Dim li_Pagesize As Integer
        Dim ls_VendorBill As String = ""
        ls_SQL = ""
        Dim ls_VendorId As String
        Dim li_VendorBillHistoryCount As Integer
        Dim dsVendorBill As DataSet
        Try
            ls_VendorId = Session("VendorID")

            If ls_VendorId = "" Then Exit Sub
            ' A PageNumber of 0 puts both grids on their first page; any other value is used as
            ' the page index for both.
            If PageNumber = 0 Then
                grdVendorHistory.CurrentPageIndex = 0
                grdPO.CurrentPageIndex = 0
            Else
                grdVendorHistory.CurrentPageIndex = PageNumber
                grdPO.CurrentPageIndex = PageNumber
            End If

            ' Get the total count
            li_VendorBillHistoryCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM VendorBill Where VendorBill.VendorID = '" & Replace(ls_VendorId, "'", "''") & "';", Session("cnGlobal"), "Double")
            ' VirtualItemCount gives the grid the full bill count for custom paging; the grid is
            ' only made visible here, never hidden.
            grdVendorHistory.VirtualItemCount = li_VendorBillHistoryCount
            If li_VendorBillHistoryCount > 0 Then
                grdVendorHistory.Visible = True
            End If


            ' System-generated bills (IsSystem = 1) are left out; NULL counts as not system.
            ls_VendorBill = " SELECT VendorBill.VendorBillID, VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, VendorBill.BillDueDate FROM VendorBill WHERE VendorBill.VendorID='" & Replace(ls_VendorId.Trim(), "'", "''") & "'  AND (VendorBill.IsSystem=0 OR VendorBill.IsSystem IS NULL) ORDER BY BillDate ;"


            ' Status starts as an empty string and is filled in by the receipt check below.
            ls_SQL = "SELECT POID, PONumber, ClientID, PODate, IsInActive, '' AS Status FROM PurchaseOrder WHERE "
            ls_SQL = ls_SQL & " VendorID='" & Replace(ls_VendorId.Trim(), "'", "''") & "' ORDER BY PODate"
            li_Pagesize = 1000
            If Not Page.IsPostBack Then
                ldt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_VendorBill, PageNumber, li_Pagesize, 15, False)
                dtPurchaseOrder = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, PageNumber, li_Pagesize, 15, False)

                ' The DBNull checks further down cover rows that hold no value in these new
                ' columns.
                ldt.Columns.Add("Status", GetType(String))
                ldt.Columns("Status").DefaultValue = ""

                ldt.Columns.Add("Amount", GetType(Decimal))
                ldt.Columns("Amount").DefaultValue = 0

                dtPurchaseOrder.Columns.Add("Amount", GetType(Decimal))
                dtPurchaseOrder.Columns("Amount").DefaultValue = 0

                Dim dsPOPR As New DataSet
                Dim dpaPOPR As OleDbDataAdapter
                ' Reads every purchase-order line, not only this vendor's; the lines for each
                ' order are picked out in memory by POID. Amount is Units × Rate, e.g. 3 × 10 =
                ' 30.
                ls_SQL = "SELECT PODetailID, POID, Units, Rate, (Units * Rate) AS Amount FROM PurchaseOrderDetail"
                dpaPOPR = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                dpaPOPR.Fill(dsPOPR, "PurchaseOrderDetail")

                ' The SQL provider gets the detail ID back as text; each PODetailID is its own
                ' group, so MAX just returns that ID.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQL = "SELECT MAX(CAST(PODetailID AS VARCHAR(100))) "
                Else
                    ls_SQL = "SELECT MAX(PODetailID) "
                End If

                ls_SQL = ls_SQL & " AS PODetailID, SUM(UnitsReceived) AS UnitsReceived FROM PurchaseOrderReceived GROUP BY PODetailID"

                Dim dpaPOPRD As OleDbDataAdapter
                dpaPOPRD = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                dpaPOPRD.Fill(dsPOPR, "PurchaseOrderReceived")

                ' Works out each order's status from its lines. Each line overwrites the status in
                ' turn, so the last line mostly decides it, except that a line with no receipts
                ' turns Closed into Partial Received and leaves Partial Received as it is.
                For Each drPO As DataRow In dtPurchaseOrder.Rows
                    For Each drPOD As DataRow In dsPOPR.Tables("PurchaseOrderDetail").Select("POID='" & drPO("POID").ToString() & "'")
                        Dim drPOPR() As DataRow
                        drPOPR = dsPOPR.Tables("PurchaseOrderReceived").Select("PODetailID='" & drPOD("PODetailID").ToString().Trim() & "'")
                        If drPOPR.Length = 0 Then
                            If drPO("Status").ToString() = "Closed" Then
                                drPO("Status") = "Partial Received"
                            ElseIf drPO("Status").ToString() <> "Partial Received" Then
                                drPO("Status") = "Open"
                            End If
                        ElseIf Double.Parse(drPOD(2).ToString()) <= Double.Parse(drPOPR(0)(1).ToString()) Then
                            drPO("Status") = "Closed"
                        Else
                            drPO("Status") = "Partial Received"
                        End If

                        If drPO("Amount") Is DBNull.Value Then
                            drPO("Amount") = 0
                        End If
                        ' The order amount is the sum of its line amounts, e.g. lines of 30 and 10
                        ' give 40.
                        drPO("Amount") = Double.Parse(drPO("Amount").ToString()) + Double.Parse(drPOD("Amount").ToString())

                        ' A NULL inactive flag is stored as 0 before the row is bound.
                        If drPO("IsInActive") Is DBNull.Value Then
                            drPO("IsInActive") = 0
                        End If
                    Next
                Next

                For l_IntCnt As Integer = 0 To dtPurchaseOrder.Rows.Count() - 1
                    ' Adds each order amount to the running total that Page_Load shows.
                    Session("TotPOAmt") += dtPurchaseOrder.Rows(l_IntCnt)("Amount")
                Next

                dsVendorBill = New DataSet
                Dim dpaVendorStatus As OleDbDataAdapter

                ' Time entries that are linked to a vendor bill, each valued at hours × cost rate.
                ls_SQL = "SELECT TransactionID, VendorBillID, TEBillStatus,"
                ls_SQL = ls_SQL & "(TEHours * TECostRate) AS TEAmount "
                ls_SQL = ls_SQL & "FROM TimeEntry WHERE VendorBillID IN (SELECT VendorBillID FROM VendorBill)"
                dpaVendorStatus = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                Dim cbbTimeEntry As New OleDbCommandBuilder(dpaVendorStatus)
                dpaVendorStatus.Fill(dsVendorBill, "TimeEntry")

                ls_SQL = "SELECT TransactionID, VendorBillID, ELBilled, ELChgAmt FROM ExpenseLog WHERE VendorBillID IN (SELECT VendorBillID FROM VendorBill)"
                dpaVendorStatus = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                dpaVendorStatus.Fill(dsVendorBill, "ExpenseLog")

                ' Only non-draft transactions count; NULL IsDraft is treated as not a draft.
                ls_SQL = "SELECT TransactionID, PayId, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionInvNum FROM TransactionTable WHERE (IsDraft=0 OR IsDraft IS NULL)"
                dpaVendorStatus = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                dpaVendorStatus.Fill(dsVendorBill, "TransactionTable")

                ls_SQL = "SELECT PayId, PayAmt FROM Payment"
                dpaVendorStatus = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                dpaVendorStatus.Fill(dsVendorBill, "Payment")

                ' li_IntVendorBillID holds the last TransactionID handled and li_IntPayID the last
                ' PayID. Both totals and both markers are declared once, before the bill loop, so
                ' they carry over from one entry, and from one bill, to the next.
                Dim li_IntVendorBillID, li_IntPayID As String
                Dim ldbTransactionInvBillAmt As Double = 0.0
                Dim ldbPayAmt As Double = 0.0
                li_IntVendorBillID = ""
                li_IntPayID = ""

                Dim drTransactionTable As DataRow()
                Dim drPayment As DataRow()
                ' For each bill, adds up its time and expense amounts, gathers invoiced and paid
                ' totals from the linked transactions, then sets the bill's status.
                For Each drVendorBill As DataRow In ldt.Rows

                    If drVendorBill("Amount") Is DBNull.Value Then
                        drVendorBill("Amount") = 0
                    End If
                    For Each drTimeEntry As DataRow In dsVendorBill.Tables("TimeEntry").Select("VendorBillID='" & drVendorBill("VendorBillID").ToString() & "'")
                        ' When the TransactionID is blank, drTransactionTable keeps whatever it
                        ' held from the previous entry.
                        If drTimeEntry("TransactionID").ToString() <> "" Then
                            drTransactionTable = dsVendorBill.Tables("TransactionTable").Select("TransactionID='" & drTimeEntry("TransactionID").ToString() & "'")
                        End If

                        ' A transaction's invoiced amount is added only when its ID differs from
                        ' the one handled just before, so several entries in a row on one
                        ' transaction count it once.
                        If li_IntVendorBillID <> drTimeEntry("TransactionID").ToString() Then
                            li_IntVendorBillID = drTimeEntry("TransactionID").ToString()
                            If Not drTransactionTable Is Nothing Then
                                If drTransactionTable.Length > 0 Then
                                    If drTransactionTable(0)("TransactionInvBillAmt") Is DBNull.Value Then
                                        drTransactionTable(0)("TransactionInvBillAmt") = 0
                                    End If
                                    ldbTransactionInvBillAmt += Double.Parse(drTransactionTable(0)("TransactionInvBillAmt").ToString())
                                    ' Finds every transaction that shares this invoice number and
                                    ' has a payment. Each payment's PayAmt is added unless its
                                    ' PayID is the same as the one just counted.
                                    Dim tempDrPayment As DataRow() = dsVendorBill.Tables("TransactionTable").Select("TransactionInvNum='" & drTransactionTable(0)("TransactionInvNum").ToString() & "' AND PayID IS NOT NULL")
                                    For Each drLoopPayment As DataRow In tempDrPayment
                                        drPayment = dsVendorBill.Tables("Payment").Select("PayID='" & drLoopPayment("PayID").ToString() & "'")
                                        If li_IntPayID <> drLoopPayment("PayID").ToString() Then
                                            li_IntPayID = drLoopPayment("PayID").ToString()
                                            If drPayment.Length > 0 Then
                                                If drPayment(0)("PayAmt") Is DBNull.Value Then
                                                    drPayment(0)("PayAmt") = 0
                                                End If
                                                ldbPayAmt += Double.Parse(drPayment(0)("PayAmt").ToString())
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        If drTimeEntry("TEAmount") Is DBNull.Value Then
                            drTimeEntry("TEAmount") = 0
                        End If
                        ' Bill amount grows by each time entry's value, e.g. 4 hours × 25 = 100.
                        drVendorBill("Amount") = Double.Parse(drVendorBill("Amount").ToString()) + Double.Parse(drTimeEntry("TEAmount").ToString())

                    Next

                    ' Expense entries go through the same transaction and payment steps as the
                    ' time entries, then add their charge amount to the bill.
                    For Each drExpenseLog As DataRow In dsVendorBill.Tables("ExpenseLog").Select("VendorBillID='" & drVendorBill("VendorBillID").ToString() & "'")
                        If drExpenseLog("TransactionID").ToString() <> "" Then
                            drTransactionTable = dsVendorBill.Tables("TransactionTable").Select("TransactionID='" & drExpenseLog("TransactionID").ToString() & "'")
                        End If

                        If li_IntVendorBillID <> drExpenseLog("TransactionID").ToString() Then
                            li_IntVendorBillID = drExpenseLog("TransactionID").ToString()
                            If drTransactionTable.Length > 0 Then
                                If drTransactionTable(0)("TransactionInvBillAmt") Is DBNull.Value Then
                                    drTransactionTable(0)("TransactionInvBillAmt") = 0
                                End If
                                ldbTransactionInvBillAmt += Double.Parse(drTransactionTable(0)("TransactionInvBillAmt").ToString())
                                Dim tempDrPayment As DataRow() = dsVendorBill.Tables("TransactionTable").Select("TransactionInvNum='" & drTransactionTable(0)("TransactionInvNum").ToString() & "' AND PayID IS NOT NULL")
                                For Each drLoopPayment As DataRow In tempDrPayment
                                    drPayment = dsVendorBill.Tables("Payment").Select("PayID='" & drLoopPayment("PayID").ToString() & "'")
                                    If li_IntPayID <> drLoopPayment("PayID").ToString() Then
                                        li_IntPayID = drLoopPayment("PayID").ToString()
                                        If drPayment.Length > 0 Then
                                            If drPayment(0)("PayAmt") Is DBNull.Value Then
                                                drPayment(0)("PayAmt") = 0
                                            End If
                                            ldbPayAmt += Double.Parse(drPayment(0)("PayAmt").ToString())
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If drExpenseLog("ELChgAmt") Is DBNull.Value Then
                            drExpenseLog("ELChgAmt") = 0
                        End If
                        ' With the 100 of time above plus a 30 expense, the bill's Amount becomes
                        ' 130.
                        drVendorBill("Amount") = Double.Parse(drVendorBill("Amount").ToString()) + Double.Parse(drExpenseLog("ELChgAmt").ToString())
                    Next
                    ' Status uses the running totals. Nothing invoiced gives Not Billed, and
                    ' payments at or above the invoiced total give Billed and Paid. Otherwise the
                    ' invoiced total and the bill Amount are compared as text: 130 against 130
                    ' gives Billed, and 100 against 130 gives Partial Billed.
                    If (ldbTransactionInvBillAmt = 0) Then
                        drVendorBill("Status") = "Not Billed"
                    ElseIf ldbPayAmt >= ldbTransactionInvBillAmt Then
                        drVendorBill("Status") = "Billed and Paid"
                    ElseIf ldbTransactionInvBillAmt.ToString() = drVendorBill("Amount").ToString() Then
                        drVendorBill("Status") = "Billed"
                    Else
                        drVendorBill("Status") = "Partial Billed"
                    End If

                Next

                For l_IntCnt As Integer = 0 To ldt.Rows.Count() - 1
                    ' Adds each bill amount to the bills total shown by Page_Load.
                    Session("TotAmt") += ldt.Rows(l_IntCnt)("Amount")
                Next
            Else
                ' The postback branch reloads only the bill rows, with no amounts or statuses
                ' added.
                ldt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_VendorBill, PageNumber, li_Pagesize, 10, False)
            End If

            ' Tables are stored in Session so the sort handlers can rebuild views from them.
            Session("VH") = ldt
            grdVendorHistory.DataSource = ldt
            grdVendorHistory.DataBind()

            Session("PO") = dtPurchaseOrder
            grdPO.DataSource = dtPurchaseOrder
            grdPO.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Each bill row opens that bill in a pop-up when double-clicked. The bill ID is read from the
    ''' sixth cell, so this index must stay in step with the grid's column order.
    ''' </summary>
    Protected Sub grdVendorHistory_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles grdVendorHistory.ItemDataBound
        ' For selecting the grid row and display the vendor bill
        If (e.Item.ItemType = ListItemType.Item Or ListItemType.EditItem) And _
            e.Item.ItemType <> ListItemType.Footer And _
            e.Item.ItemType <> ListItemType.Header Then
            ' The bill ID cell's text goes straight into the query string of the window URL.
            e.Item.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VBcaldFrm=VH" & "&VendorBillIDFrmOtherScreen=" & e.Item.Cells(5).Text & "','VendorBills','status=0,top=200,left=50,toolbar=0,width=955,height=600,scrollbars=1,resizable=0');Nwnd.focus();")
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            e.Item.ToolTip = "Open " & Session("VNDRCustonLabel") & " Bill"
        End If
    End Sub

    Protected Sub grdPO_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles grdPO.ItemDataBound
        ' For selecting the grid row and display the POID.
        If (e.Item.ItemType = ListItemType.Item Or ListItemType.EditItem) And _
            e.Item.ItemType <> ListItemType.Footer And _
            e.Item.ItemType <> ListItemType.Header Then
            ' The order ID is read from the seventh cell and the order number from the first; both
            ' cell indexes depend on the grid's column order.
            e.Item.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../PurchaseOrder/PurchaseOrder.aspx?POcaldFrom=PH&POID=" & e.Item.Cells(6).Text & "&PONumberFrmVendorHistory=" & e.Item.Cells(0).Text & "','ReceiveItems','status=0,top=200,left=50,toolbar=0,width=955,height=600,scrollbars=1,resizable=0');Nwnd.focus();")
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            e.Item.ToolTip = "Open " & Session("PurchaseOrder_CustomLabel") & ""
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Lists the vendor's bill credits (TransactionType 7) and how much of each has been used, then
    ''' stores their total in the hidden field that Page_Load formats.
    ''' </summary>
    Private Sub fp_FillCredits()
        Try
            Dim ldt As DataTable
            Dim ls_Sql As String
            Dim ls_IsNull As String
            ' Jet has no two-argument ISNULL, so the provider picks the form used to treat a
            ' missing used amount as 0.
            If Session("gs_DataProvider").ToUpper() = "JET" Then
                ls_IsNull = "IIF(ISNULL(Amount),0,Amount)"
            Else
                ls_IsNull = "ISNULL(Amount,0)"
            End If
            ' The left join gives one row for each use of a credit, and grouping by the credit
            ' folds them back into one row with Used as their sum. A credit with no uses gets Used
            ' 0.
            ls_Sql = "SELECT MAX(Ref) AS [Ref],MAX(AP.TransactionDate) AS [Date],MAX(TransactionAmount) AS [Amount],SUM(" & ls_IsNull & ") AS [Used],"
            If Session("gs_DataProvider").ToUpper() = "JET" Then
                ' For a credit of 500: Used 0 gives Not Used, Used 200 leaves 300 > 0 and gives
                ' Partially Used, and Used 500 leaves 0 and gives Fully Used.
                ls_Sql += "MAX(APTransactionID) AS [APID], SWITCH(SUM(TransactionAmount) - SUM(" & ls_IsNull & ") = MAX(TransactionAmount),'Not Used',MAX(TransactionAmount) - SUM(" & ls_IsNull & ") <= 0,'Fully Used',MAX(TransactionAmount) - SUM(" & ls_IsNull & ") > 0,'Partially Used') AS [Status] "
            Else
                ls_Sql += "CAST(APTransactionID AS VARCHAR(100)) AS [APID],CASE  WHEN MAX(TransactionAmount) - SUM(" & ls_IsNull & ")=MAX(TransactionAmount) THEN 'Not Used' WHEN MAX(TransactionAmount) - SUM(" & ls_IsNull & ") <= 0 THEN 'Fully Used' WHEN MAX(TransactionAmount) - SUM(" & ls_IsNull & ") > 0 THEN 'Partially Used' END AS [Status] "
            End If
            ls_Sql += "FROM APTransactionTable AP "
            ls_Sql += "LEFT JOIN APCreditUsed CU ON AP.APTransactionID=CU.BillCreditTransactionID "
            ' Only credits whose payee is the vendor in Session; quotes in the ID are doubled for
            ' the SQL string.
            ls_Sql += "WHERE TransactionType=7 AND PayeeID='" & Replace(CStr(Session("VendorID")), "'", "''") & "' "
            ls_Sql += "GROUP BY APTransactionID ORDER BY MAX(AP.TransactionDate);"
            ldt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_Sql, True)
            Session("Credit") = ldt
            gridVendorCredit.DataSource = ldt
            gridVendorCredit.DataBind()
            Dim l_dblCredit As Double = 0.0
            ' The total adds the full credit amounts, not what is left unused.
            For l_IntCnt As Integer = 0 To ldt.Rows.Count() - 1
                l_dblCredit += ldt.Rows(l_IntCnt)("Amount")
            Next
            hdnTotalCreditAmount.Value = l_dblCredit
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


#Region "Grid Sorting"

    ''' <summary>
    ''' Clicking the column already sorted flips its direction, and clicking a new column sorts
    ''' ascending. For example, BillDate, then BillDate, then Amount gives ASC, DESC, then Amount
    ''' ASC.
    ''' </summary>
    Private Sub grdVendorHistory_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles grdVendorHistory.SortCommand
        Dim ls_Sort As String = ""
        Dim ldv_View As DataView = Nothing
        Try
            If Session("SortVHField") = e.SortExpression.ToString Then
                If Session("SortVHOrder") = "ASC" Then
                    ls_Sort = e.SortExpression.ToString & " DESC"
                    Session("SortVHOrder") = "DESC"
                Else
                    ls_Sort = e.SortExpression.ToString & " ASC"
                    Session("SortVHOrder") = "ASC"
                End If
            Else
                ls_Sort = e.SortExpression.ToString & " ASC"
                Session("SortVHOrder") = "ASC"
            End If
            ' Sorts the table kept in Session("VH") instead of querying again.
            ldv_View = New DataView(Session("VH"))
            ldv_View.Sort = ls_Sort
            grdVendorHistory.DataSource = ldv_View
            grdVendorHistory.DataBind()
            ' The sort column is stored only after the bind succeeds, so a failed sort leaves the
            ' stored column unchanged and the next click on it sorts ascending.
            Session("SortVHField") = e.SortExpression.ToString
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same toggle as the bill grid, using the purchase-order sort keys and the table in
    ''' Session("PO").
    ''' </summary>
    Private Sub grdPO_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles grdPO.SortCommand
        Dim ls_Sort As String = ""
        Dim ldv_View As DataView = Nothing
        Try
            If Session("SortPOField") = e.SortExpression.ToString Then
                If Session("SortPOOrder") = "ASC" Then
                    ls_Sort = e.SortExpression.ToString & " DESC"
                    Session("SortPOOrder") = "DESC"
                Else
                    ls_Sort = e.SortExpression.ToString & " ASC"
                    Session("SortPOOrder") = "ASC"
                End If
            Else
                ls_Sort = e.SortExpression.ToString & " ASC"
                Session("SortPOOrder") = "ASC"
            End If
            ldv_View = New DataView(Session("PO"))
            ldv_View.Sort = ls_Sort
            grdPO.DataSource = ldv_View
            grdPO.DataBind()
            Session("SortPOField") = e.SortExpression.ToString
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same toggle again, for the credits grid and the table in Session("Credit").
    ''' </summary>
    Private Sub gridVendorCredit_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridVendorCredit.SortCommand
        Dim ls_Sort As String = ""
        Dim ldv_View As DataView = Nothing
        Try
            If Session("SortCreditField") = e.SortExpression.ToString Then
                If Session("SortCreditOrder") = "ASC" Then
                    ls_Sort = e.SortExpression.ToString & " DESC"
                    Session("SortCreditOrder") = "DESC"
                Else
                    ls_Sort = e.SortExpression.ToString & " ASC"
                    Session("SortCreditOrder") = "ASC"
                End If
            Else
                ls_Sort = e.SortExpression.ToString & " ASC"
                Session("SortCreditOrder") = "ASC"
            End If
            ldv_View = New DataView(Session("Credit"))
            ldv_View.Sort = ls_Sort
            gridVendorCredit.DataSource = ldv_View
            gridVendorCredit.DataBind()
            Session("SortCreditField") = e.SortExpression.ToString
        Catch ex As Exception
        End Try
    End Sub

#End Region


    End Class
