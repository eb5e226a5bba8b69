' Loads the selected budget's header into the page's fields and disables or enables its editing
' controls from the approval flag and session permissions. It then fills the paged service grid
' with each budget activity's taxed amount. fp_SelectBudgetDetails drives the flow: it reads the
' header, calls fp_FillServiceGrid and fp_FillExpenseGrid, then adds the labour total, misc amount
' and expense total into txtTotal. fp_FillServiceGrid builds the activity query, keeps the fetched
' page in Session("ServiceTb") and binds it, then calls fp_calctotalLabourAmount (which sets
' totalLab) and fp_FillAmtGridColumn, which reads that table back to write each row's amount
' through fp_SetTemplateCellValue. State is shared through page fields (fs_SQL, f_Reader, f_Dt,
' totalLab, maintotalLab, maintotalExp) and session keys.
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Double

Partial Public Class Budget
    Inherits BasePage


#Region "Private Functions"
    ''' <summary>
    ''' Refreshes every field, permission and total for the budget chosen in ddBudgetId; the grand
    ''' total depends on the grid fills it calls first having set totalLab.
    ''' </summary>
    Private Sub fp_SelectBudgetDetails()

        ' Single quotes in the selected ID are doubled so the value stays inside the SQL string
        ' literal.
        fs_SQL = "SELECT * FROM Budget WHERE BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "'"
        Try
            f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))

            ' If more than one row matched, the last row's values remain; if none matched, the
            ' fields keep whatever they held before.
            While f_Reader.Read
                ' Appending "" turns a DBNull into an empty string before it is assigned to a
                ' control.
                txtBudgetDesc.Text = f_Reader("BudgetGroupDesc") & ""
                txtCreatedby.Text = f_Reader("EmployeeID") & ""
                ddStatus.SelectedValue = f_Reader("Status") & ""
                ddSFS.SelectedValue = f_Reader("FSID") & ""
                ddEFS.SelectedValue = f_Reader("FSExpID") & ""
                chkApprove.Checked = f_Reader("IsLocked") & ""
                txtMiscAmt.Text = f_Reader("BudgetMiscAmt") & ""
                ' Kept in ViewState so these values survive postbacks without another read of the
                ' Budget table.
                ViewState("ApprovalStatus") = f_Reader("ApprovalStatus") & ""
                ViewState("SubmittedBy") = f_Reader("SubmittedBy") & ""
                ViewState("ApprovedBy") = f_Reader("ApprovedBy") & ""

            End While
            ' Closed here so the grid fills below can open their own readers; the Finally block
            ' closes it again on the error path.
            gp_CloseReader(f_Reader)

            ' An approved budget, for a user without the AllowUpdateApproved_Budget right, gets
            ' every editing control disabled, and the locked state is recorded in
            ' Session("chkApproveChkd").
            If chkApprove.Checked = True And Session("AllowUpdateApproved_Budget") = False Then
                'need to make all button  disabled                
                lnkUpdate.Enabled = False
                Session("chkApproveChkd") = True
                lnkDeleteBudget.Enabled = False
                lnkDelete.Enabled = False
                txtMiscAmt.Enabled = False
                chkApprove.Enabled = False
                gridService.Enabled = False
                GridExpense.Enabled = False
            Else
                ' Otherwise each button's enabled state follows its own session permission, while
                ' the grids and misc amount stay editable.
                Session("chkApproveChkd") = False
                lnkUpdate.Enabled = Session("AllowUpdate_Budget")
                lnkDeleteBudget.Enabled = Session("AllowDelete_Budget")
                lnkDelete.Enabled = Session("DeleteRow_Budget")
                txtMiscAmt.Enabled = True
                chkApprove.Enabled = Session("AllowApprove_Budget")
                gridService.Enabled = True
                GridExpense.Enabled = True
            End If


            ' The service grid is the one shown by default; the expense grid starts hidden.
            GridExpense.Visible = False
            gridService.Visible = True

            ' Must run before the sum below, because fp_FillServiceGrid sets totalLab through
            ' fp_calctotalLabourAmount.
            fp_FillServiceGrid()
            fp_FillExpenseGrid()

            ' An empty misc amount is treated as zero so the conversion to Double below succeeds.
            If txtMiscAmt.Text = "" Then
                txtMiscAmt.Text = 0
            End If

            Dim totalAmount As Double = 0
            Dim MiscAmount As Double
            ' Implicit string-to-Double conversion; e.g. misc "150" with totalLab 1000 and
            ' totalExp 250 gives a total of 1400.
            MiscAmount = txtMiscAmt.Text
            totalAmount = totalLab + MiscAmount + totalExp

            txtTotal.Text = FormatCurrency(totalAmount, Session("No_Decimals"))
            ' The misc box is reformatted as currency only after its numeric value has been used.
            txtMiscAmt.Text = FormatCurrency(txtMiscAmt.Text, Session("No_Decimals"))

            HideShowCombos()

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' Purpose     : fills the service grid
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub fp_FillServiceGrid()

        ' With pType=Main the grid is left unfilled, and totalLab and the row amounts are not
        ' recalculated.
        If Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "Main" Then
            Exit Sub
        End If

        Dim f_Reader As IDataReader
        Dim HadRec As Integer
        ' The session number format has commas replaced by dots and is used as the FORMAT pattern
        ' in the non-SQL branch.
        Dim numberFormat As String = Context.Current.Session("NumberFormat")
        numberFormat = numberFormat.Replace(",", ".")

        f_Reader = Nothing
        Try

            ' The full row count goes to VirtualItemCount so the grid's pager spans all activities
            ' while only one page is fetched later.
            HadRec = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM BudgetActivity WHERE BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "';", Context.Current.Session("cnGlobal"), "Number")
            gridService.VirtualItemCount = HadRec


            'added for Status and Markup, plus Employee and Activity added 1/12/12
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                fs_SQL = "SELECT  CASE WHEN(BudgetActivity.EmployeeID <> '') THEN BudgetActivity.EmployeeID ELSE BudgetActivity.EGID END AS Employee, "
                fs_SQL &= "CASE WHEN(BudgetActivity.ActivityID <> '') THEN BudgetActivity.ActivityID ELSE BudgetActivity.AGID END AS Activity, "
            Else
                fs_SQL = "SELECT  IIf(BudgetActivity.EmployeeID <> '', BudgetActivity.EmployeeID, BudgetActivity.EGID) AS Employee, "
                fs_SQL &= "IIf(BudgetActivity.ActivityID <> '', BudgetActivity.ActivityID, BudgetActivity.AGID) AS Activity, "
            End If
            fs_SQL &= "BudgetActivity.EmployeeID, BudgetActivity.EGID, BudgetActivity.ActivityID, BudgetActivity.AGID, BudgetActivity.BADescription, "
            fs_SQL &= "BudgetActivity.BAHours, BudgetActivity.BARate, BudgetActivity.BAID, BudgetActivity.BudgetID ,BudgetActivity.LastUpdated,"
            fs_SQL &= "BudgetActivity.QBLinkID, BudgetActivity.PercentComplete,BudgetActivity.BAMemo,BudgetActivity.BACostRate,BudgetActivity.BATax1_Rate,"
            fs_SQL &= "BudgetActivity.BATax2_Rate, BudgetActivity.BATax3_Rate,BudgetActivity.Other1, BudgetActivity.Other2, BudgetActivity.Other3 "

            Dim QueryStr As String = ""
            Dim tProjID As String = ""

            ' tProjID is returned as a constant ProjectID column in both branches, and is empty
            ' when the parameter is missing or blank.
            If Not Request.QueryString("budProjectID") Is Nothing Then
                If Request.QueryString("budProjectID").ToString <> "" Then
                    tProjID = Request.QueryString("budProjectID").ToString.Replace("'", "''")
                End If
            End If

            ' Actual amounts are joined in only when ProjectToBudget=true and pType=NonMain;
            ' otherwise the same columns are filled with zeros.
            If Not Request.QueryString("ProjectToBudget") Is Nothing AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Not Request.QueryString("pType") Is Nothing AndAlso Request.QueryString("pType") = "NonMain" Then

                fs_SQL = fs_SQL & ",BActual.ChargeAmount,BActual.CostAmount,BActual.ActualHours, '" & tProjID & "' AS ProjectID "
                QueryStr = " FROM BudgetActivity  "
                fs_SQL &= QueryStr
                fs_SQL &= "LEFT JOIN ("

                ' BActual gives one row per BAID, with the summed cost, charge and hours of the
                ' matching time entries.
                fs_SQL &= "Select  BAID,SUM(BDF.CostAmount) AS CostAmount,SUM(BDF.ChargeAmount) AS ChargeAmount ,SUM(BDF.ActualHours) AS ActualHours "
                fs_SQL &= "FROM ("
                fs_SQL &= "Select BD.EmployeeID,BD.ActivityID,BD.EGID,AGID,BAID,"

                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    ' Cost is cost rate times aHours; charge is bill rate plus the three tax
                    ' percents times TEHours, e.g. 100 at 5%+3% over 2 hours gives 216, rounded to
                    ' No_Decimals.
                    fs_SQL += " Sum(ROUND(CAST(TE.TECostRate*TE.aHours AS DECIMAL(14,4))," & Session("No_Decimals") & ")) AS CostAmount, "
                    fs_SQL += " Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("No_Decimals") & ")) AS ChargeAmount "
                Else
                    ' The non-SQL provider rounds by formatting each product with numberFormat
                    ' before it is summed.
                    fs_SQL += " Sum(FORMAT(TE.TECostRate*TE.aHours,'" & numberFormat & "')) AS CostAmount, "
                    fs_SQL += " Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & numberFormat & "')) AS ChargeAmount "
                End If


                fs_SQL &= ",SUM(aHours) AS ActualHours "
                fs_SQL &= "FROM TimeEntry TE INNER JOIN "

                fs_SQL &= "(Select "
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    ' BD resolves each budget line to concrete IDs: the direct ID if set,
                    ' otherwise every member listed in the group detail tables, so a group line
                    ' matches its members' time entries and yields one row per member.
                    fs_SQL &= " CASE WHEN BA.EmployeeID='' OR BA.EmployeeID IS null THEN EGD.EmployeeID  ELSE BA.EmployeeID END AS EmployeeID,"
                    fs_SQL &= "CASE WHEN BA.ActivityID='' OR BA.ActivityID IS NUll THEN AGD.ActivityID ELSE BA.ActivityID END AS ActivityID,"
                Else
                    fs_SQL &= " IIF ( BA.EmployeeID='' OR ISNULL(BA.EmployeeID ) , EGD.EmployeeID  , BA.EmployeeID ) AS EmployeeID,"
                    fs_SQL &= "IIF ( BA.ActivityID='' OR ISNULL(BA.ActivityID) , AGD.ActivityID , BA.ActivityID ) AS ActivityID,"
                End If

                fs_SQL &= "EGD.EGID,AGD.AGID, BA.BAID "
                fs_SQL &= "FROM ((BudgetActivity BA  LEFT JOIN   EmployeeGroupDetail EGD ON BA.EGID=EGD.EGID ) "
                fs_SQL &= "LEFT JOIN ActivityGroupDetail AGD ON  AGD.AGID =BA.AGID) "
                ' A time entry counts only when both its employee and its activity match a
                ' resolved budget line.
                fs_SQL &= "WHERE BudgetID='" & ddBudgetId.SelectedValue.Replace("'", "''") & "') BD ON TE.EmployeeID=BD.EmployeeID  AND TE.ActivityID=BD.ActivityID "

                ' Only time entries of the project named by budProjectID are summed.
                fs_SQL &= " WHERE TE.ProjectID='" & Request.QueryString("budProjectID").ToString.Replace("'", "''") & "' "

                ' The inner grouping is by resolved employee and activity; the outer one collapses
                ' them to one row per BAID, so the LEFT JOIN does not repeat activity lines.
                fs_SQL &= "Group BY BD.EmployeeID,BD.ActivityID,BD.EGID,AGID,BAID) BDF  Group BY BAID "

                ' The LEFT JOIN keeps activities with no time entries; their actual columns come
                ' back null.
                fs_SQL &= ") BActual ON BudgetActivity.BAID=BActual.BAID "

            Else
                ' Constant zero columns give this branch the same shape as the joined one, so the
                ' grid binds the same way.
                fs_SQL = fs_SQL & ",0 AS ChargeAmount,0 AS CostAmount, 0 as ActualHours, '" & tProjID & "' AS ProjectID "
                QueryStr = "FROM BudgetActivity  "
                fs_SQL &= QueryStr
            End If

            ' Placed after the joins, this filters the outer BudgetActivity rows to the selected
            ' budget.
            fs_SQL = fs_SQL & " WHERE BudgetActivity.BudgetID = '" & ddBudgetId.SelectedValue.Replace("'", "''") & "'"

            '-- Increase response time and display only what is needed
            Session("ls_BudgServSql") = fs_SQL
            '-- Take the selected column from lookup option
            If Session("fs_BudgServOrderBy") <> "" Then
                ' The stored sort text is appended as it stands, so it must carry its own ORDER
                ' BY; it is used only when fp_ValidSortExpression accepts it.
                If (fp_ValidSortExpression(Session("fs_BudgServOrderBy").ToString, True)) Then
                    fs_SQL = fs_SQL & Session("fs_BudgServOrderBy")
                Else
                    'There is no valid sort column, hence default to LastUpdated 
                    fs_SQL = fs_SQL & " ORDER BY LastUpdated DESC"
                End If
            Else
                'No Sort column is specified hence default to LastUpdated 
                fs_SQL = fs_SQL & " ORDER BY LastUpdated DESC"
            End If
            ' Fetches page CurrentPageIndex with 10 rows, limited by MaximumRecords; this page's
            ' table is what fp_FillAmtGridColumn searches by BAID.
            f_Dt = gf_GetDataTable(Session("cnGlobal"), fs_SQL, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            '-- Save the table in a session
            Session("ServiceTb") = f_Dt
            ' Bind the Grid, and fill the data table
            gp_BindGrid(gridService, f_Dt)
            'get labour budget and amounts
            fp_calctotalLabourAmount()
            ' Must follow the binding, since it walks the grid's bound items.
            fp_FillAmtGridColumn("Services")
        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)
        End Try
    End Sub
    ''' <summary>
    ''' Sums hours × rate × (1 + tax percents / 100) over all of the budget's activities, not just
    ''' the visible page; e.g. 10 h at 80 with taxes 5% and 2% gives 856.
    ''' </summary>
    Private Sub fp_calctotalLabourAmount()
        Dim totalAmount As Double
        Dim totalTax As Double
        Dim totalTax2 As Double
        Dim totalTax3 As Double
        Dim totalBudEmpAmt As Double
        Dim totalBudEmpTax As Double
        Dim totalBudEmpHours As Double
        Dim totalBudEmpRate As Double
        Dim f_Reader As IDataReader

        f_Reader = Nothing
        totalTax = 0
        totalTax2 = 0
        totalTax3 = 0
        totalBudEmpTax = 0
        totalBudEmpHours = 0
        totalBudEmpRate = 0
        totalAmount = 0
        totalBudEmpAmt = 0

        Try
            fs_SQL = "Select BAHours,BARate,BATax1_Rate,BATax2_Rate,BATax3_Rate from BudgetActivity WHERE BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "'"
            f_Reader = gf_ExecuteReader(fs_SQL, Session("cnGlobal"))

            While f_Reader.Read
                ' A null hours, rate or tax value counts as zero.
                totalBudEmpHours = IIf(IsDBNull(f_Reader("BAHours")), 0, f_Reader("BAHours"))
                totalBudEmpRate = IIf(IsDBNull(f_Reader("BARate")), 0, f_Reader("BARate"))
                totalBudEmpTax = IIf(IsDBNull(f_Reader("BATax1_Rate")), 0, f_Reader("BATax1_Rate") & "")
                totalTax2 = IIf(IsDBNull(f_Reader("BATax2_Rate")), 0, f_Reader("BATax2_Rate") & "")
                totalTax3 = IIf(IsDBNull(f_Reader("BATax3_Rate")), 0, f_Reader("BATax3_Rate") & "")

                ' IsDBNull on a Double is always False, so each division runs; each row's rates
                ' replace the previous row's rather than adding to them.
                If Not IsDBNull(totalBudEmpTax) Then totalTax = totalBudEmpTax / 100
                If Not IsDBNull(totalTax2) Then totalTax2 = totalTax2 / 100
                If Not IsDBNull(totalTax3) Then totalTax3 = totalTax3 / 100
                totalBudEmpAmt = totalBudEmpHours * totalBudEmpRate * (1 + totalTax + totalTax2 + totalTax3)

                ' Only the taxed row amount accumulates across rows.
                totalAmount += totalBudEmpAmt
            End While
            gp_CloseReader(f_Reader)
            ' totalLab is the page field that fp_SelectBudgetDetails adds into the grand total.
            totalLab = totalAmount
            ' Formatted with gs_DecimalPlacesForAmounts, while the other amounts on the page use
            ' Session("No_Decimals").
            txtLabTotal.Text = FormatCurrency(totalAmount, gs_DecimalPlacesForAmounts)


        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(f_Reader)
        End Try
    End Sub


    ''' <summary>
    ''' Writes each visible row's taxed amount into its template text box and totals them; a caller
    ''' may pass its own table instead of the session one, and the ByRef table is never reassigned.
    ''' </summary>
    Private Sub fp_FillAmtGridColumn(ByVal gridtype As String, Optional ByRef budgetTableMainProject As DataTable = Nothing)
        Dim tax1perct As Double
        Dim tax2perct As Double
        Dim tax3perct As Double
        Dim rowfound() As DataRow
        Dim TimeExpDt As DataTable
        Dim tdblAmt As Double
        Dim taxTotal As Double
        Dim tCount As Integer
        Dim tCount2 As Integer


        Try
            TimeExpDt = New DataTable
            tax1perct = 0
            tax2perct = 0
            tax3perct = 0

            Select Case gridtype
                Case "Services"

                    If budgetTableMainProject IsNot Nothing Then
                        TimeExpDt = budgetTableMainProject
                    Else
                        TimeExpDt = Session("ServiceTb")
                    End If

                    ' Reset first so maintotalLab holds only the rows on the current grid page.
                    maintotalLab = 0

                    ' Cell 0 of each grid item must hold the BAID text, since it is the key used
                    ' to find the row's data.
                    For tCount = 0 To gridService.Items.Count - 1
                        ' A grid row with no matching table row (the blank rows that gp_BindGrid
                        ' pads the grid with) is skipped.
                        rowfound = TimeExpDt.Select("BAID='" & gridService.Items(tCount).Cells(0).Text & "'")
                        If rowfound.Length = 0 Then Continue For

                        ' A null tax rate counts as zero.
                        tax1perct = IIf(IsDBNull(rowfound(0).Item("BATax1_Rate")), 0, rowfound(0).Item("BATax1_Rate"))
                        tax2perct = IIf(IsDBNull(rowfound(0).Item("BATax2_Rate")), 0, rowfound(0).Item("BATax2_Rate"))
                        tax3perct = IIf(IsDBNull(rowfound(0).Item("BATax3_Rate")), 0, rowfound(0).Item("BATax3_Rate"))

                        tdblAmt = 0
                        ' e.g. rate 80 × 10 hours = 800; with a 5% tax1 the amount becomes 840.
                        tdblAmt = rowfound(0).Item("BARate") * rowfound(0).Item("BAHours")
                        tdblAmt += (tdblAmt * (tax1perct / 100)) + (tdblAmt * (tax2perct / 100)) + (tdblAmt * (tax3perct / 100))

                        maintotalLab = maintotalLab + tdblAmt
                        fp_SetTemplateCellValue("gridService", tCount, "txtAmt", tdblAmt)
                    Next


                ' Expense rows are matched by BEID in the same way, against Session("ExpenseTb")
                ' unless a table is passed in.
                Case "Expenses"
                    If budgetTableMainProject IsNot Nothing Then
                        TimeExpDt = budgetTableMainProject
                    Else
                        TimeExpDt = Session("ExpenseTb")
                    End If

                    maintotalExp = 0

                    For tCount2 = 0 To GridExpense.Items.Count - 1
                        rowfound = TimeExpDt.Select("BEID='" & GridExpense.Items(tCount2).Cells(0).Text & "'")
                        If rowfound.Length = 0 Then Continue For
                        taxTotal = 0
                        ' e.g. 4 units × 25 = 100; a 10% markup makes 110, and a 5% tax then makes
                        ' 115.5.
                        taxTotal = rowfound(0).Item("BEUnits") * rowfound(0).Item("BEAmt")


                        ' Markup is applied first, so the taxes are computed on the marked-up
                        ' amount.
                        If rowfound(0).Item("BEMarkup") <> 0 Then
                            taxTotal = taxTotal + (taxTotal * (rowfound(0).Item("BEMarkup") / 100))
                        End If

                        taxTotal = taxTotal + (taxTotal * (rowfound(0).Item("BETax1_Rate") / 100)) + _
                        (taxTotal * (rowfound(0).Item("BETax2_Rate") / 100) + _
                        taxTotal * (rowfound(0).Item("BETax3_Rate") / 100))

                        maintotalExp = maintotalExp + taxTotal
                        fp_SetTemplateCellValue("GridExpense", tCount2, "txtAmountExp", taxTotal)
                    Next

            End Select

        Catch ex As Exception
            Call gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the grid by name on the page, takes the item at index rowID and writes the value,
    ''' formatted as currency, into that item's named text box.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal gridname As String, ByVal rowID As Integer, ByVal controlName As String, ByVal value As Double)
        Dim temptextbox As TextBox

        ' The row's control is looked up in the grid's item; the generated names (row 0 is
        ' "ctl03" on .NET) are one lower on Mono, which names no child table.
        temptextbox = CType(Me.FindControl(gridname), DataGrid).Items(rowID).FindControl(controlName)

        ' If the grid item has no such control, the textbox is not found and the
        ' amount is silently not shown.
        If temptextbox IsNot Nothing Then
            ' Uses the session's decimal count, as the grand total does.
            temptextbox.Text = FormatCurrency(value, Session("No_Decimals"))
        End If


    End Sub

#End Region

End Class
