' Imports time entries and expense log records into the current vendor bill, and keeps the
' line-entry fields in step with the chosen project. fp_fillTEGrid lists the vendor's ExpenseLog
' and TimeEntry rows that are not yet on any bill and binds them to grdFrmTE. On OK, fp_ClickOkTE
' collects the IDs of the checked rows and hands them to fp_fillItemReceivedFrmUnbilledTE. That
' method reloads those rows, saves the bill, writes the bill's ID onto each source row, refreshes
' the item grid and posts the bill to the AP tables. Each exit path that hides pnlfrmTE also
' re-enables Panel1, pnlVBItemDetails and pnlBottom, so the page is usable again.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Web.UI
Imports WebSuite.ClassesBase
Imports WebSuite.WorkFlowBilling
Imports WebSuite.BQAccounting.BqEngine
Imports WebSuite.BQAccounting.ClassesBase
Imports WebSuite.BQAccounting.MAPISpace
Imports WebSuite.BQAccounting.TimeLock
Imports WebSuite.ValraviaSpace
Imports WebSuite.PropertyBag
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI.DataVisualization

Partial Public Class frmVendorBills
    Inherits BasePage

    '@ TE Function Starts from Here

    Private Sub fp_ClickCloseTE()
        ' Closes the import panel and re-enables the three panels; fp_ClickOkTE repeats these same
        ' four steps on each of its exits.
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        pnlBottom.Enabled = True


    End Sub

    Protected Sub lnkOkTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOkTE.Click
        fp_ClickOkTE()
    End Sub

    Private Sub fp_ClickOkTE()
        Dim intCount As Short
        Dim strUnbilledTEID As String = ""

        ' An empty grid leaves nothing to import, so the close handler runs and no permission
        ' check or save takes place.
        If grdFrmTE.Items.Count = 0 Then
            lnkCloseTE_Click(Nothing, Nothing)
            Exit Sub
        End If

        ' Import is refused when giVB_AllowImport is false, or when approved bills may not be
        ' edited and this bill's ApprovalStatusVB is "2". The panels are restored before leaving
        ' so the page stays usable.
        If Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            pnlVBItemDetails.Enabled = True
            pnlBottom.Enabled = True
            Exit Sub
        End If

        ' Rows are only gathered when the hidden field reads "True"; otherwise the panel still
        ' closes and btnAdd_Click still runs.
        If HiddenFieldUnbilledTE.Value = "True" Then
            Try
                For intCount = 0 To grdFrmTE.Items.Count - 1
                    If CType(grdFrmTE.Items.Item(intCount).Cells(0).FindControl("chkSel"), CheckBox).Checked = True Then
                        ' Each checked row adds its cell-6 ID wrapped in braces; the SQL provider
                        ' also quotes it, other providers do not. For example, checked IDs A and B
                        ' under SQL give '{A}','{B}' once the trailing comma is removed.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strUnbilledTEID = strUnbilledTEID & "'{" & grdFrmTE.Items.Item(intCount).Cells(6).Text & "}',"
                        Else
                            strUnbilledTEID = strUnbilledTEID & "{" & grdFrmTE.Items.Item(intCount).Cells(6).Text & "},"
                        End If
                    End If
                Next
                ' Drops the trailing comma; with no row checked the string stays empty, and
                ' fp_fillItemReceivedFrmUnbilledTE returns before querying.
                If strUnbilledTEID <> "" Then
                    strUnbilledTEID = strUnbilledTEID.Remove((strUnbilledTEID.Length) - 1, 1)
                End If

                fp_fillItemReceivedFrmUnbilledTE(strUnbilledTEID)
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
        End If
        ' Whether or not an import happened, the panel closes, btnAdd_Click resets the entry area
        ' and the edit panel is hidden.
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        pnlBottom.Enabled = True
        btnAdd_Click(Nothing, Nothing)


        HideControls("Hide Edit Panel")

    End Sub


    ''' <summary>
    ''' Builds a UNION ALL of ExpenseLog rows (Type '0') and TimeEntry rows (Type '1') for the
    ''' vendor in txtVendorID whose VendorBillID is null; both halves must keep the same column
    ''' order and aliases for the union to work.
    ''' </summary>
    Private Sub fp_fillTEGrid()
        Dim dt As DataTable
        Dim strSQL As String
        Dim strClauseLabor As String
        Dim strClauseExpense As String

        Try

            strSQL = ""
            strClauseExpense = ""
            strSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID, ExpenseLog.ProjectID as ProjectID, "
            strSQL = strSQL & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            strSQL = strSQL & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            strSQL = strSQL & "'0' AS Type,ExpenseLog.ELXtra as Xtra "
            strSQL = strSQL & ",PurchaseTaxRate "
            strSQL = strSQL & "FROM ExpenseLog "
            strSQL = strSQL & "WHERE ExpenseLog.EmployeeID ='" & txtVendorID.Text.Replace("'", "''") & "' AND ExpenseLog.VendorBillID is null "

            ' Each ticked status box adds one term, joined by OR after the first. For example,
            ' Billed plus Unbilled gives "AND ( ExpenseLog.ELBilled='P'  OR
            ' ExpenseLog.ELBilled='N' ) ". With no box ticked the clause ends as "AND () " and is
            ' dropped, so every unassigned expense row for the vendor is listed.
            strClauseExpense = "AND ("
            If chkBilledTE.Checked = True Then
                strClauseExpense = strClauseExpense & " ExpenseLog.ELBilled='P' "
            End If
            If chkUnbilledTE.Checked = True Then
                If strClauseExpense <> "AND (" Then
                    strClauseExpense = strClauseExpense & " OR ExpenseLog.ELBilled='N' "
                Else
                    strClauseExpense = strClauseExpense & " ExpenseLog.ELBilled='N' "
                End If

            End If
            If chkApprovedUnbilledTE.Checked = True Then
                If strClauseExpense <> "AND (" Then
                    strClauseExpense = strClauseExpense & " OR (ExpenseLog.ELBilled='N' AND ApprovalStatus=2) "
                Else
                    strClauseExpense = strClauseExpense & "  ExpenseLog.ELBilled='N' AND ApprovalStatus=2 "
                End If

            End If


            strClauseExpense = strClauseExpense & ") "
            If strClauseExpense <> "AND () " Then
                strSQL = strSQL & strClauseExpense
            End If

            strSQL = strSQL & "UNION ALL "
            strSQL = strSQL & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,TimeEntry.ProjectID as " _
            & "ProjectID, TimeEntry.TEDescription as Description,  " _
            & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, " _
            & "TimeEntry.aHours as Units, TimeEntry.TEBillStatus AS BillStatus, " _
            & " '1' AS Type,TimeEntry.TEXtraWork as Xtra"

            ' TimeEntry has no purchase tax column, so a zero constant fills that slot: CDBL(0)
            ' under JET gives a Double, and other providers get the literal 0.00.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & ",CDBL(0) As PurchaseTaxRate "
            Else
                strSQL = strSQL & ",0.00 As PurchaseTaxRate "
            End If

            strSQL = strSQL & " FROM TimeEntry " _
            & "WHERE TimeEntry.EmployeeID ='" & txtVendorID.Text.Replace("'", "''") & "' AND TimeEntry.VendorBillID is null"


            ' Same clause logic for the labor half, but the starting text has a leading space, so
            ' the empty check below compares against " AND () ".
            strClauseLabor = " AND ("
            If chkBilledTE.Checked = True Then
                strClauseLabor = strClauseLabor & "  TimeEntry.TEBillStatus='P' "
            End If
            If chkUnbilledTE.Checked = True Then
                If strClauseLabor <> " AND (" Then
                    strClauseLabor = strClauseLabor & " OR TimeEntry.TEBillStatus='N' "
                Else
                    strClauseLabor = strClauseLabor & "  TimeEntry.TEBillStatus='N' "
                End If

            End If
            If chkApprovedUnbilledTE.Checked = True Then
                If strClauseLabor <> " AND (" Then
                    strClauseLabor = strClauseLabor & " OR (TimeEntry.TEBillStatus='N' AND ApprovalStatus=2) "
                Else
                    strClauseLabor = strClauseLabor & "  TimeEntry.TEBillStatus='N' AND ApprovalStatus=2 "
                End If

            End If

            strClauseLabor = strClauseLabor & ") "
            If strClauseLabor <> " AND () " Then
                strSQL = strSQL & strClauseLabor
            End If
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)

            ' Concatenating "" turns a missing session value into an empty string, so the project
            ' column header is only renamed when a custom label exists.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                grdFrmTE.Columns(1).HeaderText = Session("gs_Project_CusLabels_0")
            End If
            grdFrmTE.DataSource = dt
            grdFrmTE.DataBind()

            ' The first row is preselected and checked, so pressing OK without touching the grid
            ' imports that one row.
            If grdFrmTE.Items.Count > 0 Then
                grdFrmTE.SelectedIndex = 0
                CType(grdFrmTE.Items(0).FindControl("chkSel"), CheckBox).Checked = True
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' GuIDsSelected is the comma-separated, braced ID list built in fp_ClickOkTE and placed as-is
    ''' inside IN (...); an empty list returns at once without any query or update.
    ''' </summary>
    Private Sub fp_fillItemReceivedFrmUnbilledTE(ByVal GuIDsSelected As String)
        Dim dt As DataTable
        Dim strSQL As String
        Dim intCount As Integer
        Dim expCol As DataColumn
        Dim strExpression As String
        Dim strVendorBillID As String
        Dim strVendorBillID_AsString As String
        Dim strTEID As String
        Dim intIsService As Integer
        Dim sPurchaseTaxRate As Double
        Dim sSQL As String = ""


        Try

            strSQL = ""
            If GuIDsSelected = "" Then Exit Sub
            ' IsService is '0' for expense rows and '1' for time rows; the update loop below uses
            ' it to choose the table to write to.
            strSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            strSQL = strSQL & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            strSQL = strSQL & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            strSQL = strSQL & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELXtra AS Xtra, ApprovedBy, ApprovalStatus, ELPosted as Approved,EmployeeID , Classification  "
            strSQL = strSQL & ",IncomeAccountID,ExpenseAccountID,ClassID "
            strSQL = strSQL & ",PurchaseTaxRate "
            strSQL = strSQL & "FROM ExpenseLog "
            strSQL = strSQL & "WHERE ExpenseLog.ELID  in (" & GuIDsSelected & ")"

            strSQL = strSQL & "UNION ALL "
            strSQL = strSQL & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,'1' as IsService,TimeEntry.ProjectID as " _
            & "ProjectID, TimeEntry.TEDescription as Description,  " _
            & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, " _
            & "TimeEntry.aHours as Units, TimeEntry.TEBillStatus AS BillStatus, " _
            & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEXtraWork AS Xtra, ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID,Classification "

            strSQL = strSQL & ",IncomeAccountID,ExpenseAccountID,ClassID  "

            ' The time half again supplies a zero PurchaseTaxRate, matching the expense half's
            ' column.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = strSQL & ",CDBL(0) AS PurchaseTaxRate "
            Else
                strSQL = strSQL & ",0.0 AS PurchaseTaxRate "
            End If

            strSQL = strSQL & " From TimeEntry " _
            & "WHERE TimeEntry.TEID  in (" & GuIDsSelected & ");"


            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 1, 10, Session("MaximumRecords"), True)

            strExpression = ""
            ' ELUnits and aHours are text columns in the company database, so Units reads as text:
            ' Convert makes the product a number.
            strExpression = "Convert(Units, 'System.Double')*Cost"
            ' Amount is evaluated per row by the DataTable; for example, Units "2.5" and Cost 40
            ' give 100.
            expCol = New Data.DataColumn("Amount", Type.GetType("System.Double"), strExpression)
            dt.Columns.Add(expCol)

            ' Saves the vendor bill first so it has an ID to link to; when blnIsClosed is true
            ' after this call, no source rows are linked.
            Call fp_AddinVendorBillTable(False)

            If blnIsClosed Then
                Exit Sub
            End If
            ' This backend-compatible form goes straight into the UPDATE statements; the AP insert
            ' below strips its quotes, and the grid refresh uses the raw ViewState value.
            strVendorBillID = gf_GetBackendCompatibleGuidString(ViewState("VendorBillGuidID_AsString"))
            strTEID = Chr(34)
            For intCount = 0 To dt.Rows.Count - 1
                sPurchaseTaxRate = CDbl(dt.Rows(intCount).Item("PurchaseTaxRate"))
                intIsService = CInt(dt.Rows(intCount).Item("IsService"))
                ' Stores the parsed integer back into the row, replacing the '0'/'1' string the
                ' query returned.
                dt.Rows(intCount).Item("IsService") = intIsService
                strTEID = gf_GetBackendCompatibleGuidString(CStr(dt.Rows(intCount).Item("gID").ToString))

                ' Expense rows also get PurchaseTaxRate written back from the loaded row; time
                ' rows only receive VendorBillID.
                If intIsService = 0 Then
                    sSQL = "UPDATE ExpenseLog SET "
                    sSQL = sSQL & "VendorBillID = " & strVendorBillID & " "
                    sSQL = sSQL & ",PurchaseTaxRate = " & sPurchaseTaxRate & " "
                    sSQL = sSQL & " WHERE ELID =" & strTEID & ";"
                    Try
                        'Checking for Update Rights ...
                        If Session("giVB_AllowUpdate") = False Then
                            Exit Sub
                        End If
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                    Catch ex As Exception
                        ' A failure on one row is reported and the loop moves on to the next row,
                        ' so some rows can end up linked while others are not.
                        gp_ExceptionHandler(ex, False, "")
                    End Try
                ElseIf intIsService = 1 Then
                    sSQL = "UPDATE TimeEntry SET "
                    sSQL = sSQL & "VendorBillID = " & strVendorBillID & " "
                    sSQL = sSQL & " WHERE TEID =" & strTEID & ";"
                    Try
                        'Checking for Update Rights ...
                        If Session("giVB_AllowUpdate") = False Then
                            Exit Sub
                        End If
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)

                    Catch ex As Exception
                        gp_ExceptionHandler(ex, False, "")
                    End Try
                End If
            Next

            ' Reloads the bill's item grid so the newly linked entries appear as bill lines.
            strVendorBillID_AsString = ViewState("VendorBillGuidID_AsString")
            Call fp_fillGridVendorBillItems(strVendorBillID_AsString, 0)

            Call gp_InsertVBIntoAPTables(strVendorBillID.Replace("'", ""), PayeeType.VENDOR)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Links each row in dt to the bill whose BillNumber matches txtBillNo. fp_ExpenseOrService,
    ''' called on the row's ItemID, chooses ExpenseLog (0) or TimeEntry (1); any other result skips
    ''' the row. The bill ID is looked up again for every row, and both the bill ID and the row ID
    ''' are wrapped in braces and quotes.
    ''' </summary>
    Private Sub fp_SaveAndAppendToGridUnbilledTEndEX(ByRef dt As DataTable)
        Dim intCount As Integer
        Dim blnIsService As Integer
        Dim strSQL As String
        Dim strVendorBillGuid As String = ""

        strSQL = ""
        For intCount = 0 To dt.Rows.Count - 1
            blnIsService = fp_ExpenseOrService(CStr(dt.Rows(intCount).Item("ItemID").ToString))
            If blnIsService = 0 Then
                ' Both providers take the braced entry ID quoted in the WHERE clause.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "UPDATE ExpenseLog SET "
                    strSQL = strSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                    strSQL = strSQL & " WHERE ELID ='{" & dt.Rows(intCount).Item("gID").ToString & "}';"

                Else
                    strSQL = "UPDATE ExpenseLog SET "
                    strSQL = strSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                    strSQL = strSQL & " WHERE ELID ='{" & dt.Rows(intCount).Item("gID").ToString & "}';"
                End If
                Try
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
                Catch ex As Exception
                    ' An error is reported and the loop continues with the next row.
                    gp_ExceptionHandler(ex, False, "")
                End Try
            ElseIf blnIsService = 1 Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = "UPDATE TimeEntry SET "
                    strSQL = strSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                    strSQL = strSQL & " WHERE TEID ='{" & dt.Rows(intCount).Item("gID").ToString & "}';"
                Else
                    strSQL = "UPDATE TimeEntry SET "
                    strSQL = strSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' "
                    strSQL = strSQL & " WHERE TEID ='{" & dt.Rows(intCount).Item("gID").ToString & "}';"
                End If

                Try
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
                Catch ex As Exception
                    gp_ExceptionHandler(ex, False, "")
                End Try

            End If
        Next

    End Sub


    ''' <summary>
    ''' Sets pRate from Activity rates when the project in txtProj has ACRateSwitch on, and
    ''' otherwise from the Employee record of the vendor in txtVendorID; pIsBillRate picks the bill
    ''' rate over the cost rate. pRate keeps its incoming value when no row is read or an error is
    ''' caught.
    ''' </summary>
    Private Sub fp_GetCostRateBillRateFromActEmp(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef pRate As Double, ByVal pIsBillRate As Boolean)
        Dim oDRSet As IDataReader = Nothing
        Dim sSQL As String
        Try
            Dim ACRateSwitch As Object
            sSQL = "SELECT ACRateSwitch FROM project WHERE ProjectID='" & txtProj.Text.Trim().Replace("'", "''") & "'"
            ACRateSwitch = gf_ExecuteQueryScalar(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' An empty switch value falls through to the employee rates; only Employee rows with
            ' IsSub = -1 match that lookup.
            If ACRateSwitch <> "" AndAlso CBool(ACRateSwitch) Then
                sSQL = "SELECT AC_CostRate, AC_BillRate FROM Activity WHERE ActivityID='" & ActivityId.Replace("'", "''") & "'"
                oDRSet = gf_ExecuteReader(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                If (oDRSet.Read()) Then
                    If (pIsBillRate) Then
                        pRate = CType(oDRSet.Item("AC_BillRate"), Double)
                    Else
                        pRate = CType(oDRSet.Item("AC_CostRate"), Double)
                    End If
                End If
                gp_CloseReader(oDRSet)
            Else
                sSQL = "SELECT EmpCostRate, EmpBillRate FROM Employee WHERE IsSub=-1 AND EmployeeID='" & txtVendorID.Text.Trim().Replace("'", "''") & "'"
                oDRSet = gf_ExecuteReader(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                If (oDRSet.Read()) Then
                    If (pIsBillRate) Then
                        pRate = CType(oDRSet.Item("EmpBillRate"), Double)
                    Else
                        pRate = CType(oDRSet.Item("EmpCostRate"), Double)
                    End If
                End If
                gp_CloseReader(oDRSet)
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Closes the reader again so it is also released when Read or the cast throws.
            gp_CloseReader(oDRSet)
        End Try
    End Sub

    ''' <summary>
    ''' Reads back the stored BillNumber for the bill held in ViewState("VendorBillGuidID"), with
    ''' the ID formatted by gf_IsGuidMalformed for the WHERE clause.
    ''' </summary>
    Private Function ff_GetCorrectBillNumber() As String
        Dim strSQL As String
        Dim strRet As String

        strSQL = "SELECT BillNumber FROM VendorBill WHERE VendorBillID =" & gf_IsGuidMalformed(ViewState("VendorBillGuidID")) & ";"
        strRet = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))

        Return strRet

    End Function

    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        Dim ClassID As String
        Dim sSQL As String

        ' The activity is cleared before the item list is refilled for the new project; the blocks
        ' below that need both fields run only if txtActivity is non-empty after
        ' fp_FillActExpItems.
        txtActivity.Text = ""

        fp_FillActExpItems()
        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim() <> "" Then
            If chkdServiceOrExp.Checked Then
                chkXtra.Enabled = True
            Else
                ' Xtra is enabled in both branches, but only the expense branch sets whether it is
                ' checked.
                If (chkdServiceOrExp.Checked = False) Then ''Expense
                    chkXtra.Enabled = True
                    Dim objRet As String
                    sSQL = "SELECT ExpPartofContract FROM PROJECT WHERE PROJECTID= '" & txtProj.Text.Replace("'", "''") & "'"
                    objRet = gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDbConnection))
                    If objRet = "-1" Then 'If Expense is part of Contract Set the Xtra flag to unchecked
                        chkXtra.Checked = False
                    ElseIf (fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)) Then
                        chkXtra.Checked = True
                    Else
                        chkXtra.Checked = False
                    End If
                End If
            End If
        End If
        ' Refreshes the rates once both project and activity are set; focus moves to the activity
        ' box whenever a project is present.
        If (txtActivity.Text.Trim <> "" And txtProj.Text.Trim() <> "") Then
            'Get the Cost/Bill Rates according to the Activity/Employee Hybrid Model.
            fp_HandleSFS_EFSRates()
            txtActivity.Focus()

        ElseIf (txtProj.Text.Trim() <> "") Then
            txtActivity.Focus()
        End If

        If (txtActivity.Text.Trim <> "" And txtProj.Text.Trim() <> "") Then
            If chkdServiceOrExp.Checked Then
                ' Billable follows the status of the item as an Activity or as an Expense,
                ' depending on chkdServiceOrExp.
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Activity", txtProj.Text)
            Else
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)
            End If
        End If

        ' ClassFromProject stays False unless the project's class is found. An inactive class is
        ' shown by name in a read-only textbox; ReadOnly is lifted only while the text is set. An
        ' active class is selected in ddClassList. A project without a class resets the list to
        ' its first entry, and a class that is not found leaves the list unchanged.
        ViewState("ClassFromProject") = False
        sSQL = "SELECT ClassID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';"
        ClassID = gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDbConnection))
        If ClassID <> "" Then
            If gf_IsClassFound(ClassID) Then
                If gf_IsClassInActive(ClassID) Then
                    txtInactiveClass.Visible = True
                    txtInactiveClass.ReadOnly = False
                    txtInactiveClass.Text = gf_GetClassName(ClassID)
                    txtInactiveClass.ReadOnly = True
                Else
                    gf_HandleMissingComboItem(ddClassList, ClassID, False, True)
                    txtInactiveClass.Visible = False
                    txtInactiveClass.ReadOnly = True
                End If
                ViewState("ClassFromProject") = True
            End If
        Else
            ddClassList.SelectedIndex = 0
        End If

    End Sub

End Class
