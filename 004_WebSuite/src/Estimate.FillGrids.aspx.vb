' Fills the estimate page's service and expense grids for the estimate chosen in ddEstimateId, and
' computes their amounts and totals. Each fill method first counts the estimate's rows for custom
' paging. It then builds a provider-specific SELECT, stores the unsorted SQL and the fetched page
' in Session, binds the grid, recomputes the estimate-wide total from a fresh reader, writes
' per-row amounts onto the visible page and applies delete permissions. The shared f_Reader opened
' by the total methods is closed only in the fill method's Finally block, so those methods must be
' called inside that Try. Grid events refill after a page change, route row commands and set up
' the expense footer's add link.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing.Color
Imports System.Web
Imports Microsoft.VisualBasic
Partial Public Class Estimate
    Inherits BasePage


    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. it's
    ''' becomes it''s; Nothing becomes an empty string.
    ''' </summary>
    Private Function fp_SqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return value.Replace("'", "''")
    End Function

    Private Function fp_Num(ByVal value As Object) As Double
        ' A null or missing value counts as zero.
        If value Is Nothing OrElse IsDBNull(value) Then
            Return 0
        End If
        ' Non-null values go through CDbl, so text that is not numeric throws rather than becoming
        ' zero.
        Return CDbl(value)
    End Function

    Private Sub fp_FillServiceGrid()
        ' A main-project view (pType=Main) shows no service grid, so nothing is queried or bound.
        If Not Request.QueryString("pType") Is Nothing Then
            If Request.QueryString("pType") = "Main" Then
                Exit Sub
            End If
        End If

        Dim li_Result As Integer
        Dim ls_sql, ls_NumberFormat As String
        ls_sql = ""
        ls_NumberFormat = HttpContext.Current.Session("NumberFormat")
        ' Commas become periods before the pattern is placed in FORMAT on the non-SQL provider
        ' path; the SQL provider path never uses it.
        ls_NumberFormat = ls_NumberFormat.Replace(",", ".")

        Try
            ls_sql = "SELECT COUNT(*) FROM BudgetActivity WHERE BudgetID ='" & fp_SqlText(ddEstimateId.SelectedValue.ToString()) & "';"
            li_Result = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"), "Double")
            ' The full row count, not a page's worth, feeds VirtualItemCount, so the pager spans
            ' the whole estimate while only one page is fetched below.
            gridService.VirtualItemCount = li_Result

            ls_sql = "SELECT  BudgetActivity.EmployeeID, BudgetActivity.EGID, BudgetActivity.ActivityID, BudgetActivity.AGID, BudgetActivity.BADescription,"

            ' The Activity column shows ActivityID when it is non-empty and otherwise falls back
            ' to the group id AGID; the SQL provider gets CASE, the other provider IIf.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ls_sql = ls_sql + "CASE WHEN(BudgetActivity.ActivityID <> '') THEN BudgetActivity.ActivityID ELSE BudgetActivity.AGID END AS Activity, "
            Else
                ls_sql = ls_sql + "IIf(BudgetActivity.ActivityID <> '', BudgetActivity.ActivityID, BudgetActivity.AGID) AS Activity, "
            End If
            ls_sql = ls_sql + "BudgetActivity.BAHours, BudgetActivity.BARate, BudgetActivity.BAID, BudgetActivity.BudgetID ,BudgetActivity.LastUpdated,"

            ls_sql = ls_sql + "BudgetActivity.QBLinkID, BudgetActivity.PercentComplete,"
            ls_sql = ls_sql + "BudgetActivity.BAMemo, "
            ls_sql = ls_sql + "BudgetActivity.Other1, BudgetActivity.Other2, BudgetActivity.Other3 "
            ' Actual figures are joined only when comparing against a project
            ' (ProjectToEstimate=true and pType=NonMain); estProjectID must then be in the query
            ' string.
            If Not Request.QueryString("ProjectToEstimate") Is Nothing AndAlso Request.QueryString("ProjectToEstimate") = "true" AndAlso Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "NonMain" Then
                ls_sql = ls_sql + ",BActual.ChargeAmount,BActual.CostAmount,BActual.ActualHours "
                ls_sql = ls_sql + " FROM BudgetActivity  "
                ' Each budget line resolves to an activity: its own ActivityID, or, when that is
                ' empty or null, every activity in its ActivityGroupDetail group, so a group line
                ' can match several activities. The project's time entries join on that activity,
                ' are summed per activity, group and line, then summed again per BAID.
                ls_sql = ls_sql + "LEFT JOIN ("
                ls_sql = ls_sql + "Select  BAID,SUM(BDF.CostAmount) AS CostAmount,SUM(BDF.ChargeAmount) AS ChargeAmount ,SUM(BDF.ActualHours) AS ActualHours  "
                ls_sql = ls_sql + "FROM ("
                ls_sql = ls_sql + "Select BD.ActivityID,AGID,BAID,"
                If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                    ' Each time entry is rounded to No_Decimals before summing. Charge raises the
                    ' bill rate by the three tax percentages: rate 50 with taxes 5, 3 and 0 over 2
                    ' hours gives 50 × 1.08 × 2 = 108.
                    ls_sql += " Sum(ROUND(CAST(TE.TECostRate*TE.aHours AS DECIMAL(14,4))," & Session("No_Decimals") & ")) AS CostAmount, "
                    ls_sql += " Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("No_Decimals") & ")) AS ChargeAmount "

                Else
                    ' The non-SQL provider rounds each entry through FORMAT with the session
                    ' number pattern instead of ROUND.
                    ls_sql = ls_sql + " Sum(FORMAT(TE.TECostRate*TE.aHours,'" & ls_NumberFormat & "')) AS CostAmount, "

                    ls_sql = ls_sql + " Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & ls_NumberFormat & "')) AS ChargeAmount "
                End If
                ls_sql = ls_sql + ",SUM(aHours) AS ActualHours "
                ls_sql = ls_sql + "FROM TimeEntry TE INNER JOIN "
                ls_sql = ls_sql + "(Select "
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    ls_sql = ls_sql + "CASE WHEN BA.ActivityID='' OR BA.ActivityID IS NUll THEN AGD.ActivityID ELSE BA.ActivityID END AS ActivityID,"
                Else
                    ls_sql = ls_sql + "IIF ( BA.ActivityID='' OR ISNULL(BA.ActivityID) , AGD.ActivityID , BA.ActivityID ) AS ActivityID,"
                End If
                ls_sql = ls_sql + "AGD.AGID, BA.BAID "
                ls_sql = ls_sql + "FROM (BudgetActivity BA   "
                ls_sql = ls_sql + "LEFT JOIN ActivityGroupDetail AGD ON  AGD.AGID =BA.AGID) "
                ls_sql = ls_sql + "WHERE BudgetID='" & fp_SqlText(ddEstimateId.SelectedValue) & "') BD ON TE.ActivityID=BD.ActivityID "
                ls_sql = ls_sql + " WHERE TE.ProjectID='" & fp_SqlText(Request.QueryString("estProjectID").ToString()) & "' "
                ls_sql = ls_sql + "Group BY BD.ActivityID,AGID,BAID) BDF  Group BY BAID "
                ls_sql = ls_sql + ") BActual ON BudgetActivity.BAID=BActual.BAID "
            Else
                ' Without a project comparison, the actual columns still come back as zeros, so
                ' the grid's bound columns exist in both query shapes.
                ls_sql = ls_sql + ",0 AS ChargeAmount,0 AS CostAmount,0 AS ActualHours "
                ls_sql = ls_sql + "FROM BudgetActivity  "
            End If
            ls_sql = ls_sql + " WHERE BudgetActivity.BudgetID = '" & fp_SqlText(ddEstimateId.SelectedValue) & "'"

            ' Stored before any ORDER BY is added; only the grid's copy gets the sort.
            Session("ls_EstServSql") = ls_sql 'to set for report
            ' A sort clause kept in Session wins; otherwise the newest LastUpdated comes first.
            If Session("fs_EstServOrderBy") <> "" Then
                ls_sql = ls_sql & " " & Session("fs_EstServOrderBy")
            Else
                ls_sql = ls_sql & " ORDER BY LastUpdated DESC"
            End If

            ' The fetched page is cached as EstimateServTb, where fp_FillAmtGridColumn looks up
            ' rows by BAID.
            dt = gf_GetDataTable(Session("cnGlobal"), ls_sql, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            Session("EstimateServTb") = dt
            gp_BindGrid(gridService, dt)

            ' Totals every line of the estimate through its own query, independent of the page
            ' just bound; it opens f_Reader, which the Finally below closes.
            fp_calcLaborAmount()

            ' Must follow binding, because it reads each row's BAID from the bound grid items.
            fp_FillAmtGridColumn("Services")
            fp_SetLineItemDeleteSecuirty(gridService)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closes the reader opened by fp_calcLaborAmount, also when an earlier step throws.
            gp_CloseReader(f_Reader)
        End Try
    End Sub


    ''' <summary>
    ''' Sums hours × rate over all budget activity lines of the selected estimate: 2 h at 50, plus
    ''' 1.5 h at 40, plus a line with null hours gives 100 + 60 + 0 = 160. The sum goes to the page
    ''' field totalExp and, formatted with gs_DecimalPlacesForAmounts, to txtLabTotal. The reader
    ''' stays open for the caller's Finally.
    ''' </summary>
    Private Sub fp_calcLaborAmount()
        Dim strSql As String
        Dim lHours As Double
        Dim lRate As Double
        Dim lLaborAmt As Double
        Dim totalAmt As Double = 0

        strSql = ""

        strSql = "SELECT BAHours,BARate,BAMemo FROM BudgetActivity WHERE BudgetID ='" & fp_SqlText(ddEstimateId.SelectedValue.ToString()) & "'"

        f_Reader = gf_ExecuteReader(strSql, Session("cnGlobal"))

        While f_Reader.Read
            lHours = fp_Num(f_Reader("BAHours"))
            lRate = fp_Num(f_Reader("BARate"))
            lLaborAmt = lHours * lRate


            totalAmt = totalAmt + lLaborAmt
        End While

        totalExp = totalAmt
        txtLabTotal.Text = FormatCurrency(totalAmt, gs_DecimalPlacesForAmounts)

    End Sub


    ''' <summary>
    ''' The delete control id depends on the grid passed: gridService uses imgDeleteButtonSrvc, any
    ''' other grid imgDeleteButtonExpense. Every data row must contain that control, since the
    ''' FindControl result is used without a null check.
    ''' </summary>
    Private Sub fp_SetLineItemDeleteSecuirty(ByVal pdataGrid As DataGrid)
        Dim li_Cnt As Integer
        Dim lbtn_DeleteLineItem As LinkButton
        Dim ls_ItemName As String

        If pdataGrid.ID.ToString = "gridService" Then
            ls_ItemName = "imgDeleteButtonSrvc"
        Else
            ls_ItemName = "imgDeleteButtonExpense"
        End If


        'Set delete line item security for the user
        For li_Cnt = 0 To pdataGrid.Items.Count - 1
            lbtn_DeleteLineItem = pdataGrid.Items(li_Cnt).FindControl(ls_ItemName)
            lbtn_DeleteLineItem.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")
            ' Without DeleteRow_Estimate the link stays visible with its confirm prompt but is
            ' disabled and explains why in its tooltip.
            If Not Session("DeleteRow_Estimate") Then
                lbtn_DeleteLineItem.Enabled = False
                lbtn_DeleteLineItem.ToolTip = "Delete disabled due to security reason,please contact system administrator!!."
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes each visible row's amount into its template text box and sums those rows into
    ''' maintotalLab or maintotalExp, so these totals cover only the current page. Rows are matched
    ''' by the key text in the grid's first cell (BAID or BEID), using estimateMainProject when
    ''' given and otherwise the table cached in Session by the fill method. Grid rows with no match
    ''' are skipped and add nothing. Errors go to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_FillAmtGridColumn(ByVal gridtype As String, Optional ByRef estimateMainProject As DataTable = Nothing)
        Dim i As Integer
        Dim j As Integer
        Dim expAmount As Double
        Dim ldt_searchResults As DataTable
        Dim ldr_foundRow() As DataRow

        Try
            ldt_searchResults = New DataTable
            expAmount = 0
            Select Case gridtype
                Case "Services"
                    If Not estimateMainProject Is Nothing Then
                        ldt_searchResults = estimateMainProject
                    Else
                        ldt_searchResults = Session("EstimateServTb")
                    End If
                    maintotalLab = 0

                    For i = 0 To gridService.Items.Count - 1
                        ' Cell 0 must hold the BAID text; the filter compares it as a quoted
                        ' string.
                        ldr_foundRow = ldt_searchResults.Select("BAID='" & gridService.Items(i).Cells(0).Text & "'")
                        If ldr_foundRow.Length > 0 Then
                            maintotalLab = maintotalLab + fp_Num(ldr_foundRow(0)("BARate")) * fp_Num(ldr_foundRow(0)("BAHours"))
                            fp_SetTemplateCellValue("gridService", i, "txtAmtSer", fp_Num(ldr_foundRow(0)("BARate")) * fp_Num(ldr_foundRow(0)("BAHours")))
                        End If
                    Next

                Case "Expenses"
                    If Not estimateMainProject Is Nothing Then
                        ldt_searchResults = estimateMainProject
                    Else
                        ldt_searchResults = Session("EstimateExpTb")
                    End If
                    maintotalExp = 0

                    For j = 0 To GridExpense.Items.Count - 1
                        ldr_foundRow = ldt_searchResults.Select("BEID='" & GridExpense.Items(j).Cells(0).Text & "'")
                        If ldr_foundRow.Length = 0 Then Continue For
                        expAmount = 0

                        'Step 1: Calculate budget expense amount
                        '        budget expense cost = units * unit amount
                        '        budget expense charge = cost + cost * markup
                        '        budget expense amount = charge + charge * tax1 + charge * tax2 + charge * tax3

                        expAmount = fp_Num(ldr_foundRow(0)("BEUnits")) * fp_Num(ldr_foundRow(0)("BEAmt"))
                        ' Markup applies first. Each tax rate is then taken on the marked-up
                        ' amount, without compounding: 4 units × 25 = 100, markup 10 gives 110,
                        ' and taxes 5 and 2 add 5.5 and 2.2 for 117.7.
                        If fp_Num(ldr_foundRow(0)("BEMarkup")) <> 0 Then
                            expAmount = expAmount + expAmount * fp_Num(ldr_foundRow(0)("BEMarkup")) / 100
                        End If

                        expAmount = expAmount + expAmount * fp_Num(ldr_foundRow(0)("BETax1_Rate")) / 100 + _
                         expAmount * fp_Num(ldr_foundRow(0)("BETax2_Rate")) / 100 + _
                         expAmount * fp_Num(ldr_foundRow(0)("BETax3_Rate")) / 100
                        maintotalExp = maintotalExp + expAmount
                        fp_SetTemplateCellValue("GridExpense", j, "txtAmtExp", expAmount)
                    Next

            End Select
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Formats with Session No_Decimals rather than the gs_DecimalPlacesForAmounts used for the
    ''' total boxes. A rowID outside the grid's Items throws to the caller's handler.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal gridname As String, ByVal rowID As Integer, ByVal controlName As String, ByVal value As Double)

        Dim rowControl As TextBox
        ' The row's control is looked up in the grid's item (the generated row names, row 0 as
        ' gridService$ctl03$txtAmtSer on .NET, are one lower on Mono). A row with no matching
        ' control is left unchanged.
        rowControl = CType(CType(FindControl(gridname), DataGrid).Items(rowID).FindControl(controlName), System.Web.UI.WebControls.TextBox)
        If Not rowControl Is Nothing Then
            rowControl.Text = FormatCurrency(value, Session("No_Decimals"))
        End If

    End Sub

    ''' <summary>
    ''' Mirrors fp_FillServiceGrid over BudgetExpense: count for paging, build the query, cache the
    ''' SQL and page table in Session, bind, total, fill per-row amounts, then apply delete
    ''' security.
    ''' </summary>
    Private Sub fp_FillExpenseGrid()
        If Not Request.QueryString("pType") Is Nothing Then
            If Request.QueryString("pType") = "Main" Then
                Exit Sub
            End If
        End If
        Dim li_Result As Integer
        Dim ls_sql As String
        ls_sql = ""

        Try
            ls_sql = "SELECT COUNT(*) FROM BudgetExpense WHERE BudgetID ='" & fp_SqlText(ddEstimateId.SelectedValue.ToString()) & "';"
            li_Result = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"), "Double")
            GridExpense.VirtualItemCount = li_Result

            ls_sql = "SELECT BudgetExpense.EmployeeID, BudgetExpense.EGID, BudgetExpense.ExpID, BudgetExpense.XGID, BudgetExpense.BEDescription, BudgetExpense.BEUnits, BudgetExpense.BEAmt,"

            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ' The Expense column shows ExpID when it is non-empty and otherwise falls back to
                ' the group id XGID.
                ls_sql = ls_sql + "CASE WHEN(BudgetExpense.ExpID <> '') THEN BudgetExpense.ExpID ELSE BudgetExpense.XGID END AS Expense, "
            Else
                ls_sql = ls_sql + "IIf(BudgetExpense.ExpID <> '', BudgetExpense.ExpID, BudgetExpense.XGID) AS Expense, "
            End If
            ls_sql = ls_sql + "BudgetExpense.BEMarkup, BudgetExpense.BETax1_Rate, BudgetExpense.BETax2_Rate, BudgetExpense.BETax3_Rate, BudgetExpense.BudgetID,"
            ls_sql = ls_sql + "BudgetExpense.BEID, BudgetExpense.LastUpdated, BudgetExpense.QBLinkID, BudgetExpense.PercentComplete,"

            ls_sql = ls_sql + "BudgetExpense.BEMemo, "
            ls_sql = ls_sql + "BudgetExpense.Other1, BudgetExpense.Other2, BudgetExpense.Other3 "
            ' For a project comparison, estProjectID's expense log rows match each budget line
            ' through its ExpID or, when that is empty or null, every expense in its
            ' ExpenseGroupDetail group. Cost sums ELCost × ELUnits, charge sums the logged
            ' ELChgAmt, and neither path rounds.
            If Not Request.QueryString("ProjectToEstimate") Is Nothing AndAlso Request.QueryString("ProjectToEstimate") = "true" AndAlso Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "NonMain" Then
                ls_sql = ls_sql + ",BActual.ELChargeAmount AS ELChargeAmount,BActual.ELCostAmount AS  ELCostAmount,BActual.ActualUnits"
                ls_sql = ls_sql + " FROM BudgetExpense  "

                ls_sql = ls_sql + "LEFT JOIN ("

                ls_sql = ls_sql + "Select  BEID,SUM(BDF.CostAmount) AS ELCostAmount,SUM(BDF.ChargeAmount) AS ELChargeAmount,SUM(BDF.ActualUnits) AS ActualUnits  "

                ls_sql = ls_sql + "FROM ("

                ls_sql = ls_sql + "Select BD.ExpID,XGID,BEID,SUM(ELCost*ELUnits) as CostAmount,"

                ls_sql = ls_sql + "Sum(ELChgAmt) AS ChargeAmount,SUM(ELUnits) AS ActualUnits  FROM ExpenseLog EL INNER JOIN "

                ls_sql = ls_sql + "(Select "
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    ls_sql = ls_sql + "CASE WHEN BA.ExpID='' OR BA.ExpID IS NUll THEN XGD.ExpID ELSE BA.ExpID END AS ExpID,"
                Else
                    ls_sql = ls_sql + "IIF ( BA.ExpID='' OR ISNULL(BA.ExpID) , XGD.ExpID , BA.ExpID ) AS ExpID,"
                End If
                ls_sql = ls_sql + "XGD.XGID, BA.BEID "
                ls_sql = ls_sql + "FROM (BudgetExpense BA  "
                ls_sql = ls_sql + "LEFT JOIN ExpenseGroupDetail XGD ON  XGD.XGID =BA.XGID) "
                ls_sql = ls_sql + "WHERE BudgetID='" & fp_SqlText(ddEstimateId.SelectedValue) & "') BD ON  EL.ExpID=BD.ExpID "
                ls_sql = ls_sql + " WHERE EL.ProjectID='" & fp_SqlText(Request.QueryString("estProjectID").ToString()) & "' "

                ls_sql = ls_sql + "Group BY BD.ExpID,XGID,BEID) BDF  Group BY BEID "

                ls_sql = ls_sql + ") BActual ON BudgetExpense.BEID=BActual.BEID "
            Else
                ls_sql = ls_sql + ",0 AS ELChargeAmount,0 AS ELCostAmount,0 AS ActualUnits "
                ls_sql = ls_sql + "FROM BudgetExpense  "
            End If
            ls_sql = ls_sql + " WHERE BudgetExpense.BudgetID = '" & fp_SqlText(ddEstimateId.SelectedValue) & "'"

            Session("ls_EstExpSql") = ls_sql ' to set for the report

            ' Unlike the service grid, the stored sort clause is appended with no space, so it
            ' must begin with its own leading space.
            If Session("fs_EstExpOrderBy") <> "" Then
                ls_sql = ls_sql & Session("fs_EstExpOrderBy")
            Else
                ls_sql = ls_sql & " ORDER BY LastUpdated DESC"
            End If

            dt = gf_GetDataTable(Session("cnGlobal"), ls_sql, GridExpense.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            ' Cached as EstimateExpTb for the BEID lookups in fp_FillAmtGridColumn.
            Session("EstimateExpTb") = dt
            gp_BindGrid(GridExpense, dt)

            ' Opens f_Reader, which the Finally below closes.
            fp_calctotalExpense()
            fp_FillAmtGridColumn("Expenses")
            fp_SetLineItemDeleteSecuirty(GridExpense)

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)
        End Try
    End Sub


    ''' <summary>
    ''' Totals every budget expense line of the estimate as units × amount × (1 + markup%) × (1 +
    ''' tax1% + tax2% + tax3%). This is the same figure fp_FillAmtGridColumn shows per row: 4 × 25 ×
    ''' 1.10 × 1.07 = 117.7. The sum goes to totalLab and txtExpTotal.
    ''' </summary>
    Private Sub fp_calctotalExpense()

        Dim strSql As String
        Dim expAmount As Double
        Dim totalAmount As Double = 0
        Dim EEXQty, EEXAmt, EEXMarkup, EEXTax1, EEXTax2, EEXTax3 As Double

        Dim Tax0 As Double = 0
        Dim Tax1 As Double = 0
        Dim Tax2 As Double = 0
        Dim Tax3 As Double = 0
        strSql = ""
        strSql = "SELECT BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate FROM BudgetExpense WHERE BudgetID ='" & fp_SqlText(ddEstimateId.SelectedValue.ToString()) & "'"

        f_Reader = gf_ExecuteReader(strSql, Session("cnGlobal"))


        While f_Reader.Read
            EEXQty = fp_Num(f_Reader("BEUnits"))
            EEXAmt = fp_Num(f_Reader("BEAmt"))
            EEXMarkup = fp_Num(f_Reader("BEMarkup"))
            EEXTax1 = fp_Num(f_Reader("BETax1_Rate"))
            EEXTax2 = fp_Num(f_Reader("BETax2_Rate"))
            EEXTax3 = fp_Num(f_Reader("BETax3_Rate"))

            ' These rates are Doubles that fp_Num has already mapped from null to 0, so each check
            ' passes and every Tax value is reset from the current row.
            If Not IsDBNull(EEXMarkup) Then
                Tax0 = EEXMarkup / 100
            End If
            If Not IsDBNull(EEXTax1) Then
                Tax1 = EEXTax1 / 100
            End If

            If Not IsDBNull(EEXTax2) Then
                Tax2 = EEXTax2 / 100
            End If

            If Not IsDBNull(EEXTax3) Then
                Tax3 = EEXTax3 / 100
            End If

            expAmount = EEXQty * EEXAmt * (1 + Tax0) * (1 + Tax1 + Tax2 + Tax3)
            totalAmount = totalAmount + expAmount

        End While

        totalLab = totalAmount
        txtExpTotal.Text = FormatCurrency(totalAmount, gs_DecimalPlacesForAmounts)

    End Sub

    ''' <summary>
    ''' SelectRow and DeleteRow only store the pending action under ViewState key ActionExpense.
    ''' AddExpense first pushes the main panel down 45px, then calls fp_CancelEst, fp_AddExpense and
    ''' HideControls in that order.
    ''' </summary>
    Protected Sub GridExpense_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.ItemCommand
        Dim ls_Ret_Add_Value As String = e.CommandArgument.ToString()
        If ls_Ret_Add_Value = "SelectRow" Then
            ViewState("ActionExpense") = "Select"
        ElseIf ls_Ret_Add_Value = "DeleteRow" Then
            ViewState("ActionExpense") = "Delete"
        ElseIf ls_Ret_Add_Value = "AddExpense" Then
            pnlMain.Attributes.CssStyle.Add("margin-Top", "45px")
            fp_CancelEst()
            fp_AddExpense()
            HideControls("Hide Grid")
        End If
    End Sub

    ''' <summary>
    ''' The grid holds one fetched page at a time, so the new index must be set before the refill
    ''' queries that page; any error here is discarded.
    ''' </summary>
    Protected Sub GridExpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridExpense.PageIndexChanged
        Try
            GridExpense.CurrentPageIndex = e.NewPageIndex
            fp_FillExpenseGrid()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the footer changes. In a project's main view, the add link is hidden and nothing else
    ''' is set. Otherwise the link is enabled only with AllowUpdate_Estimate, and
    ''' lnkAddNewExpenseEditTB shows exactly when it is enabled. The footer link becomes visible
    ''' when lnkservices is also enabled and otherwise keeps its current visibility.
    ''' </summary>
    Protected Sub GridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridExpense.ItemDataBound
        If e.Item.ItemType = ListItemType.Footer Then
            If Not Request.QueryString("ProjectToEstimate") Is Nothing Then
                If Request.QueryString("ProjectToEstimate") = "true" Then
                    If Not Request.QueryString("pType") Is Nothing Then
                        If Request.QueryString("pType") = "Main" Then
                            CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).Visible = False
                            Exit Sub
                        End If
                    End If
                End If
            End If
            If Session("AllowUpdate_Estimate") = True Then
                CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).Enabled = True
                CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).ToolTip = "Add new " & Session("EC_CustomLabel")
            Else
                CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).Enabled = False
                CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).ToolTip = "Add is disabled due to security reason"
            End If
            lnkAddNewExpenseEditTB.Visible = CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).Enabled
            If (lnkservices.Enabled And CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).Enabled = True) Then
                CType(e.Item.FindControl("lnkAddNewExp"), LinkButton).Visible = True
            End If
        End If
    End Sub

End Class
