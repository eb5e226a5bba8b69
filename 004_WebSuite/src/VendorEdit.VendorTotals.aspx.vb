' Fills the vendor summary panel for the ID typed in txtEmpID, using three queries run one after
' another. The first sums TEHours*TECostRate per TimeExpense row, split by whether VendorBillID is
' set and whether DataTbl is 'TE' or 'EL'. It also gets a distinct project count, and the page
' shows totals and per-project averages from these. The second query splits Amount and cost by
' TEBillStatus 'P' versus anything else, which gives the billed and unbilled figures and the
' profit. The third counts purchase orders. JET gets IIF syntax and #-delimited dates, while other
' providers get CASE syntax. Any selection in the shortcut combo other than "ALL DATES" adds an
' inclusive TEDate range to the first two queries only.
Partial Public Class Vendor_VendorEdit
  Inherits BasePage

  Private Sub fp_RefreshVendorTotals()
    Dim bAddDate As Boolean
    Dim sSQL As String
    Dim l_rs As IDataReader = Nothing
    Dim dblTemp As Double
    Dim lDirectCostAmt As Double
    Dim lDirectCostHours As Double
    Dim dblOvertimeAmt As Double
    Dim dblStandardAmt As Double

    Dim N_VBTime_Amount_average As Double
    Dim N_VBExp_Amount_average As Double
    Dim N_OtherTime_Amount_average As Double
    Dim N_OtherExp_Amount_average As Double

    Dim dTotalPOVal As Double
    Dim d_StartDate As Date
    Dim d_EndDate As Date

    Try

      dblTemp = 0
      lDirectCostAmt = 0
      dblOvertimeAmt = 0
      dblStandardAmt = 0
      lDirectCostHours = 0
      N_VBTime_Amount_average = 0
      N_VBExp_Amount_average = 0
      N_OtherTime_Amount_average = 0
      N_OtherExp_Amount_average = 0

      ' The comparison ignores case. CDate throws on unparsable start or end text, and the outer
      ' handler catches it, so no figures on the page are updated.
      If cmbDateShortCuts.Text.ToUpper <> "ALL DATES" Then

        d_StartDate = CDate(txtStartDate.Text)
        d_EndDate = CDate(txtEndDate.Text)
        bAddDate = True
      End If

      'Total Vendor Projects
      sSQL = "SELECT "

      ' The JET select has no NUMBEROFPROJECTS column, so reading it from a JET result would fail;
      ' the count is fetched separately further down.
      If Session("gs_DataProvider").ToUpper = "JET" Then

        sSQL = sSQL & "SUM(IIF(NOT ISNULL (VendorBillID) AND DataTbl='TE',TEHours*TECostRate,0)) AS [VENDORBILLTIME],"
        sSQL = sSQL & "SUM(IIF(NOT ISNULL (VendorBillID)AND DataTbl='EL',TEHours*TECostRate,0)) AS [VENDORBILLEXPENSES],"
        sSQL = sSQL & "SUM(IIF(ISNULL (VendorBillID) AND DataTbl='TE',TEHours*TECostRate,0)) AS [VENDOROTHERTIME],"
        sSQL = sSQL & "SUM(IIF(ISNULL (VendorBillID) AND DataTbl='EL',TEHours*TECostRate,0)) AS [VENDOROTHEREXPENSES] "

        sSQL = sSQL & "FROM TimeExpense "
        sSQL = sSQL & "WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "' "
      Else
        sSQL = sSQL & "COUNT(DISTINCT ProjectID) AS [NUMBEROFPROJECTS],"
        sSQL = sSQL & "SUM(CASE WHEN VendorBillID IS NOT NULL AND DataTbl='TE' THEN TEHours*TECostRate ELSE 0 END) AS [VENDORBILLTIME],"
        sSQL = sSQL & "SUM(CASE WHEN VendorBillID IS NOT NULL AND DataTbl='EL'THEN TEHours*TECostRate ELSE 0 END) AS [VENDORBILLEXPENSES],"
        sSQL = sSQL & "SUM(CASE WHEN VendorBillID IS NULL  AND DataTbl='TE'THEN TEHours*TECostRate ELSE 0 END) AS [VENDOROTHERTIME],"
        sSQL = sSQL & "SUM(CASE WHEN VendorBillID IS NULL AND DataTbl='EL'THEN TEHours*TECostRate ELSE 0 END) AS [VENDOROTHEREXPENSES] "

        sSQL = sSQL & "FROM TimeExpense "
        sSQL = sSQL & "WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "' "

      End If


      ' Any provider other than "SQL", JET included, gets #-delimited dates here. Both bounds use
      ' >= and <=, so the start and end days are included.
      If bAddDate Then

        If Session("gs_DataProvider").ToUpper = "SQL" Then
          sSQL = sSQL & "AND TimeExpense.TEDate >= '" & MakeUSDATE(CDate(txtStartDate.Text), False) & "' AND TimeExpense.TEDate <='" & MakeUSDATE(CDate(txtEndDate.Text), False) & "'"
        Else
          sSQL = sSQL & "AND TimeExpense.TEDate >= #" & MakeUSDATE(CDate(txtStartDate.Text), False) & "# AND TimeExpense.TEDate <=#" & MakeUSDATE(CDate(txtEndDate.Text), False) & "#"
        End If

      End If
      Try
        l_rs = gf_ExecuteReader(sSQL, Session("cnGlobal"))

        ' The aggregate query returns one row. With no matching rows, SUM gives NULL, so each
        ' column is checked for DBNull and keeps its zero default.
        If l_rs.Read Then

          If Session("gs_DataProvider").ToUpper <> "JET" Then
            If l_rs("NUMBEROFPROJECTS") IsNot System.DBNull.Value Then
              dblTemp = l_rs("NUMBEROFPROJECTS")
            End If
          Else
            ' Access SQL has no COUNT(DISTINCT), so the project count comes from a DISTINCT
            ' subquery. This count uses the same date condition as the totals.
            dblTemp = gf_ExecuteQueryScalar("SELECT  COUNT(*) FROM  (SELECT DISTINCT(ProjectID) FROM TimeExpense WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "'" & _
              If(bAddDate, " AND TEDate >= #" & MakeUSDATE(d_StartDate, False) & "# AND TEDate <=#" & MakeUSDATE(d_EndDate, False) & "#", "") & ")", Session("cnGlobal"))
          End If

          ' VENDORBILLTIME goes into lDirectCostAmt, VENDORBILLEXPENSES into dblOvertimeAmt,
          ' VENDOROTHERTIME into dblStandardAmt and VENDOROTHEREXPENSES into lDirectCostHours. The
          ' labels below follow this mapping.
          If l_rs("VENDORBILLTIME") IsNot System.DBNull.Value Then
            lDirectCostAmt = l_rs("VENDORBILLTIME")
          End If
          If l_rs("VENDORBILLEXPENSES") IsNot System.DBNull.Value Then
            dblOvertimeAmt = l_rs("VENDORBILLEXPENSES")
          End If

          If l_rs("VENDOROTHERTIME") IsNot System.DBNull.Value Then
            dblStandardAmt = l_rs("VENDOROTHERTIME")
          End If
          If l_rs("VENDOROTHEREXPENSES") IsNot System.DBNull.Value Then
            lDirectCostHours = l_rs("VENDOROTHEREXPENSES")
          End If
        End If
        gp_CloseReader(l_rs)
      Catch ex As Exception
        ' A failed query is reported, but execution goes on, so the labels below show whatever
        ' values were read, or zeros.
        gp_ExceptionHandler(ex, False, "")
      Finally
        gp_CloseReader(l_rs)
      End Try

      txtTotalVendorProjects.Text = dblTemp
      lblVBTime_Total.Text = FormatCurrency(CDec(lDirectCostAmt), gs_DecimalPlacesForAmounts)
      lblVBExp_Total.Text = FormatCurrency(CDec(dblOvertimeAmt), gs_DecimalPlacesForAmounts)
      lblOtherTime_Total.Text = FormatCurrency(CDec(dblStandardAmt), gs_DecimalPlacesForAmounts)
      lblOtherExp_Total.Text = FormatCurrency(CDec(lDirectCostHours), gs_DecimalPlacesForAmounts)

      ' Each average is its total divided by the project count. For example, vendor-bill time of
      ' 1,500 over 3 projects gives 500. With a count of 0, the averages stay 0 and there is no
      ' division.
      If dblTemp <> 0 Then
        N_VBTime_Amount_average = lDirectCostAmt / dblTemp
        N_VBExp_Amount_average = dblOvertimeAmt / dblTemp
        N_OtherTime_Amount_average = dblStandardAmt / dblTemp
        N_OtherExp_Amount_average = lDirectCostHours / dblTemp
      End If

      ' Averages are always shown with 2 decimals, while totals use gs_DecimalPlacesForAmounts.
      lblVBTime_Avg.Text = FormatCurrency(N_VBTime_Amount_average, 2)
      lblVBExp_Avg.Text = FormatCurrency(N_VBExp_Amount_average, 2)
      lblOtherTime_Avg.Text = FormatCurrency(N_OtherTime_Amount_average, 2)
      lblOtherExp_Avg.Text = FormatCurrency(N_OtherExp_Amount_average, 2)

      lblGrandTotal1.Text = FormatCurrency(CDec(lDirectCostAmt) + CDec(dblOvertimeAmt) + CDec(dblStandardAmt) + CDec(lDirectCostHours), gs_DecimalPlacesForAmounts)
      ' The sum of the four averages equals the grand total divided by the project count. Each
      ' part is rounded separately only when the label is formatted.
      lblGrandTotal2.Text = FormatCurrency(CDec(N_VBTime_Amount_average) + CDec(N_VBExp_Amount_average) + CDec(N_OtherTime_Amount_average) + CDec(N_OtherExp_Amount_average), 2)

      Dim dblUnBilledAmt As Double = 0
      Dim dblUnBilledCost As Double = 0
      Dim dblBilledAmt As Double = 0
      Dim dblBilledCost As Double = 0
      ' Rows with TEBillStatus 'P' count as billed. A NULL or any other status counts as unbilled.
      ' Amount gives the billed or unbilled value, and TEHours*TECostRate gives the cost.
      sSQL = "SELECT "
      If Session("gs_DataProvider").ToUpper = "JET" Then
        sSQL = sSQL & "SUM(IIF(TEBillStatus IS NULL OR TEBillStatus <> 'P',Amount,0)) AS UNBILLEDAMT,SUM(IIF(TEBillStatus IS NULL OR TEBillStatus <> 'P',TEHours*TECostRate,0)) AS UNBILLEDCOST, "
        sSQL = sSQL & "SUM(IIF(TEBillStatus = 'P',Amount,0)) AS BILLEDAMT,SUM(IIF(TEBillStatus = 'P',TEHours*TECostRate,0)) AS BILLEDCOST "
      Else
        sSQL = sSQL & "SUM(CASE WHEN TEBillStatus IS NULL OR TEBillStatus <> 'P' THEN Amount ELSE 0 END) AS UNBILLEDAMT,SUM(CASE WHEN TEBillStatus IS NULL OR TEBillStatus <> 'P' THEN TEHours*TECostRate ELSE 0 END) AS UNBILLEDCOST, "
        sSQL = sSQL & "SUM(CASE WHEN TEBillStatus = 'P' THEN Amount ELSE 0 END) AS BILLEDAMT,SUM(CASE WHEN TEBillStatus = 'P' THEN TEHours*TECostRate ELSE 0 END) AS BILLEDCOST "
      End If

      ' The LEFT JOIN keeps TimeExpense rows that have no matching TransactionTable row.
      sSQL = sSQL & "FROM TimeExpense LEFT JOIN TransactionTable ON TransactionTable.TransactionID=TimeExpense.TransactionID WHERE TimeExpense.EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "' "

      If bAddDate Then
        If Session("gs_DataProvider").ToUpper = "SQL" Then
          sSQL = sSQL & "AND TimeExpense.TEDate >= '" & MakeUSDATE(CDate(txtStartDate.Text), False) & "' AND TimeExpense.TEDate <='" & MakeUSDATE(CDate(txtEndDate.Text), False) & "'"
        Else
          sSQL = sSQL & "AND TimeExpense.TEDate >= #" & MakeUSDATE(CDate(txtStartDate.Text), False) & "# AND TimeExpense.TEDate <=#" & MakeUSDATE(CDate(txtEndDate.Text), False) & "#"
        End If
      End If

      Try
        l_rs = gf_ExecuteReader(sSQL, Session("cnGlobal"))

        ' As with the first query, NULL sums from an empty match leave the zero defaults in place.
        If l_rs.Read Then

          If l_rs("UNBILLEDAMT") IsNot System.DBNull.Value Then
            dblUnBilledAmt = l_rs("UNBILLEDAMT")
          End If
          If l_rs("UNBILLEDCOST") IsNot System.DBNull.Value Then
            dblUnBilledCost = l_rs("UNBILLEDCOST")
          End If

          If l_rs("BILLEDAMT") IsNot System.DBNull.Value Then
            dblBilledAmt = l_rs("BILLEDAMT")
          End If
          If l_rs("BILLEDCOST") IsNot System.DBNull.Value Then
            dblBilledCost = l_rs("BILLEDCOST")
          End If
        End If
        gp_CloseReader(l_rs)
      Catch ex As Exception
        gp_ExceptionHandler(ex, False, "")
      Finally
        gp_CloseReader(l_rs)
      End Try


      lblUnBilledAmt.Text = FormatCurrency(CDec(dblUnBilledAmt), gs_DecimalPlacesForAmounts)
      lblUnBilledAmt_Cost.Text = FormatCurrency(CDec(dblUnBilledCost), gs_DecimalPlacesForAmounts)
      lblBilledAmt.Text = FormatCurrency(CDec(dblBilledAmt), gs_DecimalPlacesForAmounts)
      lblBilledCost.Text = FormatCurrency(CDec(dblBilledCost), gs_DecimalPlacesForAmounts)

      ' Profit uses only billed rows: billed Amount minus billed cost.
      lblProfit.Text = FormatCurrency(CDec(dblBilledAmt - dblBilledCost), gs_DecimalPlacesForAmounts)
      If dblBilledCost <> 0 Then
        ' The percentage is computed from the formatted profit text read back with CDec, so it
        ' uses the rounded profit. For example, billed 1,200 and cost 1,000 give profit 200, which
        ' shows as 20.00 %.
        lblProfit_Percent.Text = FormatNumber(CDec(lblProfit.Text) / (dblBilledCost) * 100, 2) & " %"
      Else
        ' No billed cost means there is nothing to divide by, so the percentage shows "NA".
        lblProfit_Percent.Text = "NA"

      End If
      'purchase orders
      sSQL = "SELECT COUNT(*) FROM PurchaseOrder WHERE VendorID='" & txtEmpID.Text.Trim.Replace("'", "''") & "'"
      ' The count matches VendorID against the same txtEmpID value and is never limited by the
      ' date range. The scalar is requested as "Double" and converted with CDbl.
      dTotalPOVal = CDbl(gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"), "Double"))
      lblTotalPO.Text = dTotalPOVal

    Catch ex As Exception
      ' An exception outside the inner blocks, such as a bad date, stops every later step. Labels
      ' already set keep their new values, and the rest keep their previous text.
      gp_ExceptionHandler(ex, False, "")
    End Try
  End Sub

End Class
