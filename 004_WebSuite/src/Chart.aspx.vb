Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization
''' <summary>
''' Draws a per-day chart of the current month's time-entry hours, split into two series, by binding
''' Chart2 to a single query result. Page_Load first decides whether the session user is an
''' approver, meaning someone other than themselves reports to them or they are SUPERVISOR.
''' Non-approvers see only their own hours, split by the TEBill flag. Approvers see the employee
''' named by the ID query string, split by the 'P'/'N' billing status. The SQL uses Jet syntax (IIF,
''' #dates#) or CASE with quoted dates depending on gs_DataProvider. The series are bound and
''' renamed before the data table from gf_GetDataTable2 is bound to the chart.
''' </summary>
Public Class Chart
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Chart2 As Global.System.Web.UI.DataVisualization.Charting.Chart

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim ls_sql As String
        Dim li_approver As Double
        Dim ldt_FirstDateOfMonth As DateTime
        Dim ldt_LastDateOfMonth As DateTime
        Dim ls_ID As String
        Dim ls_Type As String
        ls_ID = ""
        ls_Type = ""
        ' Counts employees whose manager is the session user, excluding the user's own row. Any
        ' count above zero makes the user an approver. Doubling single quotes keeps the user ID
        ' inside its SQL literal.
        li_approver = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee WHERE EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND EmployeeID <> '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'", Session("cnGlobal"), "")
        ldt_FirstDateOfMonth = Now.ToShortDateString
        ldt_FirstDateOfMonth = Now.ToShortDateString
        ' Steps back (day - 1) days to reach the 1st; for example, the 17th minus 16 days gives
        ' the 1st. The string round trip above drops the time of day, so the range starts at
        ' midnight.
        ldt_FirstDateOfMonth = DateAdd("D", -1 * (DatePart("D", ldt_FirstDateOfMonth) - 1), ldt_FirstDateOfMonth)

        ' Adding one month to the 1st and then taking off a day gives the month's last day; for
        ' example, the 1st of a 30-day month becomes the 30th.
        ldt_LastDateOfMonth = ldt_FirstDateOfMonth.AddMonths(1)
        ldt_LastDateOfMonth = ldt_LastDateOfMonth.AddDays(-1)

        ' Appending "" turns a missing ID parameter into an empty string rather than Nothing.
        ls_ID = Request.QueryString("ID") & ""
        ls_Type = ""

        ' Non-approvers ignore the query string and are limited to their own entries.
        If li_approver = 0 And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            ls_ID = CStr(Session("gs_UserID"))


            If Session("gs_DataProvider").ToUpper = "JET" Then
                ' Inner query T totals hours per TEDate: TEBill = -1 goes to PTETOTAL and TEBill =
                ' 0 goes to NTETOTAL.
                ls_sql = "SELECT T.PTETOTAL, T.NTETOTAL, T.TEDate, E.PELCost, E.NELCost, E.ELDate FROM (SELECT SUM(IIF(TimeEntry.TEBill=-1,aHours,0)) AS PTETOTAL, SUM(IIF(TimeEntry.TEBill=0,aHours,0)) AS NTETOTAL, TEDate FROM TimeEntry "

            Else
                ls_sql = "SELECT T.PTETOTAL, T.NTETOTAL, T.TEDate, E.PELCost, E.NELCost, E.ELDate FROM (SELECT SUM(CASE WHEN TimeEntry.TEBill=-1 THEN aHours ELSE 0 END) AS PTETOTAL, SUM(CASE WHEN TimeEntry.TEBill=0 THEN aHours ELSE 0 END) AS NTETOTAL, TEDate FROM TimeEntry "

            End If

            ls_sql = ls_sql & " where TimeEntry.EmployeeID='" & Replace(ls_ID, "'", "''") & "' "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' BETWEEN includes both ends of the month. The LEFT JOIN keeps days that have time
                ' entries but no expenses, while expense-only days are dropped. Each expense costs
                ' ELUnits * ELCost.
                ls_sql = ls_sql & "AND " & "(TEDate BETWEEN #" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "# AND #" & MakeUSDATE(ldt_LastDateOfMonth, False) & "#) GROUP BY TEDate) AS T LEFT JOIN (SELECT SUM(IIF(ExpenseLog.ELBillable=-1,(ELUnits * ELCost),0)) as PELCost, SUM(IIF(ExpenseLog.ELBillable=0,(ELUnits * ELCost),0)) as NELCost, ELDate FROM ExpenseLog WHERE ExpenseLog.EmployeeID='" & Replace(ls_ID, "'", "''") & "' AND (ELDate BETWEEN #" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "# AND #" & MakeUSDATE(ldt_LastDateOfMonth, False) & "#) GROUP BY ELDate) AS E ON E.ELDate = T.TEDate "
            Else
                ls_sql = ls_sql & "AND " & "(TEDate BETWEEN '" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "' AND '" & MakeUSDATE(ldt_LastDateOfMonth, False) & "') GROUP BY TEDate) AS T LEFT JOIN (SELECT SUM(CASE WHEN ExpenseLog.ELBillable=-1 THEN (ELUnits * ELCost) ELSE 0 END) as PELCost, SUM(CASE WHEN ExpenseLog.ELBillable=0 THEN (ELUnits * ELCost) ELSE 0 END) as NELCost, ELDate FROM ExpenseLog WHERE ExpenseLog.EmployeeID='" & Replace(ls_ID, "'", "''") & "' AND (ELDate BETWEEN '" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "' AND '" & MakeUSDATE(ldt_LastDateOfMonth, False) & "') GROUP BY ELDate) AS E ON E.ELDate = T.TEDate "
            End If

            ls_sql = ls_sql & " ;"
            ' Series are found under their designer names. Name is set last because renaming
            ' changes the key that later lookups by "PTETOTAL" would need.
            Chart2.Series("PTETOTAL").XValueMember = "TEDate"
            Chart2.Series("PTETOTAL").YValueMembers = "PTETOTAL"
            Chart2.Series("PTETOTAL").ToolTip = "Billable Time Entry Hours"
            Chart2.Series("PTETOTAL").Name = "Billable Hours"

            Chart2.Series("NTETOTAL").XValueMember = "TEDate"
            Chart2.Series("NTETOTAL").YValueMembers = "NTETOTAL"
            Chart2.Series("NTETOTAL").ToolTip = "Non-Billable Time Entry Hours"
            Chart2.Series("NTETOTAL").Name = "Non-Billable Hours"
        Else
            If Session("gs_DataProvider").ToUpper = "JET" Then
                ' Approvers split hours by TEBillStatus 'P'/'N' and expenses by ELBilled, rather
                ' than by the billable flags.
                ls_sql = "SELECT T.PTETOTAL, T.NTETOTAL, T.TEDate, E.PELCost, E.NELCost, E.ELDate FROM (SELECT SUM(IIF(TimeEntry.TEBillStatus='P',aHours,0)) AS PTETOTAL, SUM(IIF(TimeEntry.TEBillStatus='N',aHours,0)) AS NTETOTAL, TEDate FROM TimeEntry "
            Else
                ls_sql = "SELECT T.PTETOTAL, T.NTETOTAL, T.TEDate, E.PELCost, E.NELCost, E.ELDate FROM (SELECT SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN aHours ELSE 0 END) AS PTETOTAL, SUM(CASE WHEN TimeEntry.TEBillStatus='N' THEN aHours ELSE 0 END) AS NTETOTAL, TEDate FROM TimeEntry "

            End If
            ' Here ls_ID comes from the query string, so an empty ID matches only rows whose
            ' EmployeeID equals ''.
            ls_sql = ls_sql & " where TimeEntry.EmployeeID='" & Replace(ls_ID, "'", "''") & "' "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ls_sql = ls_sql & "AND " & "(TEDate BETWEEN #" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "# AND #" & MakeUSDATE(ldt_LastDateOfMonth, False) & "#) GROUP BY TEDate) AS T LEFT JOIN (SELECT SUM(IIF(ExpenseLog.ELBilled='P',(ELUnits * ELCost),0)) as PELCost, SUM(IIF(ExpenseLog.ELBilled='N',(ELUnits * ELCost),0)) as NELCost, ELDate FROM ExpenseLog WHERE ExpenseLog.EmployeeID='" & Replace(ls_ID, "'", "''") & "' AND (ELDate BETWEEN #" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "# AND #" & MakeUSDATE(ldt_LastDateOfMonth, False) & "#) GROUP BY ELDate) AS E ON E.ELDate = T.TEDate "
            Else
                ls_sql = ls_sql & "AND " & "(TEDate BETWEEN '" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "' AND '" & MakeUSDATE(ldt_LastDateOfMonth, False) & "') GROUP BY TEDate) AS T LEFT JOIN (SELECT SUM(CASE WHEN ExpenseLog.ELBilled='P' THEN (ELUnits * ELCost) ELSE 0 END) as PELCost, SUM(CASE WHEN ExpenseLog.ELBilled='N' THEN (ELUnits * ELCost) ELSE 0 END) as NELCost, ELDate FROM ExpenseLog WHERE ExpenseLog.EmployeeID='" & Replace(ls_ID, "'", "''") & "' AND (ELDate BETWEEN '" & MakeUSDATE(ldt_FirstDateOfMonth, False) & "' AND '" & MakeUSDATE(ldt_LastDateOfMonth, False) & "') GROUP BY ELDate) AS E ON E.ELDate = T.TEDate "



            End If

            ls_sql = ls_sql & " ;"
            Chart2.Series("PTETOTAL").XValueMember = "TEDate"
            Chart2.Series("PTETOTAL").YValueMembers = "PTETOTAL"
            Chart2.Series("PTETOTAL").ToolTip = "Billed Time Entry Hours"
            Chart2.Series("PTETOTAL").Name = "Billed Hours"

            Chart2.Series("NTETOTAL").XValueMember = "TEDate"
            Chart2.Series("NTETOTAL").YValueMembers = "NTETOTAL"
            Chart2.Series("NTETOTAL").ToolTip = "Unbilled Time Entry Hours"
            Chart2.Series("NTETOTAL").Name = "Unbilled Hours"

        End If

        ' DataBind reads the TEDate, PTETOTAL and NTETOTAL columns named by the series. It must
        ' therefore run after the series members are set.
        Chart2.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql, True)
        Chart2.DataBind()

    End Sub


End Class
