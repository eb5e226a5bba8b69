Imports BQDesktop.clsBQCoreClass
Imports Microsoft.VisualBasic
Imports System.Web.Script.Serialization
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Jayrock.Json.Conversion
Imports System.Data.Common
Imports System.Math
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class Reviewer
    Inherits BasePage

    ''' <summary>
    ''' Builds the SQL text that lists expense entries for the review page, filtered by date range,
    ''' by the page's billing, approval, vendor-bill and billable check boxes, and by the user's
    ''' access rights held in session values. With pGetSearchQuery set, the select ends in ") TEEL"
    ''' and every filter refers to the derived table's aliases, so the caller must put the opening
    ''' of an outer query in front of the result. Without it, the filters name ExpenseLog columns
    ''' directly. ff_GetEmpQuery supplies the IN-list for the chosen view, the WHERE part is saved
    ''' in Session("ELRevSqlWhere"), and any exception yields an empty string.
    ''' </summary>
    Private Function ff_getELQuery(Optional pGetSearchQuery As Boolean = False) As String
        Dim s, ELSelect, ELWhere, sFinalDate, sInitialDate, sReturnStr, sPostArgs As String
        sReturnStr = String.Empty
        ELWhere = String.Empty
        Try
            ' Each row is tagged 'Expense' and its columns are renamed to generic aliases such as
            ' ID, Units, dDate, Billed, Approved and BillStatus; the TEEL filters in the search
            ' branch match on these aliases, so renaming one means changing those filters too.
            ELSelect = "SELECT 'Expense' as TYPE, ExpenseLog.ELID as ID, " & _
                          "ExpenseLog.EmployeeID as EmployeeID, " & _
                          "ExpenseLog.ProjectID  as ProjectID," & _
                          "Project.ProjectName as ProjectName, " & _
                          "ExpenseLog.ExpID as ItemID, " & _
                          "ExpenseLog.ELUnits  as Units, " & _
                          "ExpenseLog.ELDescription as Description, " & _
                          " ExpenseLog.ELDate as dDate, " & _
                          "ExpenseLog.ELBillable as  Billed, " & _
                          "ExpenseLog.ELCost as CRate," & _
                          "ExpenseLog.ELChgAmt  as BRate, " & _
                          "ExpenseLog.ApprovalStatus  as ApprovalStatus, " & _
                          "ExpenseLog.ApprovedBy  as ApprovedBy, " & _
                          "ExpenseLog.ELPosted as Approved, " & _
                          " TransactionTable.TransactionInvNum as InvNum, " & _
                          "ExpenseLog.ELBilled as BillStatus, " & _
                          "ELMemoFlag as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal, " & _
                          "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.CreatedOn,ELMemo AS Memo22, " & _
                          " ExpenseLog.Other1, " & _
                          "ExpenseLog.Other2, ExpenseLog.Other3," & _
                          "ExpenseLog.Other4, ExpenseLog.Other5, ExpenseLog.Other6 "

            ELSelect = ELSelect & " ,ExpenseLog.ELMarkup as MU, " & _
                        "ExpenseLog.ELChgAmt as ChgAmount, "

            ' s is the session number format with commas turned into periods, and it serves as the
            ' FORMAT pattern in the non-SQL branches; for example "#,##0.00" becomes "#.##0.00".
            s = Session("NumberFormat").Replace(",", ".")

            ' TEELAmount is units times cost plus the three tax percentages applied to that
            ' product; for example 2 units at 50 with taxes 5, 3 and 0 gives 100 + 100*8/100 =
            ' 108. On SQL the value is cast to DECIMAL(14,4), then rounded to
            ' Session("No_Decimals") places.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ELSelect = ELSelect & " ROUND(CAST((( ExpenseLog.ELUnits*ExpenseLog.ELCost )+"
                ELSelect = ELSelect & "( ExpenseLog.ELUnits*ExpenseLog.ELCost*((((ExpenseLog.ELtax1)+ "
                ELSelect = ELSelect & "(ExpenseLog.ELtax2)+(ExpenseLog.ELtax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS TEELAmount, "
            Else
                ' For other providers the same amount is rounded through FORMAT with the pattern
                ' s, and CDbl turns the formatted text back into a number.
                ELSelect = ELSelect & "CDbl( FORMAT((( ExpenseLog.ELUnits*ExpenseLog.ELCost  )+"
                ELSelect = ELSelect & "( ExpenseLog.ELUnits*ExpenseLog.ELCost *((((ExpenseLog.ELtax1)+ "
                ELSelect = ELSelect & "(ExpenseLog.ELtax2)+(ExpenseLog.ELtax3))/100)))),'" & s & "')) AS TEELAmount, "
            End If


            ' OT and CT are constant zero columns.
            ELSelect = ELSelect & "ExpenseLog.ELXtra as Xtra, 0 as OT, 0 as CT,  "
            ELSelect = ELSelect & " ExpenseLog.ELFlag1 as Flag1, " & _
                        "ExpenseLog.ELFlag2 as Flag2, ExpenseLog.ELFlag3 as Flag3,"

            ' CAmount is cost times units with no tax, rounded the same way as TEELAmount for each
            ' provider.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ELSelect = ELSelect & " ROUND(CAST(ExpenseLog.ELCost*ExpenseLog.ELUnits AS DECIMAL(14,4)), " & Session("No_Decimals") & ") as CAmount, "
            Else
                ELSelect = ELSelect & " CDbl(FORMAT(ExpenseLog.ELCost*ExpenseLog.ELUnits,'" & s & "')) AS CAmount, "
            End If

            ' The INNER JOIN drops expense rows whose ProjectID has no Project row, while the LEFT
            ' JOINs keep rows that have no transaction or vendor bill, leaving InvNum null for
            ' them.
            ELSelect = ELSelect & " ExpenseLog.HasLinkedFiles,ExpenseLog.Classification, ExpenseLog.ELUnits as aHours "
            ELSelect = ELSelect & " FROM ((ExpenseLog  LEFT JOIN TransactionTable ON ExpenseLog.TransactionID = " & _
                                    " TransactionTable.TransactionID) " & _
                                    " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID) " & _
                                    "LEFT JOIN VendorBill ON ExpenseLog.VendorBillID=VendorBill.VendorBillID "

            ' The search form closes the derived table here, so the WHERE clause that follows
            ' filters the aliased columns of TEEL.
            If pGetSearchQuery Then
                ELSelect = ELSelect & " ) TEEL "
                ELWhere = " WHERE (TEEL.dDate BETWEEN "

                ' CDate throws on date text it cannot parse, and the Catch below then makes the
                ' whole method return an empty string.
                sInitialDate = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
                sFinalDate = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)

                ' Non-SQL providers get the dates wrapped in # marks; SQL gets them in single
                ' quotes.
                If UCase(Session("gs_DataProvider")) <> "SQL" Then
                    ELWhere = ELWhere & "#" & mdlGProc.MakeUSDATE(sInitialDate, False) & "# AND #" & mdlGProc.MakeUSDATE(sFinalDate, False) & "#)"
                Else
                    ELWhere = ELWhere & "'" & mdlGProc.MakeUSDATE(sInitialDate, False) & "' AND '" & mdlGProc.MakeUSDATE(sFinalDate, False) & "')"
                End If

                ' Every check box adds its own AND condition, so checking both boxes of a pair,
                ' such as billed and unbilled, matches no rows. A value of -1 counts as set for
                ' Approved and Billed, and ApprovalStatus is read as 1 for submitted, null or 0
                ' for unsubmitted and 4 for rejected.
                If chkBilledOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.BillStatus = 'P') "
                If chkUnBilledOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.BillStatus IS NULL OR TEEL.BillStatus <> 'P') "
                If chkApprovedOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.Approved = -1) "
                If chkUnApprovedOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.Approved <> -1) "
                If chkSubmittedOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.ApprovalStatus = 1) "
                If chkUnSubmittedOnly.Checked Then ELWhere = ELWhere & " AND ((TEEL.ApprovalStatus IS NULL) OR (TEEL.ApprovalStatus = 0)) "
                If chkRejectedOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.ApprovalStatus = 4) "
                If Chck_ShowVendorBills.Checked Then ELWhere = ELWhere & " AND (TEEL.VendorBillID is not null) "
                If Chck_ShowBillableOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.Billed=-1) "
                If Chck_ShowNonBillableOnly.Checked Then ELWhere = ELWhere & " AND (TEEL.Billed=0) "

                ' Without the read-all right, rows are limited to the user's own entries, and with
                ' the manager right also to entries of employees whose EmpManager is the user.
                ' Single quotes in the user ID are doubled.
                If Session("giELReadAllEmpData") = False Then
                    If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                        ELWhere = ELWhere & " AND ((TEEL.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') OR " & _
                                            "(TEEL.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID").ToString.Replace("'", "''") & "'))) "
                    Else
                        ELWhere = ELWhere & " AND (TEEL.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') "
                    End If

                End If

                ' The view names are built from session labels; a project label of "Project"
                ' yields "Projects" or "Project Groups". Project and client views filter
                ' ProjectID, "Approved By" filters status 2, and any other view filters
                ' EmployeeID.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    ELWhere = ELWhere & " AND TEEL.ProjectID IN (" & ff_GetEmpQuery() & ")"
                ElseIf cmbViewBy.Text = Session("Client_CustomLabel") & "s" Then
                    ELWhere = ELWhere & " AND TEEL.ProjectID IN (" & ff_GetEmpQuery() & ") "
                ElseIf cmbViewBy.Text = Session("Client_CustomLabel") & " Groups" Then
                    ELWhere = ELWhere & " AND TEEL.ProjectID IN (" & ff_GetEmpQuery() & ") "
                ElseIf cmbViewBy.Text = "Approved By" Then
                    ELWhere = ELWhere & " AND TEEL.ApprovalStatus=2 "
                    ' The ApprovedBy range is added only when both bound boxes hold text; with one
                    ' of them empty, every entry with status 2 passes.
                    If txtFrom.Text <> "" And txtTo.Text <> "" Then
                        ELWhere = ELWhere & " AND (TEEL.ApprovedBy Between '" & txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                    End If
                Else
                    ELWhere = ELWhere & " AND TEEL.EmployeeID IN (" & ff_GetEmpQuery() & ")"
                End If

                ' When this ViewState flag is set, rows must also belong to the user or to a
                ' project whose EmployeeID is the user.
                If ViewState("giViewTEndExpForProjsImanage") = True Then
                    ELWhere = ELWhere & " AND ( TEEL.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "' " & _
                              " OR (TEEL.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "'))) "
                End If
            Else
                ' The plain form applies the same filters to the base ExpenseLog columns; any
                ' change to a filter must be made in both branches to keep them in step.
                ELWhere = " WHERE (ExpenseLog.ELDate BETWEEN "

                sInitialDate = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
                sFinalDate = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)

                If UCase(Session("gs_DataProvider")) <> "SQL" Then
                    ELWhere = ELWhere & "#" & mdlGProc.MakeUSDATE(sInitialDate, False) & "# AND #" & mdlGProc.MakeUSDATE(sFinalDate, False) & "#)"
                Else
                    ELWhere = ELWhere & "'" & mdlGProc.MakeUSDATE(sInitialDate, False) & "' AND '" & mdlGProc.MakeUSDATE(sFinalDate, False) & "')"
                End If

                If chkBilledOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ELBilled = 'P') "
                If chkUnBilledOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled <> 'P') "
                If chkApprovedOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ELPosted = -1) "
                If chkUnApprovedOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ELPosted <> -1) "
                If chkSubmittedOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ApprovalStatus = 1) "
                If chkUnSubmittedOnly.Checked Then ELWhere = ELWhere & " AND ((ExpenseLog.ApprovalStatus IS NULL) OR (ExpenseLog.ApprovalStatus = 0)) "
                If chkRejectedOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ApprovalStatus = 4) "
                If Chck_ShowVendorBills.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.VendorBillID is not null) "
                If Chck_ShowBillableOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ELBillable=-1) "
                If Chck_ShowNonBillableOnly.Checked Then ELWhere = ELWhere & " AND (ExpenseLog.ELBillable=0) "

                If Session("giELReadAllEmpData") = False Then
                    If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                        ELWhere = ELWhere & " AND ((ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') OR " & _
                                            "(ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Replace("'", "''") & "'))) "
                    Else
                        ELWhere = ELWhere & " AND (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') "
                    End If
                End If

                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    ELWhere = ELWhere & " AND ExpenseLog.ProjectID IN (" & ff_GetEmpQuery() & ")"
                ElseIf cmbViewBy.Text = Session("Client_CustomLabel") & "s" Then
                    ELWhere = ELWhere & " AND ExpenseLog.ProjectID IN (" & ff_GetEmpQuery() & ") "
                ElseIf cmbViewBy.Text = Session("Client_CustomLabel") & " Groups" Then
                    ELWhere = ELWhere & " AND ExpenseLog.ProjectID IN (" & ff_GetEmpQuery() & ") "
                ElseIf cmbViewBy.Text = "Approved By" Then
                    ELWhere = ELWhere & " AND ExpenseLog.ApprovalStatus=2 "
                    If txtFrom.Text <> "" And txtTo.Text <> "" Then
                        ELWhere = ELWhere & " AND (ExpenseLog.ApprovedBy Between '" & txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                    End If
                Else
                    ELWhere = ELWhere & " AND ExpenseLog.EmployeeID IN (" & ff_GetEmpQuery() & ")"
                End If

                If ViewState("giViewTEndExpForProjsImanage") = True Then
                    ELWhere = ELWhere & " AND ( Expenselog.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "' " & _
                              " OR (Expenselog.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "'))) "
                End If

            End If

            ' The clause is saved before the postback filters below are added, so the stored copy
            ' never holds the UID or search condition.
            Session("ELRevSqlWhere") = ELWhere

            ' A postback argument narrows the result further: text containing "UID:" selects one
            ' entry, and any other text is handed to the expense-log search helper.
            sPostArgs = IIf(Request.Form(postEventArgumentID) Is Nothing, String.Empty, Request.Form(postEventArgumentID))
            If sPostArgs <> String.Empty Then
                If sPostArgs.Contains("UID:") Then
                    ' The ID is the text between the first "UID:" and any later one; for example
                    ' "UID:123" adds " AND ELID = '123'" in the plain form or matches TEEL.ID in
                    ' the search form.
                    ELWhere += " AND " & IIf(pGetSearchQuery, "TEEL.ID", "ELID") & " = '" & sPostArgs.Split(New String() {"UID:"}, StringSplitOptions.None)(1).Replace("'", "''") & "'"
                Else
                    Dim oSearch As New clsSearch.WSSearch(clsSearch.enModule.ExpenseLog)
                    ELWhere = oSearch.AddWhereClause(ELWhere, sPostArgs, True)
                End If
            End If

            ' The select part and the where part are joined with nothing between them, so each
            ' part carries its own leading spaces.
            sReturnStr = ELSelect & ELWhere
        Catch ex As Exception
            ' Any failure while building the query returns an empty string rather than a partial
            ' one, so the caller has to check for empty before running it.
            sReturnStr = String.Empty
        End Try

        Return sReturnStr
    End Function
End Class
