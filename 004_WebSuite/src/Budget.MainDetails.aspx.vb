Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Budget
    Inherits BasePage

#Region "Declarations"

#End Region
#Region " Main sQl Server data grid "
    Public Sub fp_GetBudgetDetailsForMain(ByVal pProjectID As String, Optional ByVal sortQueryPartService As String = "", Optional ByVal sortQueryPartExpense As String = "")
        Dim SubProjectID, strSQL, strSQLFrom, FormatNumber As String

        Try
            ' The session number format is used only as the pattern for FORMAT in the non-SQL
            ' branch, with each comma turned into a period, so a pattern of "#,##0.00" becomes
            ' "#.##0.00".
            FormatNumber = HttpContext.Current.Session("NumberFormat")
            FormatNumber = FormatNumber.Replace(",", ".")
            ' The result is a condition fragment over project IDs that is spliced after "WHERE 1=1
            ' AND" in every subquery below, so all parts of both queries cover the same set of the
            ' project and its sub-levels.
            SubProjectID = gf_GetSubLevelsOfProject(pProjectID)

            ' With no sub-levels returned, nothing below runs: both grids keep whatever they were
            ' last bound to and the bottom totals are not recomputed.
            If Not SubProjectID = "" Then
                ' Any provider value other than "SQL" gets the IIf/CStr/one-argument ISNULL
                ' dialect. Every provider branch in this method must be kept in step with its
                ' twin.
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' A budget line names either an employee or an employee group, and either an
                    ' activity or an activity group. The displayed column takes the direct ID when
                    ' it is not empty and falls back to the group ID otherwise.
                    strSQL = "SELECT  CASE WHEN(BA.EmployeeID <> '') THEN BA.EmployeeID ELSE BA.EGID END AS Employee, "
                    strSQL += "CASE WHEN(BA.ActivityID <> '') THEN BA.ActivityID ELSE BA.AGID END AS Activity, "
                    ' Memo and BAID are turned into text with nulls replaced by empty strings, so
                    ' MAX can pick a single value for each merged group.
                    strSQL += "MAX(Convert(varchar(max), ISNULL(BA.BAMemo,''))) AS BAMemo,"
                    strSQL += "MAX(Convert(varchar(max), ISNULL(BA.BAID,''))) AS BAID,"
                Else
                    strSQL = "SELECT  IIf(BA.EmployeeID <> '', BA.EmployeeID, BA.EGID) AS Employee, "
                    strSQL += "IIf(BA.ActivityID <> '', BA.ActivityID, BA.AGID) AS Activity, "
                    strSQL += "MAX(CSTR(IIF(ISNULL(BA.BAMemo),'',BA.BAMemo))) AS BAMemo,"
                    strSQL += "MAX(Cstr(IIF(ISNULL(BA.BAID),'',BA.BAID))) AS BAID,"
                End If

                strSQL += "BA.EmployeeID, BA.EGID, BA.ActivityID, BA.AGID, MAX(BA.BADescription) AS BADescription, " 'CUSTOM COL
                ' Rate and the three tax rates are grouping columns, so lines from different
                ' phases merge only when these match. Two phases each budgeting 10 hours for the
                ' same employee and activity at rate 100 show as one row of 20 hours.
                strSQL += "SUM(BA.BAHours) AS BAHours, BA.BARate AS BARate, MAX(BA.BudgetID) AS BudgetID ,MAX( BA.LastUpdated) AS LastUpdated,"
                strSQL += "MAX(BA.QBLinkID) AS QBLinkID, MAX(BA.PercentComplete) AS PercentComplete,"
                strSQL += " AVG( BA.BACostRate) AS BACostRate, "
                strSQL += "  BA.BATax1_Rate AS BATax1_Rate, BA.BATax2_Rate AS BATax2_Rate, BA.BATax3_Rate AS BATax3_Rate, "
                strSQL += "MAX(BA.Other1) AS Other1, MAX(BA.Other2) AS Other2, MAX(BA.Other3) AS Other3 "

                strSQLFrom = ""

                ' These actuals come from the BudgetCharge subquery joined below. When several
                ' phase rows merge, MAX keeps the largest per-phase value rather than adding them.
                strSQL += ",MAX(BA.ChargeAmount) AS ChargeAmount ,MAX(BA.CostAmount)  AS CostAmount,MAX(BA.THours) AS ActualHours "

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' A merged row that spans more than one project row shows the literal text
                    ' 'Multiple Phases'. fp_disableDDsforMain looks for this exact text to hide
                    ' the Edit button on such rows.
                    strSQL += " , CASE WHEN COUNT(BA.ProjectID)>1 THEN 'Multiple Phases' ELSE MAX(BA.ProjectID) END AS ProjectID "
                Else
                    strSQL += " , IIF ( COUNT(BA.ProjectID)>1 , 'Multiple Phases' , MAX(BA.ProjectID) ) AS ProjectID "

                End If
                ' BAC holds the budget lines of every budget attached to a project in the set.
                ' Each line carries the ProjectID of the project that owns that budget.
                strSQLFrom += " FROM (SELECT * FROM (SELECT  * FROM BudgetActivity BTemp INNER JOIN "
                strSQL += strSQLFrom
                strSQL += " (SELECT ProjectID,BudgetID AS BID From Project WHERE 1=1 AND " & SubProjectID & ") P ON P.BID=BTemp.BudgetID) BAC "

                strSQL += "LEFT JOIN ("
                ' BudgetCharge yields one row per budget line, holding the actual cost, charge and
                ' hours booked against it. PID is the project those entries belong to.
                strSQL += "Select  BAID AS BudgetDetailID,SUM(BDF.CostAmount) AS CostAmount,SUM(BDF.ChargeAmount) AS ChargeAmount,SUM(BDF.THours) AS THours, MAX(ProjectID) AS PID  "
                strSQL += "FROM ("
                strSQL += "Select BD.EmployeeID,BD.ActivityID,BD.EGID,AGID,BAID,"


                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' Each entry is rounded to No_Decimals before summing. The charge includes the
                    ' three tax percentages: bill rate 100, taxes 5, 0 and 0, and 2 hours give 100
                    ' × 1.05 × 2 = 210.
                    strSQL += " Sum(ROUND(CAST(TE.TECostRate*TE.aHours AS DECIMAL(14,4)),"& Session("No_Decimals") & ")) AS CostAmount, "
                    strSQL += " Sum(ROUND(CAST((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours AS DECIMAL(14,4)),"& Session("No_Decimals") & ")) AS ChargeAmount, "
                Else
                    ' Here each entry is passed through FORMAT with the session pattern rather
                    ' than ROUND, and the formatted values are then summed.
                    strSQL += " Sum(FORMAT(TE.TECostRate*TE.aHours,'" & FormatNumber & "')) AS CostAmount, "
                    strSQL += " Sum(FORMAT((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours,'" & FormatNumber & "')) AS ChargeAmount, "
                End If
                strSQL += " Sum(aHours) AS THours, "
                strSQL += "MAX(TE.ProjectID) AS ProjectID FROM "
                strSQL += " (TimeEntry TE INNER JOIN (SELECT ProjectID As ProjID ,BudgetID FROM Project WHERE 1=1 AND " & SubProjectID & ") P "
                strSQL += " ON P.ProjID=TE.ProjectID) "
                strSQL += " INNER JOIN "
                ' BD expands each budget line into one row for each member of its employee group
                ' and each member of its activity group, unless a direct ID is set. Time booked by
                ' any group member therefore matches the group line.
                strSQL += "(Select BA.BudgetID,"
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    strSQL += " CASE WHEN BA.EmployeeID='' OR BA.EmployeeID IS null THEN EGD.EmployeeID  "
                    strSQL += "ELSE BA.EmployeeID END AS EmployeeID,"
                    strSQL += "CASE WHEN BA.ActivityID='' OR BA.ActivityID IS NUll THEN AGD.ActivityID "
                    strSQL += "ELSE BA.ActivityID END AS ActivityID,"
                Else
                    strSQL += " IIF ( BA.EmployeeID='' OR ISNULL(BA.EmployeeID ) , EGD.EmployeeID  , BA.EmployeeID ) AS EmployeeID,"
                    strSQL += "IIF ( BA.ActivityID='' OR ISNULL(BA.ActivityID) , AGD.ActivityID , BA.ActivityID ) AS ActivityID,"
                End If
                strSQL += "EGD.EGID,AGD.AGID, BA.BAID "
                strSQL += "FROM ((BudgetActivity BA  LEFT JOIN   EmployeeGroupDetail EGD ON BA.EGID=EGD.EGID ) "
                strSQL += "LEFT JOIN ActivityGroupDetail AGD ON  AGD.AGID =BA.AGID) "
                ' A time entry counts only when its employee, its activity and its project's
                ' budget all match the expanded line.
                strSQL += ") BD ON TE.EmployeeID=BD.EmployeeID  AND TE.ActivityID=BD.ActivityID "
                strSQL += " AND P.BudgetID=BD.BudgetID "
                strSQL += " WHERE 1=1 AND " & SubProjectID
                ' Totals are grouped first per employee, activity and line, then per BAID. A group
                ' line therefore adds up the time of all its members into one row.
                strSQL += " Group BY BD.EmployeeID,BD.ActivityID,BD.EGID,AGID,BAID) BDF  Group BY BAID ) BudgetCharge "
                ' Matching on both BAID and project keeps actuals from one phase off the lines of
                ' another phase that shares the same budget.
                strSQL += "ON BudgetCharge.BudgetDetailID=BAC.BAID AND BudgetCharge.PID=BAC.ProjectID "
                If strSQLFrom = "" Then

                    strSQL += ",0 AS ChargeAmount,0 AS CostAmount,0.0 As Balance , 0 AS ActualHours"
                    If Session("gs_DataProvider").ToUpper() = "SQL" Then
                        strSQL += " , CASE WHEN COUNT(BA.ProjectID)>1 THEN 'Multiple Phases' ELSE MAX(BA.ProjectID) END AS ProjectID "
                    Else
                        strSQL += " , IIF ( COUNT(BA.ProjectID)>1 , 'Multiple Phases' , MAX(BA.ProjectID) ) AS ProjectID "
                    End If
                    strSQL += " FROM (SELECT *  FROM BudgetActivity BTemp INNER JOIN "


                    strSQL += " (SELECT ProjectID,BudgetID AS BID From Project WHERE 1=1 AND " & SubProjectID & ") P ON P.BID=BTemp.BudgetID "


                End If
                strSQL += " ) BA "
                ' The outer grouping is what merges lines across phases. EGID, ActivityID and AGID
                ' are unqualified here, so they resolve against the derived table BA.
                strSQL += " GROUP BY BA.EmployeeID,EGID,ActivityID,AGID,BA.BARate ,BATax1_Rate,BATax2_Rate,BATax3_Rate"

                If sortQueryPartService <> "" Then
                    ' The sort clause is applied by wrapping the whole query, so it can refer to
                    ' the output aliases such as Employee, Activity or ProjectID.
                    strSQL = "SELECT * FROM ( " & strSQL & " ) CumulativeService " & sortQueryPartService
                End If

                gridService.DataSource = Nothing
                ' The table is fetched for the grid's current page with a page size of 10, capped
                ' by the session's MaximumRecords.
                gridService.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
                gridService.DataBind()
                Call fp_FillAmtGridColumn("Services", gridService.DataSource)
                'Expense Grid Starts Here

                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    ' The expense query has the same shape as the service query: employee or
                    ' employee group, expense or expense group (XGID), and BEID as the line key.
                    strSQL = "SELECT CASE WHEN(BE.EmployeeID <> '') THEN BE.EmployeeID ELSE BE.EGID END AS Employee, "
                    strSQL += "CASE WHEN(BE.ExpID <> '') THEN BE.ExpID ELSE BE.XGID END AS Expense, "
                    strSQL += "MAX(Convert(varchar(max), ISNULL(BE.BEMemo,''))) AS BEMemo,"
                    strSQL += "MAX(Convert(varchar(max), ISNULL(BE.BEID,''))) AS BEID,"
                Else
                    strSQL = "SELECT IIf(BE.EmployeeID <> '', BE.EmployeeID, BE.EGID) AS Employee,"
                    strSQL += "IIf(BE.ExpID <> '', BE.ExpID, BE.XGID) AS Expense, "
                    strSQL += "MAX(CSTR(IIF(ISNULL(BE.BEMemo),'',BE.BEMemo))) AS BEMemo,"
                    strSQL += "MAX(Cstr(IIF(ISNULL(BE.BEID),'',BE.BEID))) AS BEID,"
                End If

                strSQL += "BE.EmployeeID, BE.EGID, BE.ExpID, BE.XGID, MAX(BE.BEDescription) AS BEDescription, " 'CUSTOM COL
                ' Units are summed across merged phases and the amount is averaged. Markup and the
                ' tax rates are grouping columns, so lines with different markup stay as separate
                ' rows.
                strSQL += "SUM(BE.BEUnits) AS BEUnits, AVG(BE.BEAmt) AS BEAmt, BE.BEMarkup, BE.BETax1_Rate, BE.BETax2_Rate, "
                strSQL += "BE.BETax3_Rate, MAX(BE.BudgetID) AS BudgetID,  MAX(BE.LastUpdated) AS LastUpdated, MAX(BE.QBLinkID) AS QBLinkID, "
                strSQL += "AVG(BE.PercentComplete) AS PercentComplete,"
                strSQL += " MAX(BE.Other1) AS Other1, MAX(BE.Other2) AS Other2, MAX(BE.Other3) AS Other3 "

                strSQLFrom = ""


                ' The actual columns are renamed ELChargeAmount, ELCostAmount and ActualUnits.
                ' This keeps them apart from the service grid's bound fields of the same meaning.
                strSQL += ",MAX(BE.ChargeAmount) AS ELChargeAmount ,MAX(BE.CostAmount)  AS ELCostAmount,MAX(BE.ELUnits) AS ActualUnits"
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    strSQL += " , CASE WHEN COUNT(BE.ProjectID)>1 THEN 'Multiple Phases' ELSE MAX(BE.ProjectID) END AS ProjectID "
                Else
                    strSQL += " , IIF ( COUNT(BE.ProjectID)>1 , 'Multiple Phases' , MAX(BE.ProjectID) ) AS ProjectID "
                End If
                strSQLFrom += " FROM (SELECT *  FROM (SELECT * FROM BudgetExpense  BTemp INNER JOIN "
                strSQL += strSQLFrom


                strSQL += " (SELECT ProjectID,BudgetID AS BID From Project WHERE 1=1 AND " & SubProjectID & ") P ON P.BID=BTemp.BudgetID) BAC "

                strSQL += "LEFT JOIN ("
                strSQL += "Select  BEID AS BudgetDetailID,SUM(BDF.CostAmount) AS CostAmount,SUM(BDF.ChargeAmount) AS ChargeAmount,SUM(BDF.ELUnits) AS ELUnits,MAX(ProjectID) AS PID  "
                strSQL += "FROM ("
                ' Cost is unit cost times units, while charge is the stored ELChgAmt, with no
                ' rounding here. 3 units at a cost of 25 give a CostAmount of 75.
                strSQL += "Select BD.EmployeeID,BD.ExpID,BD.EGID,XGID,BEID,SUM(EL.ELCost*EL.ELunits) as CostAmount,"
                strSQL += "Sum(EL.ElChgAmt) AS ChargeAmount, SUM(EL.ELUnits) as ELUnits, MAX(EL.ProjectID) AS ProjectID  FROM"
                strSQL += "  (ExpenseLog EL  INNER JOIN (SELECT ProjectID As ProjID ,BudgetID FROM Project WHERE 1=1 AND " & SubProjectID & ") Prj "
                strSQL += " ON Prj.ProjID=EL.ProjectID) "
                strSQL += " INNER JOIN "
                strSQL += "(Select BE.BudgetID,"
                If Session("gs_DataProvider").ToUpper() = "SQL" Then
                    strSQL += " CASE WHEN BE.EmployeeID='' OR BE.EmployeeID IS null THEN EGD.EmployeeID  "
                    strSQL += "ELSE BE.EmployeeID END AS EmployeeID,"
                    strSQL += "CASE WHEN BE.ExpID='' OR BE.ExpID IS NUll THEN XGD.ExpID "
                    strSQL += "ELSE BE.ExpID END AS ExpID,"
                Else
                    strSQL += " IIF ( BE.EmployeeID='' OR ISNULL(BE.EmployeeID) , EGD.EmployeeID  , BE.EmployeeID ) AS EmployeeID,"
                    strSQL += "IIF ( BE.ExpID='' OR ISNULL(BE.ExpID) , XGD.ExpID , BE.ExpID ) AS ExpID,"

                End If
                strSQL += "EGD.EGID,XGD.XGID, BE.BEID "
                ' Expense groups are expanded through ExpenseGroupDetail, just as activity groups
                ' are expanded through ActivityGroupDetail above.
                strSQL += "FROM ((BudgetExpense BE  LEFT JOIN   EmployeeGroupDetail EGD ON BE.EGID=EGD.EGID ) "
                strSQL += "LEFT JOIN ExpenseGroupDetail XGD ON  XGD.XGID =BE.XGID) "
                strSQL += ") BD ON EL.EmployeeID=BD.EmployeeID  AND EL.ExpID=BD.ExpID "
                strSQL += " AND Prj.BudgetID=BD.BudgetID"
                strSQL += " WHERE 1=1 AND " & SubProjectID
                strSQL += " Group BY BD.EmployeeID,BD.ExpID,BD.EGID,XGID,BEID) BDF  Group BY BEID ) BudgetCharge "
                ' As with services, actuals attach only where both the line ID and the project
                ' match.
                strSQL += "ON BudgetCharge.BudgetDetailID=BAC.BEID  AND BudgetCharge.PID=BAC.ProjectID "


                If strSQLFrom = "" Then
                    strSQL += ",0 AS ELChargeAmount,0 AS ELCostAmount,0 AS ActualUnits"
                    If Session("gs_DataProvider").ToUpper() = "SQL" Then
                        strSQL += " , CASE WHEN COUNT(BE.ProjectID)>1 THEN 'Multiple Phases' ELSE MAX(BE.ProjectID) END AS ProjectID "
                    Else
                        strSQL += " , IIF ( COUNT(BE.ProjectID)>1 , 'Multiple Phases' , MAX(BE.ProjectID) ) AS ProjectID "
                    End If
                    strSQL += " FROM (SELECT *  FROM BudgetExpense BTemp INNER JOIN "

                    strSQL += " (SELECT ProjectID,BudgetID AS BID From Project WHERE 1=1 AND " & SubProjectID & ") P ON P.BID=BTemp.BudgetID "


                End If
                strSQL += " ) BE "
                strSQL += " GROUP BY BE.EmployeeID,EGID,ExpID,XGID ,BE.BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate"

                If sortQueryPartExpense <> "" Then
                    ' This wraps the query like the service sort above, using its own sort part so
                    ' the two grids sort independently.
                    strSQL = "SELECT * FROM ( " & strSQL & " ) CumulativeExpense " & sortQueryPartExpense
                End If


                GridExpense.DataSource = Nothing
                GridExpense.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, GridExpense.CurrentPageIndex, 10, Session("MaximumRecords"), False)
                GridExpense.DataBind()
                Call fp_FillAmtGridColumn("Expenses", GridExpense.DataSource)


                'Bottom section
                txtLabTotal.Text = FormatCurrency(maintotalLab, gs_DecimalPlacesForAmounts)
                ' The bottom totals are set only after both grids have been bound and filled.
                txtExpTotal.Text = FormatCurrency(maintotalExp, gs_DecimalPlacesForAmounts)

                ' front end changes  (total amount )=(labour amount)+(estimated amount)+(expense amount)
                If (String.IsNullOrEmpty(txtMiscAmt.Text)) Then 'if Total amount null,total amount is shown with expenses
                    ' An empty misc box is treated as zero: the total is labour plus expenses, and
                    ' the box is refilled with a formatted zero.
                    txtTotal.Text = Format(maintotalLab + maintotalExp, "currency")
                    txtMiscAmt.Text = Format("0", "currency")
                Else
                    ' The misc text is converted to Double. Text that cannot convert throws into
                    ' the Catch below, leaving both grids already rebound.
                    txtTotal.Text = Format(maintotalLab + CType(txtMiscAmt.Text, Double) + maintotalExp, "currency")
                    txtMiscAmt.Text = Format(txtMiscAmt.Text, "currency")
                End If

            End If
        Catch ex As Exception
            ' Any failure, whether from the SQL, binding or conversion, surfaces only as an alert
            ' with the exception message. Work done before the failure, such as an already-bound
            ' service grid, stays in place.
            Alert.Show(ex.Message, "", False, "", Me.Page.Title)
        End Try
    End Sub
#End Region
    Private Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        ' The flag is compared late-bound, so a missing session value also compares equal to False
        ' and blocks the submit.
        If Session("AllowSubmit_Budget") = False Then
            Alert.Show("You do not have permission to submit the budget for approval.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        ' The session flag is set before the redirect so the submit page can tell it was opened
        ' from a budget.
        Session("FROM_BUDGET") = True
        Dim lsSQL, lsSearchPerm As String
        ' The budget ID and the creator are URL-encoded into the query string of the submit form.
        lsSQL = "..\TimeExpense\SubmitForm.aspx?budgetID=" & HttpUtility.UrlEncode(ddBudgetId.SelectedValue.ToString()) & "&employeeID=" & HttpUtility.UrlEncode(txtCreatedby.Text.Trim())
        lsSearchPerm = ""
        ' Each approval filter kept in view state is passed on only when present. A missing one is
        ' simply left out of the URL.
        If Not ViewState("ApprovalStatus") Is Nothing Then
            lsSearchPerm = "&approvalstatus=" + HttpUtility.UrlEncode(CStr(ViewState("ApprovalStatus")))
        End If
        If Not ViewState("SubmittedBy") Is Nothing Then
            lsSearchPerm += "&submittedby=" + HttpUtility.UrlEncode(CStr(ViewState("SubmittedBy")))
        End If
        If Not ViewState("ApprovedBy") Is Nothing Then
            lsSearchPerm += "&approvedBy=" + HttpUtility.UrlEncode(CStr(ViewState("ApprovedBy")))
        End If
        lsSQL = lsSQL & lsSearchPerm
        Response.Redirect(lsSQL)
    End Sub

    ''' <summary>
    ''' Shows the phase picker, fills it, then starts a new activity line through the normal add
    ''' path. The link is then hidden until fp_disableDDsforMain shows it again.
    ''' </summary>
    Private Sub lnkAddActivityCumulative_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddActivityCumulative.Click

        ' Only a value of True allows the update. A missing flag falls through to the permission
        ' alert.
        If Session("AllowUpdate_Budget") = True Then
            lblCProjectID.Visible = True
            ddCProjectID.Visible = True

            fp_GetProjectForCumulativeNew()
            lnkAddNewAct_Click(Nothing, Nothing)
            lnkAddActivityCumulative.Visible = False
        Else
            Alert.Show("You do not have permission to update the Budget.", "", False, "", Me.Page.Title)
        End If    'for cumulative project id
    End Sub

    ''' <summary>
    ''' Same steps as the activity version, but it starts a new expense line instead.
    ''' </summary>
    Private Sub lnkAddExpenseCumulative_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddExpenseCumulative.Click
        If Session("AllowUpdate_Budget") = True Then
            lblCProjectID.Visible = True
            ddCProjectID.Visible = True

            fp_GetProjectForCumulativeNew()
            lnkAddNewExp_Click(Nothing, Nothing)
            lnkAddExpenseCumulative.Visible = False
        Else
            Alert.Show("You do not have permission to update the budget.", "", False, "", Me.Page.Title)
        End If
    End Sub
    ''' <summary>
    ''' Fills the phase picker with the project and its sub-levels that have a budget. The displayed
    ''' text is the ProjectID, while the value is the BudgetID, so a chosen item identifies that
    ''' phase's budget.
    ''' </summary>
    Private Sub fp_GetProjectForCumulativeNew()

        Dim strSQl As String
        Dim SubProjectID As String
        Dim rsTemp As DataTable

        ' Requires budProjectID in the query string. If it is missing, ToString throws, and
        ' nothing in this method catches it.
        SubProjectID = gf_GetSubLevelsOfProject(Request.QueryString("budProjectID").ToString)


        strSQl = "SELECT ProjectID,BudgetID FROM PROJECT WHERE " & SubProjectID & " AND BudgetID IS NOT NULL;"

        rsTemp = Nothing
        rsTemp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQl, True)
        ' When no table comes back, the picker keeps its previous items.
        If Not rsTemp Is Nothing Then
            ddCProjectID.DataSource = rsTemp
            ddCProjectID.DataTextField = "ProjectID"
            ddCProjectID.DataValueField = "BudgetID"
            ddCProjectID.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Shows the phase picker only when ProjectToBudget is "true" and pType is "Main". Both
    ''' cumulative add links are hidden in every case.
    ''' </summary>
    Private Sub fp_ProjectInCumulative()
        If Not (Request.QueryString("ProjectToBudget") Is Nothing) AndAlso Request.QueryString("ProjectToBudget") = "true" AndAlso Not (Request.QueryString("pType") Is Nothing) AndAlso Request.QueryString("pType") = "Main" Then
            lblCProjectID.Visible = True
            ddCProjectID.Visible = True
            fp_GetProjectForCumulativeNew()
        Else
            lblCProjectID.Visible = False
            ddCProjectID.Visible = False
        End If
        lnkAddExpenseCumulative.Visible = False
        lnkAddActivityCumulative.Visible = False

    End Sub
End Class
