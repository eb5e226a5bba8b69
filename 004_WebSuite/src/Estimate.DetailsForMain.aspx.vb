Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Drawing.Color
Imports System.Web.UI.WebControls

Partial Public Class Estimate
    Inherits BasePage

#Region "Setup data grid from backend"
    ' Get estimate details for the Services/Expense data grid for the selected main project
    Friend Sub fp_GetEstimateDetailsForMain(ByVal fsProjectID As String)
        Dim lsSQL As String
        Dim lsSelect As String
        Dim lsFrom As String

        Try
            lsFrom = ""
            Dim lsCustName As String

            lsCustName = mdlGProc.gf_GetSubLevelsOfProject(fsProjectID)

            Dim lsNumFormat As String
            lsNumFormat = HttpContext.Current.Session("NumberFormat")
            lsNumFormat = lsNumFormat.Replace(",", ".")
            If lsCustName <> "" Then
                'Start:Code modified on 21-03-2011 for sql and MS access
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' The SQL and Access branches build the same columns in each dialect. The
                    ' provider is read from the session value gs_DataProvider, compared in upper
                    ' case, and any value other than "SQL" takes the Access branch.
                    lsSelect = "SELECT "

                    ' Null memos and IDs become empty strings before MAX. A group whose memos are
                    ' all null therefore yields '' rather than null.
                    lsSelect = lsSelect & "MAX(Convert(varchar(max), ISNULL(BA.BAMemo,''))) AS BAMemo,"
                    lsSelect = lsSelect & "MAX(Convert(varchar(max), ISNULL(BA.BAID,''))) AS BAID,"
                    ' A null or empty ActivityID falls to the ELSE branch. Group-level budget
                    ' lines therefore show their AGID in the Activity column.
                    lsSelect = lsSelect & "CASE WHEN(BA.ActivityID <> '') THEN BA.ActivityID ELSE BA.AGID END AS Activity, "
                Else
                    lsSelect = "SELECT  "

                    lsSelect = lsSelect & "MAX(CSTR(IIF(ISNULL(BA.BAMemo),'',BA.BAMemo))) AS BAMemo,"
                    lsSelect = lsSelect & "MAX(Cstr(IIF(ISNULL(BA.BAID),'',BA.BAID))) AS BAID,"
                    lsSelect = lsSelect & "IIf(BA.ActivityID <> '', BA.ActivityID, BA.AGID) AS Activity, "
                End If
                'End:Code modified on 21-03-2011 for sql and MS access
                lsSelect = lsSelect & " ActivityID, "
                ' Budget lines that share activity, group, rate and tax rates collapse into one
                ' grid row. Hours are summed, and most other columns take the group's MAX.
                lsSelect = lsSelect & "MAX(BA.EmployeeID) AS EmployeeID, MAX(BA.EGID) AS EGID,"
                lsSelect = lsSelect & " MAX(BA.AGID) AS AGID, MAX(BA.BADescription) AS BADescription, "
                lsSelect = lsSelect & "SUM(BA.BAHours) AS BAHours, BA.BARate AS BARate, MAX(BA.BudgetID) AS BudgetID ,MAX( BA.LastUpdated) AS LastUpdated,"
                lsSelect = lsSelect & "MAX(BA.QBLinkID) AS QBLinkID, MAX(BA.PercentComplete) AS PercentComplete,"
                lsSelect = lsSelect & "MAX(BA.Other1) AS Other1, MAX(BA.Other2) AS Other2, MAX(BA.Other3) AS Other3 "
                ' These three come from the BudgetCharge join below, so they hold recorded
                ' actuals, not budget figures. Lines with no entries get null from the LEFT JOIN.
                lsSelect = lsSelect & ",MAX(BA.ChargeAmount) AS ChargeAmount ,MAX(BA.CostAmount)  AS CostAmount,MAX(BA.THours) AS ActualHours "
                lsFrom = lsFrom & " FROM (SELECT *  FROM (SELECT *  FROM BudgetActivity  BTemp INNER JOIN "

                ' Each budget line is paired with every project whose EstimateID equals its
                ' BudgetID and that passes the lsCustName condition. This gives BAC a ProjectID to
                ' match actuals on.
                lsSQL = lsSelect & lsFrom & " (SELECT ProjectID,EstimateID AS BID From Project WHERE 1=1 AND " & lsCustName & ") P ON P.BID=BTemp.BudgetID) BAC "
                lsSQL = lsSQL & "LEFT JOIN ("
                ' Actuals are collapsed to one row per budget line. PID is the MAX ProjectID of
                ' the grouped entries and must equal BAC.ProjectID for the join to hit.
                lsSQL = lsSQL & "Select  BAID AS BudgetDetailID,SUM(BDF.CostAmount) AS CostAmount,SUM(BDF.ChargeAmount) AS ChargeAmount,SUM(BDF.THours) AS THours,MAX(ProjectID) AS PID  "
                lsSQL = lsSQL & "FROM ("
                lsSQL = lsSQL & "Select BD.ActivityID,AGID,BAID,"

                ' Code modified for round off
                If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                    ' Each entry is rounded to the session's No_Decimals before summing. Charge is
                    ' the bill rate plus taxes 1 to 3 as percentages, times TEHours. Example: rate
                    ' 100 with taxes 5, 0 and 0 gives 105, and 2 hours gives 210. Cost uses aHours
                    ' instead of TEHours.
                    lsSQL += " Sum(ROUND(CAST(TE.TECostRate*TE.aHours AS DECIMAL(14,4))," & Session("No_Decimals") & ")) AS CostAmount, "
                    lsSQL += " Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4))," & Session("No_Decimals") & ")) AS ChargeAmount "
                Else
                    ' In Access, FORMAT does the rounding. The session NumberFormat, with its
                    ' commas replaced by dots, is the pattern, and a missing NumberFormat has
                    ' already failed at its Replace call.
                    lsSQL &= " Sum(FORMAT(TECostRate*aHours,'" & lsNumFormat & "')) AS CostAmount, "
                    lsSQL &= " Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & lsNumFormat & "')) AS ChargeAmount "
                End If
                lsSQL &= ",SUM(aHours) AS THours, "
                lsSQL &= "MAX(TE.ProjectID) AS ProjectID FROM "

                ' Time entries are limited to the same project set and carry their project's
                ' EstimateID as BudgetID.
                lsSQL &= " (TimeEntry TE INNER JOIN (SELECT ProjectID As ProjID ,EstimateID AS BudgetID FROM Project WHERE 1=1 AND " & lsCustName & ") P "
                lsSQL &= " ON P.ProjID=TE.ProjectID) "
                lsSQL &= " INNER JOIN "
                lsSQL &= "(Select BA.BudgetID,"
                'Start:Code modified on 21-03-2011 for sql and MS access
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' An empty or null ActivityID on a budget line is replaced by each ActivityID
                    ' in its activity group, one row per group detail. A group line then matches
                    ' entries for any activity in that group.
                    lsSQL &= "CASE WHEN BA.ActivityID='' OR BA.ActivityID IS NUll THEN AGD.ActivityID ELSE BA.ActivityID END AS ActivityID,"
                Else
                    lsSQL &= "IIF ( BA.ActivityID='' OR ISNULL(BA.ActivityID) , AGD.ActivityID , BA.ActivityID ) AS ActivityID,"
                End If
                'End:Code modified on 21-03-2011 for sql and MS access
                lsSQL &= "AGD.AGID, BA.BAID "
                lsSQL &= "FROM (BudgetActivity BA   "
                lsSQL &= "LEFT JOIN ActivityGroupDetail AGD ON  AGD.AGID =BA.AGID) "

                ' Entries match on activity and on the estimate of their own project. Time logged
                ' on a project under a different estimate does not count.
                lsSQL &= ") BD ON  TE.ActivityID=BD.ActivityID "
                lsSQL &= " AND P.BudgetID=BD.BudgetID "
                lsSQL &= " WHERE 1=1 AND " & lsCustName
                ' Activities are grouped first, then summed per BAID. A group line's actuals
                ' therefore total all its member activities.
                lsSQL &= " Group BY BD.ActivityID,AGID,BAID) BDF  Group BY BAID ) BudgetCharge "
                lsSQL &= "ON BudgetCharge.BudgetDetailID=BAC.BAID AND BudgetCharge.PID=BAC.ProjectID "
                If lsFrom = "" Then
                    lsSQL &= ",0 AS ChargeAmount,0 AS CostAmount, 0 AS ActualHours "
                    lsSQL &= "FROM  (SELECT *  FROM BudgetActivity   BTemp INNER JOIN "
                    lsSQL &= " (SELECT ProjectID, EstimateID AS BID From Project WHERE 1=1 AND " & lsCustName & ") P ON P.BID=BTemp.BudgetID "
                End If
                lsSQL = lsSQL & ") BA  "
                ' These grouping keys define the grid rows. Adding a column to the select list
                ' without MAX or SUM requires adding it here too.
                lsSQL = lsSQL & " GROUP BY ActivityID,AGID,BA.BARate ,BATax1_Rate,BATax2_Rate,BATax3_Rate"

                'Bind the data to the grid
                gridService.DataSource = Nothing
                ' Rows are paged ten per page at the grid's current page index, and the session's
                ' MaximumRecords value is passed along as a cap.
                gridService.DataSource = gf_GetDataTable(Session("cnGlobal"), lsSQL, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
                gridService.DataBind()
                ' The data source just bound is passed with the "Services" label. The labour total
                ' written at the end of this method reads maintotalLab after both grids are
                ' filled.
                fp_FillAmtGridColumn("Services", gridService.DataSource)

                'Now get the Expense Data
                'Start:Code modified on 21-03-2011 for sql and MS access
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    lsSelect = "SELECT  "

                    lsSelect = lsSelect & "MAX(Convert(varchar(max), ISNULL(BE.BEMemo,''))) AS BEMemo,"
                    lsSelect = lsSelect & "MAX(Convert(varchar(max), ISNULL(BE.BEID,''))) AS BEID,"
                    lsSelect = lsSelect & "CASE WHEN(BE.ExpID <> '') THEN BE.ExpID ELSE BE.XGID END AS Expense, "
                Else
                    lsSelect = "SELECT "

                    lsSelect = lsSelect & "MAX(CSTR(IIF(ISNULL(BE.BEMemo),'',BE.BEMemo))) AS BEMemo,"
                    lsSelect = lsSelect & "MAX(Cstr(IIF(ISNULL(BE.BEID),'',BE.BEID))) AS BEID,"
                    lsSelect = lsSelect & "IIF ((BE.ExpID <> '') , BE.ExpID , BE.XGID ) AS Expense, "
                End If
                'End:Code modified on 21-03-2011 for sql and MS access
                lsSelect = lsSelect & "MAX(BE.EmployeeID) AS EmployeeID, MAX(BE.EGID) AS EGID, BE.ExpID, MAX(BE.XGID) AS XGID, MAX(BE.BEDescription) AS BEDescription, "
                ' Expense rows aggregate differently from services: amount and percent complete
                ' are averaged, units summed, and markup and taxes are part of the grouping.
                lsSelect = lsSelect & "SUM(BE.BEUnits) AS BEUnits, AVG(BE.BEAmt) AS BEAmt, BE.BEMarkup, BE.BETax1_Rate, BE.BETax2_Rate, "
                lsSelect = lsSelect & "BE.BETax3_Rate, MAX(BE.BudgetID) AS BudgetID,  MAX(BE.LastUpdated) AS LastUpdated, MAX(BE.QBLinkID) AS QBLinkID, "
                lsSelect = lsSelect & "AVG(BE.PercentComplete) AS PercentComplete,"
                lsSelect = lsSelect & " MAX(BE.Other1) AS Other1, MAX(BE.Other2) AS Other2, MAX(BE.Other3) AS Other3 "
                ' lsFrom still holds the services FROM clause and must be reset here, or the
                ' expense query would begin with the wrong tables.
                lsFrom = ""
                lsSelect = lsSelect & ",MAX(BE.ChargeAmount) AS ELChargeAmount ,MAX(BE.CostAmount)  AS ELCostAmount,MAX(BE.ELUnits) AS ActualUnits"
                lsFrom = lsFrom & " FROM (SELECT *  FROM (SELECT * FROM BudgetExpense  BTemp INNER JOIN "

                lsSQL = lsSelect & lsFrom & " (SELECT ProjectID,EstimateID AS BID From Project WHERE 1=1 AND " & lsCustName & ") P ON P.BID=BTemp.BudgetID) BAC "
                lsSQL = lsSQL & "LEFT JOIN ("
                lsSQL = lsSQL & "Select  BEID AS BudgetDetailID,SUM(BDF.CostAmount) AS CostAmount,SUM(BDF.ChargeAmount) AS ChargeAmount,SUM(BDF.ELUnits) AS ELUnits,MAX(ProjectID) AS PID  "
                lsSQL = lsSQL & "FROM ("
                ' Expense actuals are not rounded per row. Cost is ELCost times ELUnits and charge
                ' is the stored ElChgAmt.
                lsSQL = lsSQL & "Select BD.ExpID,XGID,BEID,SUM(EL.ELCost*EL.ELunits) as CostAmount,"
                lsSQL = lsSQL & "Sum(EL.ElChgAmt) AS ChargeAmount, SUM(EL.ELUnits) as ELUnits  ,MAX(EL.ProjectID) AS ProjectID  FROM"
                lsSQL = lsSQL & "  (ExpenseLog EL  INNER JOIN (SELECT ProjectID As ProjID ,EstimateID as BudgetID FROM Project WHERE 1=1 AND " & lsCustName & ") Prj "
                lsSQL = lsSQL & " ON Prj.ProjID=EL.ProjectID) "
                lsSQL = lsSQL & " INNER JOIN "
                lsSQL = lsSQL & "(Select BE.BudgetID,"
                'Start:Code modified on 21-03-2011 for sql and MS access
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' As with activities, an expense line with no ExpID expands to every ExpID in
                    ' its expense group.
                    lsSQL = lsSQL & "CASE WHEN BE.ExpID='' OR BE.ExpID IS NUll THEN XGD.ExpID ELSE BE.ExpID END AS ExpID,"
                Else
                    lsSQL = lsSQL & "IIF ( BE.ExpID='' OR ISNULL(BE.ExpID) , XGD.ExpID , BE.ExpID ) AS ExpID,"
                End If
                'End:Code modified on 21-03-2011 for sql and MS access
                lsSQL = lsSQL & "XGD.XGID, BE.BEID "
                lsSQL = lsSQL & "FROM (BudgetExpense BE "
                lsSQL = lsSQL & "LEFT JOIN ExpenseGroupDetail XGD ON  XGD.XGID =BE.XGID) "
                ' Log entries match on expense ID and on the estimate of the entry's own project.
                lsSQL = lsSQL & ") BD ON EL.ExpID=BD.ExpID "
                lsSQL = lsSQL & " AND Prj.BudgetID=BD.BudgetID"
                lsSQL = lsSQL & " WHERE 1=1 AND " & lsCustName
                lsSQL = lsSQL & " Group BY BD.ExpID,XGID,BEID) BDF  Group BY BEID ) BudgetCharge "
                lsSQL = lsSQL & "ON BudgetCharge.BudgetDetailID=BAC.BEID  AND BudgetCharge.PID=BAC.ProjectID "
                If lsFrom = "" Then
                    lsSQL = lsSQL & ",0 AS ELChargeAmount,0 AS ELCostAmount,0 AS ActualUnits"
                    lsSQL = lsSQL & "FROM (SELECT *  FROM BudgetExpense   BTemp INNER JOIN "
                    lsSQL = lsSQL & " (SELECT ProjectID,EstimateID AS BID From Project WHERE 1=1 AND " & lsCustName & ") P ON P.BID=BTemp.BudgetID "
                End If

                lsSQL = lsSQL & " ) BE "
                ' Expense grid rows are keyed by expense, group, markup and the three tax rates.
                lsSQL = lsSQL & " GROUP BY ExpID,XGID ,BE.BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate"
                'Bind the data to the grid
                GridExpense.DataSource = Nothing
                GridExpense.DataSource = gf_GetDataTable(Session("cnGlobal"), lsSQL, GridExpense.CurrentPageIndex, 10, Session("MaximumRecords"), False)
                GridExpense.DataBind()
                fp_FillAmtGridColumn("Expenses", GridExpense.DataSource)
                ' The totals are formatted with gs_DecimalPlacesForAmounts, after both fill calls
                ' have run.
                txtLabTotal.Text = FormatCurrency(maintotalLab, gs_DecimalPlacesForAmounts)
                txtExpTotal.Text = FormatCurrency(maintotalExp, gs_DecimalPlacesForAmounts)
                ' An empty misc amount counts as zero and is shown as a formatted zero. Otherwise
                ' it is added to the grand total. Example: labour 1000, expenses 250 and misc 50
                ' give 1300. Text that CDbl cannot parse throws, and the labour and expense totals
                ' stay set.
                If String.IsNullOrEmpty(txtMiscAmt.Text) Then
                    txtTotal.Text = Format((maintotalLab + maintotalExp), "currency")
                    txtMiscAmt.Text = Format("0", "currency")
                Else
                    txtTotal.Text = Format((maintotalLab + CDbl(txtMiscAmt.Text) + maintotalExp), "currency")
                    txtMiscAmt.Text = Format(txtMiscAmt.Text, "currency")
                End If
            End If
            Exit Sub
        Catch ex As Exception
            ' Any failure, including a missing session value, is passed to gp_ExceptionHandler. A
            ' grid bound before the failure keeps its new rows.
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub
#End Region

#Region "Handling events"
    Private Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        ' A missing AllowSubmit_Estimate session value converts to False in this comparison, so it
        ' also blocks submission.
        If Session("AllowSubmit_Estimate") = False Then
            Alert.Show("You do not have permission to submit the estimate for approval.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        Dim lsQueryString As String
        Dim lsSubmittingStatus As String
        ' The flag is stored before the redirect, so it is already in session when the submit form
        ' loads.
        Session("FROM_ESTIMATE") = True
        ' The estimate ID and the trimmed created-by text are URL-encoded because both go straight
        ' into the query string.
        lsQueryString = "..\TimeExpense\SubmitForm.aspx?estimateID=" & HttpUtility.UrlEncode(ddEstimateId.SelectedValue.ToString) & "&employeeID=" & HttpUtility.UrlEncode(txtcreatedby.Text.Trim)
        lsSubmittingStatus = ""
        ' Approval status, submitter and approver are added only when ViewState holds them, each
        ' encoded and appended in this order.
        If ViewState("estApprovalStatus") IsNot Nothing Then
            lsSubmittingStatus = "&approvalstatus=" + HttpUtility.UrlEncode(CStr(ViewState("estApprovalStatus")))
        End If
        If ViewState("estSubmittedBy") IsNot Nothing Then
            lsSubmittingStatus += "&submittedby=" + HttpUtility.UrlEncode(CStr(ViewState("estSubmittedBy")))
        End If
        If ViewState("estApprovedBy") IsNot Nothing Then
            lsSubmittingStatus += "&approvedBy=" + HttpUtility.UrlEncode(CStr(ViewState("estApprovedBy")))
        End If
        lsQueryString += lsSubmittingStatus
        ' Response.Redirect with only a URL ends the current response, so nothing after it runs.
        Response.Redirect(lsQueryString)
    End Sub

    Private Sub ddAGID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddAGID.SelectedIndexChanged
        Dim lsSQL As String
        Dim lrdActMst As IDataReader
        ' The edit panel is shown before the selection is checked, so an empty choice still
        ' switches the view.
        HideControls("Hide Grid")
        lsSQL = ""
        If ddAGID.SelectedValue <> "" Then
            txtact.Text = ""
            ' Doubling single quotes keeps a group ID containing an apostrophe inside the SQL
            ' string literal.
            lsSQL = "SELECT * FROM ActivityGroup WHERE AGID = '" & ddAGID.SelectedValue.Replace("'", "''") & "'"
            Try
                lrdActMst = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
                ' If several rows match, the description of the last one read remains. Appending
                ' "" turns a DBNull into an empty string.
                While lrdActMst.Read()
                    txtDesc.Text = lrdActMst.Item("AGDesc") & ""
                End While
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                ' The reader stays Nothing when gf_ExecuteReader throws, so the check avoids
                ' closing a reader that never opened.
                If lrdActMst IsNot Nothing Then gp_CloseReader(lrdActMst)
            End Try
        End If
    End Sub

    Private Sub ddXGID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddXGID.SelectedIndexChanged
        Dim lsSQL As String
        Dim lrdActMst As IDataReader
        HideControls("Hide Grid")
        lsSQL = ""
        If ddXGID.SelectedValue <> "" Then
            txtExp.Text = ""
            ' This is the same flow as the activity group handler, using the ExpenseGroup table
            ' and its XGName column for the description.
            lsSQL = "SELECT * FROM ExpenseGroup WHERE XGID = '" & ddXGID.SelectedValue.Replace("'", "''") & "'"
            Try
                lrdActMst = gf_ExecuteReader(lsSQL, Session("cnGlobal"))
                While lrdActMst.Read()
                    txtDesc.Text = lrdActMst.Item("XGName") & ""
                End While
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            Finally
                If lrdActMst IsNot Nothing Then gp_CloseReader(lrdActMst)
            End Try
        End If
    End Sub
#End Region

End Class
