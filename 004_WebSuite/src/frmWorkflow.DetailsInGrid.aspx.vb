Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Partial Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' pSchemaOnly binds gridWorkFlow to the WorkFlow columns with no rows. pFillChildGrid binds
    ''' every WorkFlow row of ps_ParticularLinkedRecordID to grdObj and returns. Otherwise the
    ''' filtered listing is built, and a non-empty ps_ParticularLinkedRecordID narrows each module
    ''' block to that one record. Any exception is handed to gp_ExceptionHandler and not rethrown,
    ''' including a Nothing grdObj on the child-grid path.
    ''' </summary>
    Private Sub fp_getDetailsInGrid(Optional ByVal pSchemaOnly As Boolean = False, Optional ByVal ps_ParticularLinkedRecordID As String = "", _
                                    Optional ByVal pFillChildGrid As Boolean = False, Optional ByVal grdObj As DataGrid = Nothing)
        Try
            Dim ls_SQL As String = ""
            Dim ls_employeeID As String = ""
            Dim ls_TimeFrame As String = ""
            Dim ls_ActionType As String = ""
            Dim ldv_TEView As DataView = Nothing
            Dim ls_TEWorkFlowSQL As String = ""
            Dim ls_ELWorkFlowSQL As String = ""
            Dim ls_SQLFilter As String = ""
            Dim ls_BudgetAndEstimateWorkFlowSQL As String = ""
            Dim ls_POWorkFlowSQL As String = ""
            Dim ls_VBWorkFlowSQL As String = ""
            Dim ls_PTOWorkFlowSQL As String = ""
            Dim ls_INVWorkFlowSQL As String = ""
            Dim ls_FooterSQL As String = ""
            Dim ls_UnionSQL As String = ""
            Dim ls_AllFilteredData As String = ""
            Dim ls_AllFilteredDataWOUnion As String = ""

            Dim ldt_Workflow As System.Data.DataTable = Nothing

            ' lenWorkFlowScreens decides which module blocks are built. The time-entry redirect
            ' sets it, but it is overwritten from cmbModuleId further down, so the combo box value
            ' is what finally counts.
            Dim lenWorkFlowScreens As mdlGProc.enWorkFlowScreens

            ls_SQL = "SELECT * FROM WorkFlow "
            'This is added to display the grid with data when workflow lisitng is opened from the hyperlink of the Time entry.
            If pFillChildGrid = True Then
                ' The record ID is passed as an OleDb parameter. OleDb binds ? markers by
                ' position, so "@LinkedRecordID" is only a label. No grouping to the latest step
                ' is applied, so the child grid gets the full history of the record.
                ls_SQL = ls_SQL & " WHERE LinkedRecordID=?;"
                Dim ldoSelect As New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                ldoSelect.Parameters.AddWithValue("@LinkedRecordID", ps_ParticularLinkedRecordID)
                Dim ldoCmd As New OleDbDataAdapter(ldoSelect)
                Dim ldsRecords As New DataSet
                ldoCmd.Fill(ldsRecords)
                ' A DataGrid bound to a DataSet with no DataMember uses its first table, here the
                ' single WorkFlow result. grdObj must be supplied on this path, or this assignment
                ' throws and the Catch below takes over.
                grdObj.DataSource = ldsRecords
                grdObj.DataBind()
                Exit Sub
            ElseIf Not Request.Params("pFromScreen") = Nothing And Not Request.Params("pTEID") = Nothing Then
                If Request.Params("pFromScreen") = "fromTEScreen" Then
                    ' Doubling single quotes lets the ID sit inside the quoted literal built
                    ' below; for example a'b becomes a''b.
                    ps_ParticularLinkedRecordID = Request.Params("pTEID").Replace("'", "''")
                    If Not pSchemaOnly Then
                        ' Unless a schema-only call was requested, the ID is cleared here. The
                        ' EntryType lookup below then runs with an empty LinkedRecordID, and the
                        ' module blocks add no per-record condition, so the listing covers all
                        ' records of the chosen module.
                        ps_ParticularLinkedRecordID = ""
                    End If
                    Dim ls_sql1 As String = ""
                    Dim ls_EntrytypeWF As String
                    ls_sql1 = " SELECT WorkFlow.EntryType FROM  WorkFlow WHERE LinkedRecordID = '" & ps_ParticularLinkedRecordID & "';"
                    ' The scalar result is expected to be the record's EntryType code. When it
                    ' comes back empty, the module already selected in cmbModuleId is used
                    ' instead, so the Select Case still has a code to map.
                    ls_EntrytypeWF = gf_ExecuteQueryScalar(ls_sql1, Session("cnGlobal"))
                    If CStr(ls_EntrytypeWF) = "" Then
                        ls_EntrytypeWF = cmbModuleId.SelectedValue.ToString().Trim()
                    End If
                    ' Forcing pSchemaOnly off makes this redirect always run the full query below,
                    ' never the empty-schema bind.
                    pSchemaOnly = False
                    ' The text SUPERVISOR in Action By is cleared in any letter case, so no
                    ' employee filter is derived from it further down.
                    If txtActionBy.Text.ToUpper = "SUPERVISOR" Then
                        txtActionBy.Text = ""
                    End If
                    ' Each EntryType code sets both the enum and cmbModuleId.SelectedValue. The
                    ' combo assignment is the one that matters, because the module is read back
                    ' from cmbModuleId further down. For example, code "7" selects ExpenseLog and
                    ' sets the combo to 7, so only the expense-log block is built. Unknown codes
                    ' fall back to All with the combo set to 0.
                    Select Case ls_EntrytypeWF
                        Case "0"
                            lenWorkFlowScreens = enWorkFlowScreens.All
                            cmbModuleId.SelectedValue = 0
                        Case "8"
                            lenWorkFlowScreens = enWorkFlowScreens.TimeEntry
                            cmbModuleId.SelectedValue = 8
                        Case "7"
                            lenWorkFlowScreens = enWorkFlowScreens.ExpenseLog
                            cmbModuleId.SelectedValue = 7
                        Case "11"
                            lenWorkFlowScreens = enWorkFlowScreens.VendorBill
                            cmbModuleId.SelectedValue = 11
                        Case "15"
                            lenWorkFlowScreens = enWorkFlowScreens.Purchase_Order
                            cmbModuleId.SelectedValue = 15
                        Case "9"
                            lenWorkFlowScreens = enWorkFlowScreens.Invoices
                            cmbModuleId.SelectedValue = 9
                        Case "16"
                            lenWorkFlowScreens = enWorkFlowScreens.PTO
                            cmbModuleId.SelectedValue = 16
                        Case "12"
                            lenWorkFlowScreens = enWorkFlowScreens.Estimates
                            cmbModuleId.SelectedValue = 12
                        Case "18"
                            lenWorkFlowScreens = enWorkFlowScreens.Budget
                            cmbModuleId.SelectedValue = 18
                        Case Else
                            lenWorkFlowScreens = enWorkFlowScreens.All
                            cmbModuleId.SelectedValue = 0
                    End Select
                End If
            End If

            'If schema only is true, write select statement with 1=2 condition so that no data is fetched.
            If pSchemaOnly = True Then
                ' 1=2 is never true, so no rows come back. FillSchema then loads only the column
                ' definitions of WorkFlow, and gridWorkFlow binds to those columns with an empty
                ' body. This path always targets gridWorkFlow; it never uses grdObj.
                ls_SQL = ls_SQL & " WHERE 1=2;"
                Dim ldoCmd As New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                Dim ldsRecords As New DataSet
                ldoCmd.FillSchema(ldsRecords, SchemaType.Source)
                gridWorkFlow.DataSource = ldsRecords
                gridWorkFlow.DataBind()
                Exit Sub
            End If

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_FooterSQL = " MAX(CAST(WorkFlow.WorkFlowID AS VARCHAR(255))) "
            Else
                ls_FooterSQL = " MAX(WorkFlow.WorkFlowID) "
            End If

            'Get the employee from the Action By box.
            If (txtActionBy.Text <> "" And txtActionBy.Text <> "All") Then
                ' Quotes are doubled because the text is embedded in single-quoted literals in the
                ' module blocks. It is compared with the record's employee column, with VendorID
                ' for purchase orders and vendor bills, and with ActionBy in the budget block.
                ls_employeeID = txtActionBy.Text.Replace("'", "''")
            End If

            ' The module filter applies only to a real selection: empty text, "All" and "0" all
            ' mean every module. SelectedValue is converted to the enum, so a value of 15 selects
            ' Purchase_Order and builds that block alone.
            If (cmbModuleId.Text <> "" And cmbModuleId.Text <> "All" And cmbModuleId.Text <> "0") And Not cmbModuleId.SelectedValue Is Nothing Then
                lenWorkFlowScreens = cmbModuleId.SelectedValue
            Else
                lenWorkFlowScreens = enWorkFlowScreens.All
            End If

            ' The action type is placed unquoted into "WorkFlowAction = n", so only a numeric
            ' SelectedValue is taken. Empty, "All" and "-1" leave ls_ActionType empty, and no
            ' action condition is added anywhere.
            If (cmbActionType.Text <> "" And cmbActionType.Text <> "All" And cmbActionType.Text <> "-1") And txtActionBy.Text IsNot Nothing And IsNumeric(cmbActionType.SelectedValue) Then
                ls_ActionType = cmbActionType.SelectedValue
            End If

            If cmbTimeFrame.Text <> "All" And cmbTimeFrame.Text <> "" Then
                Dim ls_FromDate As String = ""
                Dim ls_ToDate As String = ""
                'Get the time frame from the combo box.
                fp_GetBetweenDates(ls_FromDate, ls_ToDate)
                ' When the time-frame combo yields no bounds, two fixed wide bounds are
                ' substituted, written in the form each provider accepts. MakeUSDATE then
                ' normalises them, so the Between clause below is still well-formed.
                If ls_FromDate = "" And ls_ToDate = "" Then
                    If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                        ls_FromDate = "Jan 01 1900"
                        ls_ToDate = "Jan 01 2099"
                    Else
                        ls_FromDate = "1/1/1900"
                        ls_ToDate = "1/1/2099"
                    End If
                    ls_FromDate = MakeUSDATE(ls_FromDate, False)
                    ls_ToDate = MakeUSDATE(ls_ToDate, False)
                End If
                ' The upper bound gets 23:59:59 appended so rows stamped at any time on the last
                ' day fall inside; a bare date would mean midnight and drop that day. SQL Server
                ' takes quoted literals and the other provider #-delimited ones. For example,
                ' bounds F and T give " Between #F# AND #T 23:59:59#".
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_TimeFrame = " Between '" & ls_FromDate & "' AND '" & ls_ToDate & " 23:59:59'"
                Else
                    ls_TimeFrame = " Between #" & ls_FromDate & "# AND #" & ls_ToDate & " 23:59:59#"
                End If
            End If


            ls_TEWorkFlowSQL = ""
            'Get Time entry workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.TimeEntry Or lenWorkFlowScreens = enWorkFlowScreens.All Then
                ' Every block starts with WorkFlow.*, EmpID, RecordDate and adds its
                ' module-specific columns only when a single module is selected. With All, every
                ' block therefore yields the same column list, which UNION ALL needs to combine
                ' them.
                ls_TEWorkFlowSQL = "SELECT WorkFlow.*, EmpID, RecordDate"

                If lenWorkFlowScreens <> enWorkFlowScreens.All Then
                    ' fp_CustomiseGridColumns is told the single module so the grid can match the
                    ' extra columns this block selects. With All it is called once instead, just
                    ' before the final ORDER BY.
                    fp_CustomiseGridColumns(lenWorkFlowScreens)
                    ls_TEWorkFlowSQL &= ", ProjectID, ActivityID, Hours, Rate, Amount"
                End If

                ls_TEWorkFlowSQL &= " FROM (WorkFlow "

                ls_TEWorkFlowSQL &= " INNER JOIN "

                ' The derived table WF groups workflow rows by LinkedRecordID and keeps
                ' Max(LastUpdated). Joining back on both LinkedRecordID and that timestamp returns
                ' only the newest workflow row of each time entry. For example, steps at t1 < t2 <
                ' t3 yield only the t3 row; two rows tied at the latest time would both appear.
                ' The other Max() columns just lift one value per group from the joined TimeEntry
                ' row.
                ls_TEWorkFlowSQL &= " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(TimeEntry.EmployeeID) AS EmpID, Max(TEDate) AS RecordDate"

                If lenWorkFlowScreens <> enWorkFlowScreens.All Then
                    ' Amount is the billed value plus three percentage taxes: base = TEHours *
                    ' TEBillRate, and each tax adds base * rate / 100. For example, 10 hours at 50
                    ' with TETax1 = 10 and the others 0 gives 500 + 50 = 550. Rate is taken from
                    ' TECostRate, while Amount uses TEBillRate.
                    ls_TEWorkFlowSQL &= ",Max(TimeEntry.ProjectID) AS ProjectID, Max(TimeEntry.ActivityID) AS ActivityID, Max(aHours) AS Hours, Max(TECostRate) AS Rate, Max( " & _
                                    "(TEHours * TEBillRate) + ((((TEHours * TEBillRate) * TETax1) / 100) + (((TEHours * TEBillRate) * TETax2) / 100) + (((TEHours * TEBillRate) * TETax3) / 100))" & _
                                    ") AS Amount "
                End If

                ls_TEWorkFlowSQL &= " FROM WorkFlow "
                ' The INNER JOIN keeps only workflow rows whose linked time entry exists in
                ' TimeEntry.
                ls_TEWorkFlowSQL &= " INNER JOIN TimeEntry ON "
                ' The join key depends on the provider. SQL Server casts TEID to VARCHAR(255) to
                ' compare it with the text LinkedRecordID. The other provider wraps LinkedRecordID
                ' in braces so the text matches the brace-wrapped form of TEID.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_TEWorkFlowSQL &= " WorkFlow.LinkedRecordID = CAST(TimeEntry.TEID AS Varchar(255)) "
                Else
                    ls_TEWorkFlowSQL &= " ('{' + WorkFlow.LinkedRecordID + '}') = TimeEntry.TEID  "
                End If
                ' The enum is concatenated as its number, so only time-entry workflow rows enter
                ' the grouping. Every later condition in this block is appended with AND after
                ' this WHERE.
                ls_TEWorkFlowSQL &= " WHERE EntryType = " & enWorkFlowScreens.TimeEntry

                If ls_employeeID <> "" Then
                    ls_TEWorkFlowSQL &= " AND TimeEntry.EmployeeID = '" & ls_employeeID & "' "
                End If
                ' A missing Session flag compares equal to False in VB late binding, so the
                ' restriction then applies. Without read-all, rows are limited to those the user
                ' acted on or was sent, their own entries and, with the manager flag, entries of
                ' employees whose EmpManager is the user. These conditions sit inside the
                ' grouping, so the newest row is picked only from rows that pass them.
                If Session("TEAllowReadAllEmpData") = False Then
                    If Session("TEAllowReadEmpMgrData") = True Then
                        ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " AND ( " & _
                        "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR (TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR TimeEntry.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString().Trim() & "')) "
                    Else
                        ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " AND ( " & _
                        "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString().Trim() & "') "
                    End If
                End If
                ' The record, time-frame and action-type filters all apply before GROUP BY, so the
                ' latest step is chosen among matching rows only. A record whose newest step falls
                ' outside the time frame still shows its most recent step that lies inside it.
                If ps_ParticularLinkedRecordID <> "" Then
                    ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If

                If ls_TimeFrame <> "" Then
                    ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " AND ( EventDate " & ls_TimeFrame & " ) "
                End If

                If ls_ActionType <> "" Then
                    ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " AND ( WorkFlowAction = " & ls_ActionType & " ) "
                End If

                ' GROUP BY closes the derived table WF, which is then joined back to WorkFlow on
                ' the record ID and the max timestamp.
                ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_TEWorkFlowSQL = ls_TEWorkFlowSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "

            End If

            ls_ELWorkFlowSQL = ""
            'Get Expense Log workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.ExpenseLog Or lenWorkFlowScreens = enWorkFlowScreens.All Then
                ' Same newest-row-per-record pattern as the time-entry block, over ExpenseLog
                ' keyed by ELID. Its permission clause reads the EL flags in Session and has the
                ' same two forms.
                ls_ELWorkFlowSQL = " SELECT WorkFlow.*, EmpID, RecordDate"

                If lenWorkFlowScreens <> enWorkFlowScreens.All Then
                    fp_CustomiseGridColumns(lenWorkFlowScreens)
                    ls_ELWorkFlowSQL &= ",ProjectID, ExpID, Units, Cost, Amount"
                End If

                ls_ELWorkFlowSQL &= " FROM (WorkFlow "

                ls_ELWorkFlowSQL &= " INNER JOIN "

                ls_ELWorkFlowSQL &= " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(ExpenseLog.EmployeeID) AS EmpID, Max(ELDate) AS RecordDate "

                If lenWorkFlowScreens <> enWorkFlowScreens.All Then
                    ' The expense-specific columns come straight from ExpenseLog, with ELChgAmt
                    ' used as Amount rather than a computed value.
                    ls_ELWorkFlowSQL &= ", Max(ExpenseLog.ProjectID) AS ProjectID, Max(ExpenseLog.ExpID) AS ExpID, Max(ELUnits) AS Units, Max(ELCost) AS Cost, Max(ELChgAmt) AS Amount "
                End If

                ls_ELWorkFlowSQL &= " FROM WorkFlow "

                ls_ELWorkFlowSQL &= " INNER JOIN ExpenseLog ON "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_ELWorkFlowSQL &= " WorkFlow.LinkedRecordID = CAST(ExpenseLog.ELID AS Varchar(255)) "
                Else
                    ls_ELWorkFlowSQL &= " ('{' + WorkFlow.LinkedRecordID + '}') = ExpenseLog.ELID "
                End If

                ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " WHERE EntryType = " & enWorkFlowScreens.ExpenseLog

                If ls_employeeID <> "" Then
                    ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND ExpenseLog.EmployeeID = '" & ls_employeeID & "' "
                End If

                If Session("ELAllowReadAllEmpData") = False Then
                    If Session("ELAllowReadEmpMgrData") = True Then
                        ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND ( " & _
                        "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString().Trim() & "')) "
                    Else
                        ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND ( " & _
                        "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString().Trim() & "') "
                    End If
                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If

                If ls_TimeFrame <> "" Then
                    ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND ( EventDate " & ls_TimeFrame & " ) "
                End If

                If ls_ActionType <> "" Then
                    ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND ( WorkFlowAction = " & ls_ActionType & " ) "
                End If

                ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_ELWorkFlowSQL = ls_ELWorkFlowSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            ls_POWorkFlowSQL = ""
            'Get Purchase Order workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.Purchase_Order Or lenWorkFlowScreens = enWorkFlowScreens.All Then
                ' Purchase orders use the same pattern against a derived table that totals each
                ' order's detail lines. VendorID is returned under the name EmpID so the column
                ' lines up with the other blocks, and the Action By value is matched against
                ' VendorID.
                ls_POWorkFlowSQL = " SELECT WorkFlow.*, EmpID, RecordDate"

                If lenWorkFlowScreens <> enWorkFlowScreens.All Then
                    fp_CustomiseGridColumns(lenWorkFlowScreens)
                    ls_POWorkFlowSQL &= ", PONumber, Amount"
                End If

                ls_POWorkFlowSQL &= " FROM (WorkFlow "

                ls_POWorkFlowSQL &= " INNER JOIN "

                ls_POWorkFlowSQL &= " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(PurchaseOrder.VendorID) AS EmpID, Max(PODate) AS RecordDate "

                If lenWorkFlowScreens <> enWorkFlowScreens.All Then
                    ls_POWorkFlowSQL &= ", Max(PurchaseOrder.PONumber) AS PONumber, MAX(PurchaseOrder.Amount) AS Amount"
                End If

                ls_POWorkFlowSQL &= " FROM WorkFlow "

                ' Amount is SUM(Units * Rate) per POID; for example, lines of 3 × 20 and 1 × 40
                ' give 100. The INNER JOIN to PurchaseOrderDetail means an order with no detail
                ' lines produces no row, so it does not appear in the listing.
                ls_POWorkFlowSQL &= " INNER JOIN (SELECT PurchaseOrder.POID, MAX(PurchaseOrder.PODate) AS PODate, MAX(PurchaseOrder.VendorID) AS VendorID, MAX(PurchaseOrder.PONumber) AS PONumber, SUM(PurchaseOrderDetail.Units*PurchaseOrderDetail.Rate) AS Amount " & _
                                                  "FROM PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID=PurchaseOrderDetail.POID"
                ls_POWorkFlowSQL &= " GROUP BY PurchaseOrder.POID) PurchaseOrder ON "
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_POWorkFlowSQL &= " WorkFlow.LinkedRecordID = CAST(PurchaseOrder.POID AS Varchar(255)) "
                Else
                    ls_POWorkFlowSQL &= " ('{' + WorkFlow.LinkedRecordID + '}') = PurchaseOrder.POID "
                End If
                ls_POWorkFlowSQL = ls_POWorkFlowSQL & " WHERE EntryType = " & enWorkFlowScreens.Purchase_Order

                If ls_employeeID <> "" Then
                    ls_POWorkFlowSQL = ls_POWorkFlowSQL & " AND PurchaseOrder.VendorID = '" & ls_employeeID & "' "
                End If


                If ps_ParticularLinkedRecordID <> "" Then
                    ls_POWorkFlowSQL = ls_POWorkFlowSQL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If

                If ls_TimeFrame <> "" Then
                    ls_POWorkFlowSQL = ls_POWorkFlowSQL & " AND ( EventDate " & ls_TimeFrame & " ) "
                End If

                If ls_ActionType <> "" Then
                    ls_POWorkFlowSQL = ls_POWorkFlowSQL & " AND ( WorkFlowAction = " & ls_ActionType & " ) "
                End If

                ls_POWorkFlowSQL = ls_POWorkFlowSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_POWorkFlowSQL = ls_POWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_POWorkFlowSQL = ls_POWorkFlowSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            ls_VBWorkFlowSQL = ""
            'Get Vendor Bill workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.VendorBill Or lenWorkFlowScreens = enWorkFlowScreens.All Then
                ' Vendor bills follow the purchase-order shape, with VendorID exposed as EmpID.
                ' The extra columns are tested with = VendorBill; since the block only runs for
                ' VendorBill or All, that is the same condition the earlier blocks test with <>
                ' All.
                ls_VBWorkFlowSQL = " SELECT WorkFlow.*, EmpID, RecordDate"

                If lenWorkFlowScreens = enWorkFlowScreens.VendorBill Then
                    fp_CustomiseGridColumns(lenWorkFlowScreens)
                    ls_VBWorkFlowSQL &= ",BillNumber, Amount"
                End If

                ls_VBWorkFlowSQL &= " FROM (WorkFlow "

                ls_VBWorkFlowSQL &= " INNER JOIN "

                ls_VBWorkFlowSQL &= " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(VendorBill.VendorID) AS EmpID, Max(BillDate) AS RecordDate "

                If lenWorkFlowScreens = enWorkFlowScreens.VendorBill Then
                    ls_VBWorkFlowSQL &= ",Max(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.Amount) AS Amount"
                End If

                ls_VBWorkFlowSQL &= " FROM WorkFlow "

                ' Amount is SUM(TECostRate * TEHours) over the TimeExpense rows attached to each
                ' bill; for example, 8 h and 2 h at a cost rate of 30 give 300. A bill with no
                ' TimeExpense rows drops out through the INNER JOIN.
                ls_VBWorkFlowSQL &= " INNER JOIN (SELECT VendorBill.VendorBillID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillNumber) AS BillNumber, SUM(TECostRate*TEHours) AS Amount"
                ls_VBWorkFlowSQL &= " FROM VendorBill INNER JOIN TimeExpense ON VendorBill.VendorBillID=TimeExpense.VendorBillID GROUP BY VendorBill.VendorBillID) VendorBill ON "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_VBWorkFlowSQL &= " WorkFlow.LinkedRecordID = CAST(VendorBill.VendorBillID AS Varchar(255)) "
                Else
                    ls_VBWorkFlowSQL &= " ('{' + WorkFlow.LinkedRecordID + '}') = VendorBill.VendorBillID  "
                End If

                ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " WHERE EntryType = " & enWorkFlowScreens.VendorBill

                If ls_employeeID <> "" Then
                    ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " AND VendorBill.VendorID = '" & ls_employeeID & "' "
                End If


                If ps_ParticularLinkedRecordID <> "" Then
                    ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If

                If ls_TimeFrame <> "" Then
                    ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " AND ( EventDate " & ls_TimeFrame & " ) "
                End If
                If ls_ActionType <> "" Then
                    ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " AND ( WorkFlowAction = " & ls_ActionType & " ) "
                End If

                ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_VBWorkFlowSQL = ls_VBWorkFlowSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            ls_PTOWorkFlowSQL = ""
            'Get PTO Requests workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.PTO Or lenWorkFlowScreens = enWorkFlowScreens.All Then
                ' PTO requests use DateRequested as RecordDate and add TotalHours as Hours only
                ' when PTO alone is selected. The join key follows the same provider rule as the
                ' other GUID-keyed blocks, using PTOID.
                ls_PTOWorkFlowSQL = " SELECT WorkFlow.*, EmpID, RecordDate"
                If lenWorkFlowScreens = enWorkFlowScreens.PTO Then
                    fp_CustomiseGridColumns(lenWorkFlowScreens)
                    ls_PTOWorkFlowSQL &= ",Hours"
                End If
                ls_PTOWorkFlowSQL &= " FROM (WorkFlow "

                ls_PTOWorkFlowSQL &= " INNER JOIN "

                ls_PTOWorkFlowSQL &= " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(PTORequests.EmployeeID) AS EmpID, Max(DateRequested) AS RecordDate "

                If lenWorkFlowScreens = enWorkFlowScreens.PTO Then
                    ls_PTOWorkFlowSQL &= ",Max(TotalHours) AS Hours "
                End If

                ls_PTOWorkFlowSQL &= " FROM WorkFlow "

                ls_PTOWorkFlowSQL &= " INNER JOIN PTORequests ON "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_PTOWorkFlowSQL &= " WorkFlow.LinkedRecordID = CAST(PTORequests.PTOID AS Varchar(255)) "
                Else
                    ls_PTOWorkFlowSQL &= " ('{' + WorkFlow.LinkedRecordID + '}') = PTORequests.PTOID  "
                End If

                ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " WHERE EntryType = " & enWorkFlowScreens.PTO

                If ls_employeeID <> "" Then
                    ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " AND  PTORequests.EmployeeID = '" & ls_employeeID & "' "
                End If


                ' Same two-level permission rule as time entries, read from the PTO flags and
                ' applied to PTORequests.EmployeeID.
                If Session("PTOAllowReadAllEmpData") = False Then
                    If Session("PTOAllowReadEmpMgrData") = True Then
                        ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & "AND ( " & _
                           "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                           "OR (PTORequests.EmployeeID = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                           "OR PTORequests.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString().Trim() & "')) "
                    Else
                        ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & "AND ( " & _
                        "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR PTORequests.EmployeeID = '" & Session("gs_UserID").ToString().Trim() & "') "
                    End If
                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If

                If ls_TimeFrame <> "" Then
                    ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " AND ( EventDate " & ls_TimeFrame & " ) "
                End If

                If ls_ActionType <> "" Then
                    ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " AND ( WorkFlowAction = " & ls_ActionType & " ) "
                End If

                ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_PTOWorkFlowSQL = ls_PTOWorkFlowSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "

            End If

            ls_INVWorkFlowSQL = ""
            'Get invoices workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.Invoices Or lenWorkFlowScreens = enWorkFlowScreens.All Then
                ' Invoices join TransactionTable directly on TransactionInvNum, with no cast or
                ' braces on either provider, so for invoices LinkedRecordID holds the invoice
                ' number itself.
                ls_INVWorkFlowSQL = " SELECT WorkFlow.*, EmpID, RecordDate"

                If lenWorkFlowScreens = enWorkFlowScreens.Invoices Then
                    fp_CustomiseGridColumns(lenWorkFlowScreens)
                    ls_INVWorkFlowSQL &= ",TransactionInvNum, ClientID, ProjectID, TransactionInvBillAmt"
                End If

                ls_INVWorkFlowSQL &= " FROM (WorkFlow "

                ls_INVWorkFlowSQL &= " INNER JOIN "

                ls_INVWorkFlowSQL &= " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(TransactionTable.EmployeeID) AS EmpID, Max(InvoiceDate) AS RecordDate "

                If lenWorkFlowScreens = enWorkFlowScreens.Invoices Then
                    ls_INVWorkFlowSQL &= ",MAX(TransactionTable.TransactionInvNum) AS TransactionInvNum, MAX(TransactionTable.ClientID) AS ClientID, MAX(TransactionTable.ProjectID) AS ProjectID, MAX(TransactionTable.TransactionInvBillAmt) AS TransactionInvBillAmt "
                End If

                ls_INVWorkFlowSQL &= " FROM WorkFlow "

                ls_INVWorkFlowSQL &= " INNER JOIN TransactionTable ON "
                ls_INVWorkFlowSQL &= " WorkFlow.LinkedRecordID = TransactionTable.TransactionInvNum "
                ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " WHERE EntryType = " & enWorkFlowScreens.Invoices

                If ls_employeeID <> "" Then
                    ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " AND TransactionTable.EmployeeID = '" & ls_employeeID & "' "
                End If

                ' Invoices have a single permission flag. Without read-all, rows are limited to
                ' the user's own actions, items sent to them and transactions carrying their
                ' EmployeeID; there is no manager variant.
                If Session("INVAllowReadAllEmpData") = False Then
                    ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " AND ( " & _
                                "(ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                                 "OR TransactionTable.EmployeeID ='" & Session("gs_UserID").ToString().Trim() & "') "

                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If

                If ls_TimeFrame <> "" Then
                    ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " AND ( EventDate " & ls_TimeFrame & " ) "
                End If

                If ls_ActionType <> "" Then
                    ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " AND ( WorkFlowAction = " & ls_ActionType & " ) "
                End If


                ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_INVWorkFlowSQL = ls_INVWorkFlowSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            ls_BudgetAndEstimateWorkFlowSQL = ""
            'Get Budget and Estimate workflow data
            If lenWorkFlowScreens = enWorkFlowScreens.Budget Or lenWorkFlowScreens = enWorkFlowScreens.All _
                        Or lenWorkFlowScreens = enWorkFlowScreens.Estimates Then

                ' Budget and estimate rows are resolved through three nested levels: activity
                ' totals per budget (BudgActivity), expense totals added per budget (Child), then
                ' the newest workflow row per record (WF). Amount is Child.BAAmount +
                ' Child.BEAmount and is selected only when a single module is chosen.
                ls_BudgetAndEstimateWorkFlowSQL = "SELECT workflow.*,    empid,  recorddate " & _
                       If(lenWorkFlowScreens <> enWorkFlowScreens.All, " ,Amount ", "")

                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " FROM   ( workflow " & _
                            " INNER JOIN (SELECT wf.linkedrecordid, " & _
                            "Max(wf.lastupdated)   AS MaxOfLastUpdated, " & _
                            " Max(Child.empid)      AS EmpID, " & _
                            "Max(Child.recorddate) AS RecordDate, " & _
                            "MAX( "

                ' Nulls are replaced with 0 at every level because arithmetic with a NULL yields
                ' NULL and would blank the whole total. SQL Server uses two-argument ISNULL; the
                ' other provider uses IIF(ISNULL(x), 0, x), where ISNULL is a one-argument test.
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ISNULL(Child.BAAmount, 0.0) "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  IIF (ISNULL(Child.BAAmount) , 0.00 , Child.BAAmount )  "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " + "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ISNULL(Child.BEAmount,0.00) "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  IIF (ISNULL(Child.BEAmount) , 0.00 , Child.BEAmount )  "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  )     AS Amount " & _
                           "FROM   workflow wf "
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " INNER JOIN (  "
                ' BudgActivity carries one row per budget, so Max(BudgActivity.amount) simply
                ' lifts that budget's activity total into Child as BAAmount.
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " SELECT BudgActivity.budgetid,   " & _
                            "Max(BudgActivity.empid)   AS  EmpId, " & _
                            "Max(BudgActivity.recorddate)  AS   RecordDate, " & _
                            "Max("

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ISNULL(BudgActivity.amount, 0.00 ) "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(BudgActivity.Amount) , 0.00 , BudgActivity.Amount ) "
                End If
                ' BEAmount sums each budgetexpense row as (beunits * beamt) * (1 + bemarkup / 100)
                ' * (1 + (betax1_rate + betax2_rate + betax3_rate) / 100). For example, 2 units at
                ' 100 with markup 10 and tax1 5 give 200 × 1.1 × 1.05 = 231.
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ) as BAAmount, " & _
                                 " SUM ( " & _
                                 " ( ( (  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ISNULL(be.beunits,0.00)  "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(be.beunits) , 0.00 , be.beunits ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " * "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ISNULL(be.beamt,0.00)   "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(be.beamt) , 0.00 , be.beamt ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ) * ( 1 + (   "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ISNULL(be.bemarkup,0.00)   "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(be.bemarkup) , 0.00 , be.bemarkup ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   / 100 ) )  ) " & _
                                             " * ( 1 + (  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ISNULL(be.betax1_rate,0.00)   "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(be.betax1_rate) , 0.00 , be.betax1_rate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  +  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(be.betax2_rate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(be.betax2_rate) , 0.00 , be.betax2_rate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  +  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(be.betax3_rate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(be.betax3_rate) , 0.00 , be.betax3_rate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ) / 100 ) )" & _
                             ") AS  BEAmount " & _
                             "   FROM   (SELECT b.budgetid,  " & _
                             "Max(b.employeeid)  AS   EmpID,  " & _
                             "  Max(b.createdon)    AS   RecordDate,  " & _
                             "SUM(( ( " & _
                             " "
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.bahours,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.bahours) , 0.00 , ba.bahours ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " * "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.barate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.barate) , 0.00 , ba.barate ) "
                End If
                ' Worked example: one activity of 10 hours at 50 with batax1_rate 8 and the other
                ' rates 0 gives 500 + 40 = 540, then budgetmiscamt is added.
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ) + ( ( (  "
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.bahours,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.bahours) , 0.00 , ba.bahours ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " * "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.barate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.barate) , 0.00 , ba.barate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ) *  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.batax1_rate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.batax1_rate) , 0.00 , ba.batax1_rate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ) " & _
                                 " /  100 ) + ( ( (   "
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.bahours,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.bahours) , 0.00 , ba.bahours ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " * "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.barate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.barate) , 0.00 , ba.barate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ) *  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.batax2_rate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.batax2_rate) , 0.00 , ba.batax2_rate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ) " & _
                                "/  100 ) + ( ( (  "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.bahours,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.bahours) , 0.00 , ba.bahours ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " * "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.barate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.barate) , 0.00 , ba.barate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ) * "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "   ISNULL(ba.batax3_rate,0.00)    "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " IIF (ISNULL(ba.batax3_rate) , 0.00 , ba.batax3_rate ) "
                End If
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ) / 100 ) ) " & _
                             "+   "

                'BE Misc amount
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "  ISNULL(b.budgetmiscamt, 0.00)  "
                Else
                    ls_BudgetAndEstimateWorkFlowSQL &= "IIF (ISNULL(b.budgetmiscamt) , 0.00 , b.budgetmiscamt ) "
                End If

                ' The LEFT JOIN keeps budgets that have no activities. Their ba fields are NULL,
                ' become 0 through the null handling, and leave only the misc amount in the total.
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ) " & _
                             "AS Amount " & _
                             " FROM   budget b LEFT JOIN budgetactivity ba ON b.budgetid = ba.budgetid   "
                ' With Estimates, only budgets whose IsEstimate equals -1 are totalled. Budget and
                ' All take every budget row at this level and rely on the entry-type test below.
                If lenWorkFlowScreens = enWorkFlowScreens.Estimates Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " WHERE b.IsEstimate = -1 "
                End If

                ' The LEFT JOIN to budgetexpense keeps budgets without expense rows. Their expense
                ' fields are NULL, become 0 and add nothing, so BEAmount is 0 rather than NULL.
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " GROUP  BY b.budgetid) AS BudgActivity LEFT JOIN   budgetexpense be ON be.budgetid = BudgActivity.budgetid  "
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " GROUP  BY BudgActivity.budgetid"
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ) AS Child ON wf.linkedrecordid = Child.budgetid  "
                ' Exactly one of these three WHERE clauses is added, because the block runs only
                ' for Budget, Estimates or All. The conditions that follow rely on that and start
                ' with AND.
                If lenWorkFlowScreens = enWorkFlowScreens.Budget Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " WHERE  wf.entrytype =  " & enWorkFlowScreens.Budget
                End If
                If lenWorkFlowScreens = enWorkFlowScreens.Estimates Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " WHERE  wf.entrytype = " & enWorkFlowScreens.Estimates
                End If
                If lenWorkFlowScreens = enWorkFlowScreens.All Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " WHERE  (wf.entrytype = " & enWorkFlowScreens.Budget & " OR wf.entrytype = " & enWorkFlowScreens.Estimates & " )  "
                End If
                If ps_ParticularLinkedRecordID <> "" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " AND wf.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                If Not String.IsNullOrEmpty(ls_TimeFrame) Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " AND (wf.EventDate " & ls_TimeFrame & " )"
                End If
                ' In this block Action By is compared with the workflow row's ActionBy, not with
                ' the budget's employee column.
                If ls_employeeID <> "" Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & "AND  (ActionBy= '" & ls_employeeID & "')"
                End If
                If Not String.IsNullOrEmpty(ls_ActionType) Then
                    ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " AND ( wf.WorkFlowAction = " & ls_ActionType & " ) "
                End If

                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " GROUP BY wf.LinkedRecordID ) as WF "

                ' Child is joined on wf.linkedrecordid = Child.budgetid without a cast or braces
                ' on either provider.
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " ON (WorkFlow.LinkedRecordID = WF.linkedrecordid ) "
                ls_BudgetAndEstimateWorkFlowSQL = ls_BudgetAndEstimateWorkFlowSQL & " AND ( workflow.lastupdated = WF.maxoflastupdated )) "

            End If

            ldt_Workflow = Nothing
            Dim ldt_WorkFlowParent As New DataTable

            ' ls_AllFilteredData is the statement executed below: the module blocks joined with
            ' UNION ALL, each returning the newest workflow row per record.
            ' ls_AllFilteredDataWOUnion wraps each block again and joins all WorkFlow rows of
            ' every record the block returned, so it describes each record's whole history rather
            ' than its latest step.
            ls_AllFilteredData = ""
            ls_AllFilteredDataWOUnion = ""
            If ls_TEWorkFlowSQL <> "" Then
                ls_AllFilteredData = ls_TEWorkFlowSQL
                ls_AllFilteredDataWOUnion = "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_TEWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"

                ' The wrapper repeats the permission test on the outer rows, using the block's
                ' EmpID for ownership. The extra WorkFlow rows brought in by the join were not
                ' filtered inside the block.
                If Session("TEAllowReadAllEmpData") = False Then
                    If Session("TEAllowReadEmpMgrData") = True Then
                        ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                        "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR (EmpID = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR EmpID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString().Trim() & "')) "
                    Else
                        ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                        "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR EmpID = '" & Session("gs_UserID").ToString().Trim() & "') "
                    End If
                End If
            End If

            If ls_ELWorkFlowSQL <> "" Then
                ' A separator is added only when the block just before is non-empty. With All
                ' every block is built, so each one gets its UNION ALL. With one module selected
                ' only one block exists, and Budget and Estimates share the last block.
                If ls_TEWorkFlowSQL <> "" Then
                    ls_AllFilteredData = ls_AllFilteredData & " UNION ALL "
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " UNION ALL "
                End If
                ls_AllFilteredData = ls_AllFilteredData & ls_ELWorkFlowSQL

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_ELWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"

                If Session("ELAllowReadAllEmpData") = False Then
                    If Session("ELAllowReadEmpMgrData") = True Then
                        ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                        "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR (EmpID = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR EmpID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString().Trim() & "')) "
                    Else
                        ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                        "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR EmpID = '" & Session("gs_UserID").ToString().Trim() & "') "
                    End If
                End If
            End If

            If ls_POWorkFlowSQL <> "" Then
                If ls_ELWorkFlowSQL <> "" Then
                    ls_AllFilteredData = ls_AllFilteredData & " UNION ALL "
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " UNION ALL "
                End If
                ls_AllFilteredData = ls_AllFilteredData & ls_POWorkFlowSQL

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_POWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
            End If

            If ls_VBWorkFlowSQL <> "" Then
                If ls_POWorkFlowSQL <> "" Then
                    ls_AllFilteredData = ls_AllFilteredData & " UNION ALL "
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " UNION ALL "
                End If
                ls_AllFilteredData = ls_AllFilteredData & ls_VBWorkFlowSQL

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_VBWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
            End If

            If ls_PTOWorkFlowSQL <> "" Then
                If ls_VBWorkFlowSQL <> "" Then
                    ls_AllFilteredData = ls_AllFilteredData & " UNION ALL "
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " UNION ALL "
                End If
                ls_AllFilteredData = ls_AllFilteredData & ls_PTOWorkFlowSQL

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_PTOWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
                ' The PTO wrapper uses the same two-level permission rule as time entries, read
                ' from the PTO flags and tested against the wrapped block's EmpID.
                If Session("PTOAllowReadAllEmpData") = False Then
                    If Session("PTOAllowReadEmpMgrData") = True Then
                        ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                                    "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                                    "OR (EmpID = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                                    "OR EmpID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString().Trim() & "')) "
                    Else
                        ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                            "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                            "OR EmpID = '" & Session("gs_UserID").ToString().Trim() & "') "
                    End If
                End If
            End If

            If ls_INVWorkFlowSQL <> "" Then
                If ls_PTOWorkFlowSQL <> "" Then
                    ls_AllFilteredData = ls_AllFilteredData & " UNION ALL "
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " UNION ALL "
                End If
                ls_AllFilteredData = ls_AllFilteredData & ls_INVWorkFlowSQL

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_INVWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
                ' The invoice wrapper has only the read-all flag, matching the single-level rule
                ' inside the invoice block.
                If Session("INVAllowReadAllEmpData") = False Then
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                        "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR EmpID ='" & Session("gs_UserID").ToString().Trim() & "') "
                End If
            End If

            If ls_BudgetAndEstimateWorkFlowSQL <> "" Then
                If ls_INVWorkFlowSQL <> "" Then
                    ls_AllFilteredData = ls_AllFilteredData & " UNION ALL "
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " UNION ALL "
                End If
                ls_AllFilteredData = ls_AllFilteredData & ls_BudgetAndEstimateWorkFlowSQL

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " FROM WorkFlow INNER JOIN (" & ls_BudgetAndEstimateWorkFlowSQL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
                ' The budget and estimate wrapper tests the INVAllowReadAllEmpData flag, with the
                ' same single-level clause as invoices.
                If Session("INVAllowReadAllEmpData") = False Then
                    ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " WHERE ( " & _
                        "(WorkFlow.ActionBy = '" & Session("gs_UserID").ToString().Trim() & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString().Trim() & "') " & _
                        "OR EmpID ='" & Session("gs_UserID").ToString().Trim() & "') "
                End If
            End If

            'If Budget Estimate screen is opened from time entry workflow, then doing nothing.
            If ls_AllFilteredData = "" Then
                ' This is reached when lenWorkFlowScreens matches none of the module blocks; the
                ' grid then keeps whatever it was bound to before.
                Exit Sub
            End If

            ' With All, the ORDER BY applies to the whole UNION ALL result and uses unqualified
            ' column names. With one module the statement is a single SELECT, and the
            ' WorkFlow-qualified names are used. Either way, rows come out grouped by record,
            ' oldest step first within a record.
            If lenWorkFlowScreens = enWorkFlowScreens.All Then
                fp_CustomiseGridColumns(lenWorkFlowScreens)
                ls_AllFilteredData = ls_AllFilteredData & " ORDER BY LinkedRecordID, LastUpdated ASC"

                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " ORDER BY LinkedRecordID, WorkflowType, LastUpdated ASC "
            Else

                ls_AllFilteredData = ls_AllFilteredData & " ORDER BY WorkFlow.LinkedRecordID, WorkFlow.LastUpdated ASC "
                ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & " ORDER BY WorkFlow.LinkedRecordID, WorkFlow.WorkflowType, WorkFlow.LastUpdated ASC "
            End If

            ' Both statements end with a semicolon, as the other queries in this method do, before
            ' they are handed to the data layer.
            ls_AllFilteredData = ls_AllFilteredData & ";"
            ls_AllFilteredDataWOUnion = ls_AllFilteredDataWOUnion & ";"

            If String.IsNullOrEmpty(ls_AllFilteredData) Then
                Exit Sub
            End If


            ' gf_GetDataTable2 runs the union on the session connection. The table is named
            ' WorkFlowParent and bound through its DefaultView, so the sort below can reorder rows
            ' in memory without another query.
            ldt_WorkFlowParent = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_AllFilteredData, True)
            ldt_WorkFlowParent.TableName = "WorkFlowParent"
            ldv_TEView = ldt_WorkFlowParent.DefaultView

            ' fs_sortfield and fb_toggle are page fields shared across calls. While a sort field
            ' is set, every call flips the direction: with fb_toggle False the rows sort ascending
            ' and the flag becomes True, so the next refill sorts the same field descending.
            If fs_sortfield <> "" Then
                If fb_toggle Then
                    ldv_TEView.Sort = fs_sortfield & " DESC "
                Else
                    ldv_TEView.Sort = fs_sortfield & " ASC "
                End If
                fb_toggle = Not fb_toggle
            End If

            ' The view, not the table, is bound so that its Sort takes effect in the grid.
            gridWorkFlow.DataSource = ldv_TEView
            gridWorkFlow.DataBind()

        Catch ex As Exception
            ' Errors from building the SQL, a missing Session value or the database all end here.
            ' They are passed to gp_ExceptionHandler, and the method returns normally to its
            ' caller.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
End Class
