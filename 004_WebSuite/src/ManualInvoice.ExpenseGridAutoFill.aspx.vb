' Builds the expense lines of a manual invoice and drives the auto-fill that rebuilds the invoice
' grid from a project's pending time and expense records. AutoFill clears the shared DataTable
' kept in session and resets page state while keeping the current client selection. It then runs
' the processing routines when no edit is pending, and calls the time and expense population
' routines before binding the grid. fp_PopupateGridEL adds one DataTable row per expense record or
' grouped item, and writes the same values into parallel page arrays at the same index, starting
' at fi_RowNum. The two existence checks count pending records for a session batch GUID and alert
' the user when there are none.
Imports System.Data.Odbc
Imports System.Web
Imports System.Web.Security
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Web.UI.WebControls.Panel
Imports System.Web.UI

Partial Public Class ManualInvoice
    Inherits BasePage

#Region "Display Items"

    ''' <summary>
    ''' Builds one SQL query from the page options, reads it, and appends invoice rows plus array
    ''' entries. When lb_FromBS is True, an "Expenses" header row is inserted before the first
    ''' record, and non-billable records are always excluded. Because only ELBillable -1 or 1 pass
    ''' that filter, no "(No Charge)" rows can come from that path. The description is "Expenses"
    ''' alone because str_Description is still empty at that point.
    ''' </summary>
    Private Sub fp_PopupateGridEL(Optional ByVal lb_FromBS As Boolean = False)
        '-------------------------------------------------------------
        ' Purpose: to populate the Manual Invoice Expense Entries 
        ' 
        ' Modification history:
        '
        ' Date      Reason
        ' 08/15/2005   Bug fix 184290-Currency Formatting
        '-------------------------------------------------------------
        Dim str_EL_SQL, str_Period, str_Description, sUnits As String
        Dim str_Begin, str_End As String
        Dim mydr As IDataReader
        Dim drNew As DataRow
        Dim lb_ShowGroupLabel As Boolean
        Dim lb_FirstItem As Boolean
        Dim i As Integer 'For column differences

        ' ld_Markup is reused: it first holds a markup or the summed tax percent, and it ends up
        ' as the tax percent written to the row.
        Dim ld_AmtItemWUD, ld_TaxAmt, ld_PreMarkup, ld_Rate As Double
        Dim ld_Markup, ld_TaxPercent, ldblTax1, ldblTax2, ldblTax3 As Double
        Dim lb_IsNoTax, lb_IsNoItemTax As Boolean
        Dim li_ArrayNum As Integer

        str_EL_SQL = "" : mydr = Nothing : str_Description = ""
        ' With no project entered, nothing is added and fi_RowNum stays as it was.
        If txtProjectID.Text.Trim = "" Then Exit Sub
        Try
            ' CDate throws on an unreadable date; the Catch then reports it and no rows are added.
            str_Begin = gf_ConvertDateToString(CDate(txtBuildDateFrom.Text).Day, CDate(txtBuildDateFrom.Text).Month, CDate(txtBuildDateFrom.Text).Year)
            str_End = gf_ConvertDateToString(CDate(txtBuildDateTo.Text).Day, CDate(txtBuildDateTo.Text).Month, CDate(txtBuildDateTo.Text).Year)

            str_Begin = MakeUSDate(str_Begin, False)
            str_End = MakeUSDate(str_End, False)
            ' Ungrouped mode returns one row per expense record that is pending ('L'), posted
            ' (-1), within the date range and tagged with this session's batch GUID.
            If chkGroupbyItem.Checked = False Then
                str_EL_SQL = "SELECT ELDate as pELDate,ELDescription as pELDescription, ExpID as pExpID,ELUnits as pELUnits, "
                str_EL_SQL = str_EL_SQL & "ELCost as pELCost, ELMarkup as pELMarkup, ELChgAmt as pELChgAmt, ELBillable as pELBillable, "
                str_EL_SQL = str_EL_SQL & "ELTax1 as pELTax1, ELTax2 as pELTax2, ELTax3 as pELTax3, WUD as pWUD "
                str_EL_SQL = str_EL_SQL & ",IncomeAccountID,ExpenseAccountID,ClassID"
                str_EL_SQL = str_EL_SQL & " FROM ExpenseLog "
                str_EL_SQL = str_EL_SQL & "WHERE ELBilled='L' AND " & "ProjectID= '" & _
                            txtProjectID.Text.Trim.Replace("'", "''") & "' AND ELPosted=-1 AND (ELDate BETWEEN "
                ' The SQL provider takes quoted date and GUID strings. Every other provider gets
                ' the Jet-style #date# delimiters and a {guid {...}} literal.
                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        str_EL_SQL = str_EL_SQL & "'" & str_Begin & "' AND '" & str_End & "')"
                        str_EL_SQL = str_EL_SQL & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}'" '8488
                    Case Else
                        str_EL_SQL = str_EL_SQL & "#" & str_Begin & "# AND #" & str_End & "#)"
                        str_EL_SQL = str_EL_SQL & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}}" '8488
                End Select
                ' Non-billable records are dropped unless the user asked to include them, and they
                ' are always dropped when the call comes from the lb_FromBS path.
                If chkNonBilllableItems.Checked = False Or lb_FromBS = True Then
                    str_EL_SQL = str_EL_SQL & " AND (Elbillable=-1 or ElBillable = 1) "
                End If
                str_EL_SQL = str_EL_SQL & " ORDER BY ELDate;"
            Else
                ' Grouped mode returns one row per ExpID and billable flag. pELCost is a
                ' markup-weighted average cost. For example, record A has cost 10, units 2, markup
                ' 0, and record B has cost 20, units 1, markup 100. The numerator is 20+40=60 and
                ' the denominator is 2+2=4, giving 15.
                str_EL_SQL = "SELECT MAX(ELDate) as pELDate,MAX(ELDescription) as pELDescription, ExpID as pExpID,SUM(ELUnits) as pELUnits, "
                str_EL_SQL = str_EL_SQL & "(SUM(ELCost*ELUnits*(1+ELMarkup/100))/(SUM(ELUnits*(1+ELMarkup/100)))) as pELCost, "
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ' The markup is weighted by cost×units, so the example gives
                    ' (0+2000)/(20+20)=50. A zero cost total is replaced by 1 in the divisor,
                    ' using CASE for SQL and IIF for the other syntax.
                    str_EL_SQL = str_EL_SQL & "(SUM(ELCost*ELUnits*ELMarkup)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELMarkup, "
                Else
                    str_EL_SQL = str_EL_SQL & "(SUM(ELCost*ELUnits*ELMarkup)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELMarkup, "
                End If
                str_EL_SQL = str_EL_SQL & "SUM(ELChgAmt) as pELChgAmt, "
                str_EL_SQL = str_EL_SQL & "ELBillable as pELBillable, "
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ' Each tax percent is weighted by cost×units in the same way, with the same
                    ' zero-divisor guard.
                    str_EL_SQL = str_EL_SQL & "(SUM(ELCost*ELTax1*ELUnits)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELTax1, " & _
                                        "(SUM(ELCost*ELTax2*ELUnits)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELTax2, " & _
                                        "(SUM(ELCost*ELTax3*ELUnits)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELTax3"
                Else
                    str_EL_SQL = str_EL_SQL & "(SUM(ELCost*ELTax1*ELUnits)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELTax1, " & _
                                        "(SUM(ELCost*ELTax2*ELUnits)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELTax2, " & _
                                        "(SUM(ELCost*ELTax3*ELUnits)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELTax3"
                End If
                ' WUD is averaged over the group. The account and class columns take the largest
                ' value in the group.
                str_EL_SQL = str_EL_SQL & ", AVG(WUD) as pWUD "
                str_EL_SQL = str_EL_SQL & ", MAX(PurchaseTaxRate) AS PurchaseTaxRate  "
                str_EL_SQL = str_EL_SQL & ",MAX(ExpenseLog.IncomeAccountID) as IncomeAccountID,MAX(ExpenseLog.ExpenseAccountID) As ExpenseAccountID,MAX(ExpenseLog.ClassID) AS ClassID "
                str_EL_SQL = str_EL_SQL & "FROM ExpenseLog "

                str_EL_SQL = str_EL_SQL & "WHERE (((ELBilled)='L') AND "
                str_EL_SQL = str_EL_SQL & "((ProjectID)= '" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "') "
                str_EL_SQL = str_EL_SQL & "AND ((ELPosted)=-1)) "

                Select Case UCase(Session("gs_DataProvider").ToString())
                    Case "SQL"
                        str_EL_SQL = str_EL_SQL & " AND (ELDate BETWEEN '" & str_Begin & "' AND '" & _
                        str_End & "') "
                        str_EL_SQL = str_EL_SQL & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}'" '8488
                    Case Else
                        str_EL_SQL = str_EL_SQL & " AND (ELDate BETWEEN #" & str_Begin & "# AND #" & _
                        str_End & "#) "
                        str_EL_SQL = str_EL_SQL & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}}" '8488
                End Select
                If chkNonBilllableItems.Checked = False Or lb_FromBS = True Then
                    str_EL_SQL = str_EL_SQL & " AND (Elbillable=-1 or ElBillable = 1) "
                End If
                ' Grouping on ELBillable as well as ExpID keeps the billable and no-charge records
                ' of one item in separate rows.
                str_EL_SQL = str_EL_SQL & "GROUP BY ExpID, ELBillable "
                str_EL_SQL = str_EL_SQL & " ORDER BY MAX(ELDate);"

            End If

            ' Indexes continue from fi_RowNum, the next free slot left by earlier population, so
            ' expense rows follow rows added before this call.
            li_ArrayNum = 0
            li_ArrayNum = fi_RowNum
            lb_FirstItem = True

            lb_IsNoItemTax = False
            If CDbl(gf_ExecuteQueryScalar("SELECT METNoItemTax FROM Project WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))) = -1 Then lb_IsNoItemTax = True


            mydr = gf_ExecuteReader(str_EL_SQL, CType(Session("cnGlobal"), OleDbConnection))

            Do While mydr.Read = True
                ' The date prefix "date - " is padded on the left to 19 characters.
                If chkShowDates.Checked = True Then
                    str_Period = DateValue(mydr("pELDate")) & " - "
                    str_Period = str_Period.PadLeft(19)
                Else
                    str_Period = ""
                End If
                ' The header row takes up an array index of its own, has ExpFlag False and item
                ' type 1, and is added at most once per call.
                If lb_FirstItem = True And lb_FromBS = True Then
                    drNew = f_dtManInv.NewRow
                    drNew("Description") = str_Description & "Expenses"
                    drNew("Amount") = 0
                    drNew("PercentComplete") = DBNull.Value
                    drNew("Taxpercent") = 0
                    drNew("TaxAmt") = 0
                    drNew("ArrayNum") = li_ArrayNum
                    drNew("ExpFlag") = False
                    drNew("ItemRate") = 0
                    drNew("ItemUnits") = 0
                    drNew("ManInvItemID") = ""
                    drNew("ManInvItemType") = 1
                    f_dtManInv.Rows.Add(drNew)

                    fs_MIDescription(li_ArrayNum) = str_Description
                    fs_MIAmt(li_ArrayNum) = 0
                    fs_PercentComplete(li_ArrayNum) = ""
                    fd_MITax(li_ArrayNum) = 0
                    fd_MITaxAmt(li_ArrayNum) = 0
                    fd_MITot(li_ArrayNum) = 0
                    fd_MIPercentCompleteToTal(li_ArrayNum) = 0
                    fb_ExpFlag(li_ArrayNum) = False

                    li_ArrayNum = li_ArrayNum + 1
                    lb_FirstItem = False
                End If
                str_Description = str_Period & mydr("pElDescription")
                'If there is nocharge for reimbursable expense then the amount will automatically added to manual journal entries
                If mydr("pElBillable") = 0 Then
                    drNew = f_dtManInv.NewRow
                    drNew("Description") = str_Description & " (No Charge)"
                    drNew("Amount") = 0
                    drNew("PercentComplete") = DBNull.Value
                    drNew("Taxpercent") = 0
                    drNew("TaxAmt") = 0
                    drNew("TotalAmt") = 0
                    drNew("ArrayNum") = li_ArrayNum
                    drNew("ExpFlag") = True
                    drNew("ManInvItemID") = mydr("pExpID") & ""
                    drNew("ManInvItemType") = "0"
                    f_dtManInv.Rows.Add(drNew)

                    fp_AddListEntry()
                    fs_MIDescription(li_ArrayNum) = str_Description
                    fs_MIAmt(li_ArrayNum) = 0
                    fs_PercentComplete(li_ArrayNum) = ""
                    fd_MITax(li_ArrayNum) = 0
                    fd_MITaxAmt(li_ArrayNum) = 0
                    fd_MITot(li_ArrayNum) = 0
                    fd_MIPercentCompleteToTal(li_ArrayNum) = 0
                    fb_ExpFlag(li_ArrayNum) = True
                    fs_ItemID(li_ArrayNum) = mydr("pExpID") & ""
                    fs_ItemType(li_ArrayNum) = "0"
                Else
                    ' Amount = cost × units × WUD × (1 + markup/100). For example, cost 50, units
                    ' 2, WUD 1 and markup 10 give 110.
                    ld_AmtItemWUD = mydr("pElcost") * mydr("pELUnits")
                    ld_AmtItemWUD = ld_AmtItemWUD * mydr("pWUD")
                    If IsDBNull(mydr("pELMarkup")) <> True Then
                        ld_AmtItemWUD = ld_AmtItemWUD * (1 + (mydr("pELMarkup")) / 100)
                    End If
                    ' Grouped rows get their percent from the charged amount against the computed
                    ' amount. A charge of 121 on 110 gives 10, so the tax becomes 121-110=11.
                    ' Ungrouped rows sum their three tax percents instead.
                    If chkGroupbyItem.Checked = True Then
                        If ld_AmtItemWUD <> 0 Then ld_Markup = (mydr("pELChgAmt") - ld_AmtItemWUD) / ld_AmtItemWUD * 100 Else ld_Markup = 0
                    Else
                        ld_Markup = 0.0
                        ' DBNull converts to an empty string, so null tax columns are skipped
                        ' rather than added.
                        If mydr("pElTax1").ToString <> "" Then ld_Markup = ld_Markup + mydr("pElTax1")
                        If mydr("pElTax2").ToString <> "" Then ld_Markup = ld_Markup + mydr("pElTax2")
                        If mydr("pElTax3").ToString <> "" Then ld_Markup = ld_Markup + mydr("pElTax3")
                    End If

                    ' Tax = percent × 0.01 × amount. For example, a 7% total on 110 gives 7.7. The
                    ' percent is then recomputed from tax ÷ amount, which returns the same value
                    ' except that a zero amount forces it to 0.
                    ld_TaxAmt = ld_Markup * 0.01 * ld_AmtItemWUD
                    If ld_AmtItemWUD = 0 Then
                        ld_Markup = 0 ' so we don't get a div by 0 warning
                    Else
                        ld_Markup = ld_TaxAmt / ld_AmtItemWUD * 100
                    End If

                    drNew = f_dtManInv.NewRow

                    ' FormatNumber with -1 rounds to the regional default number of decimals. The
                    ' resulting string is converted back to Double, so the row and the arrays both
                    ' hold the rounded values.
                    ld_AmtItemWUD = FormatNumber(ld_AmtItemWUD, -1)
                    ld_TaxAmt = FormatNumber(ld_TaxAmt, -1)

                    drNew("Description") = str_Description
                    drNew("Amount") = ld_AmtItemWUD
                    drNew("PercentComplete") = DBNull.Value
                    ' The displayed percent uses the session's decimal setting, while fd_MITax
                    ' keeps the unrounded percent.
                    drNew("Taxpercent") = FormatNumber(ld_Markup, Session("No_Decimals")) '8508
                    drNew("TaxAmt") = ld_TaxAmt
                    ' The total is the rounded amount plus the rounded tax, which matches fd_MITot
                    ' below.
                    drNew("TotalAmt") = drNew("Amount") + ld_TaxAmt
                    drNew("ArrayNum") = li_ArrayNum
                    drNew("ExpFlag") = True
                    drNew("ManInvItemID") = mydr("pExpID") & ""
                    drNew("ManInvItemType") = "0"

                    fp_AddListEntry()

                    ' Null account IDs fall back to the default income and expense accounts, in
                    ' the row and in the arrays alike.
                    If mydr("IncomeAccountID") Is DBNull.Value Then
                        drNew("IncomeAccountID") = ccDefaultIncomeAccount
                        f_AL_IncomeAccountID(li_ArrayNum) = ccDefaultIncomeAccount
                    Else
                        drNew("IncomeAccountID") = mydr("IncomeAccountID")
                        f_AL_IncomeAccountID(li_ArrayNum) = mydr("IncomeAccountID").ToString
                    End If

                    If mydr("ExpenseAccountID") Is DBNull.Value Then
                        drNew("ExpenseAccountID") = ccDefaultExpenseAccount
                        f_AL_ExpenseAccountID(li_ArrayNum) = ccDefaultExpenseAccount
                    Else
                        drNew("ExpenseAccountID") = mydr("ExpenseAccountID")
                        f_AL_ExpenseAccountID(li_ArrayNum) = mydr("ExpenseAccountID").ToString
                    End If

                    ' In grouped mode the rate is the weighted average cost and the units are the
                    ' summed units.
                    drNew("ItemRate") = mydr("pElCost")
                    fd_Rate(li_ArrayNum) = mydr("pElCost")
                    drNew("ItemUnits") = mydr("pELUnits")
                    fd_Units(li_ArrayNum) = mydr("pELUnits")

                    fs_MIDescription(li_ArrayNum) = str_Description
                    fs_MIAmt(li_ArrayNum) = ld_AmtItemWUD
                    fs_PercentComplete(li_ArrayNum) = ""
                    fd_MITax(li_ArrayNum) = ld_Markup
                    fd_MITaxAmt(li_ArrayNum) = ld_TaxAmt
                    fd_MITot(li_ArrayNum) = ld_AmtItemWUD + ld_TaxAmt
                    ' The percent-complete total holds the pre-tax amount.
                    fd_MIPercentCompleteToTal(li_ArrayNum) = ld_AmtItemWUD
                    fb_ExpFlag(li_ArrayNum) = True
                    fs_ItemID(li_ArrayNum) = mydr("pExpID") & ""
                    fs_ItemType(li_ArrayNum) = "0"

                    f_dtManInv.Rows.Add(drNew)
                    ' This flag is set only when a chargeable expense row is added, not for
                    ' no-charge or header rows.
                    Me.ViewState("HasTE_EL_Entries") = True
                End If
                ' The index advances for every record read, no-charge rows included, so row
                ' ArrayNum and array slots stay aligned.
                li_ArrayNum = li_ArrayNum + 1
            Loop
            ' Both counters hold the next free index. AutoFill reads fi_LastRowNum to tell whether
            ' anything was added.
            fi_RowNum = li_ArrayNum
            fi_LastRowNum = fi_RowNum

        Catch ex As Exception
            ' On error, rows already added stay in the table, and fi_RowNum keeps its value from
            ' before the call.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The reader is closed on every path, including after an exception.
            gp_CloseReader(mydr)
            drNew = Nothing

        End Try

    End Sub

#End Region

#Region "AutoPopulate Button"
    ''' <summary>
    ''' Rebuilds the manual invoice grid from the project's pending time and expense records within
    ''' the chosen date range, then refreshes totals. It may also remove the user's pending
    ''' manual-invoice journal entries.
    ''' </summary>
    Private Sub AutoFill()
        Dim str_SessionGUID As String
        Dim lsql_TEList, lsql_ELList, str_Begin, str_End As String
        If txtProjectID.Text.Trim = "" Then Exit Sub

        fp_ShowHiddenGridColumns(True)

        ddEstimate.SelectedValue = ""
        ddBudget.SelectedValue = "" 'TTP 1541
        ' The session table is cleared in place, refilled by the population routines, and written
        ' back to session afterwards.
        f_dtManInv = CType(Session("MInvmyTable"), DataTable)
        f_dtManInv.Clear()

        ' The client and contact IDs are saved here and restored after fp_ResetGlobalVariables, so
        ' the reset does not lose them.
        Dim lscurrClientID As String = fs_CurrClientID
        Dim lscurrCliConID As String = fs_CurrCliConID

        fp_ResetGlobalVariables(True)
        fp_ShowAvailableRetainer()

        fs_CurrClientID = lscurrClientID
        fs_CurrCliConID = lscurrCliConID

        '-------------------------------------------------------------
        ' Purpose: to add all TE- Work Billable entries to the 
        ' Manual Invoice.
        ' Auto- By Project Number and Billing Date Range for all records flagged
        ' as billable. Uses the dates from Begin and End dates to filter 
        ' results.
        '------------------------------------------------------------------------------------------------
        Try
            ' The existence checks read the project from this session key.
            Me.Session("BR_TEDProjectID") = Trim(txtProjectID.Text)

            If Me.Session("BR_TEDProjectID") = "" Then Exit Sub

            str_Begin = gf_ConvertDateToString(CDate(txtBuildDateFrom.Text).Day, CDate(txtBuildDateFrom.Text).Month, CDate(txtBuildDateFrom.Text).Year)
            str_End = gf_ConvertDateToString(CDate(txtBuildDateTo.Text).Day, CDate(txtBuildDateTo.Text).Month, CDate(txtBuildDateTo.Text).Year)

            ' The running totals and processed counters are reset before any population runs.
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0
            str_Begin = MakeUSDate(str_Begin, False)
            str_End = MakeUSDate(str_End, False)
            ' Not processed as routine to avoid extra processing by pop me.grids. Therefore, the routing should
            ' Not run again if aleady initiated.

            If fb_IsTEELEdited = False Then   ' first time entrance by post back
                fp_ProcessTEELforN()

                fi_CurrTEProcessed = -1
                fp_CurrTEProcessedForL(str_Begin, str_End) '8491

                fi_CurrExpProcessed = -1
                fp_CurrExpProcessedForL(str_Begin, str_End) '8491

            End If
            fb_IsTEELEdited = False
            ' Order matters here: time rows go in first, expense rows continue from the index they
            ' leave, and only then is the grid bound.
            fp_PopupateGridTE(False)
            fp_PopupateGridEL(False)
            fp_PopulateManualInvoiceGrid(0, False)

            grdManualInv.SelectedIndex = -1

            Session("MInvmyTable") = f_dtManInv
            Dim li_RowNum As Integer = f_dtManInv.Rows.Count - 1

            ' A value of zero or less means neither routine added a row, so an alert built from
            ' the session's custom labels is registered for the client.
            If fi_LastRowNum <= 0 Then
                lsql_TEList = "There are no approved billable " & Session("TECustomLabel") & " or " _
                & Session("EC_CustomLabel") & " records for this " _
                & Session("gs_Project_CusLabels_0")
                lsql_TEList = lsql_TEList & " for the selected date range."
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','" & lsql_TEList & "'); </script>")
            End If

            ' Project details and array totals are recomputed only after every row is in place.
            fs_getSelProjectDetail(False)
            fp_CalcArrayTotsLoop()

            'Need to Delete existing Journal Entries (mrwJournal) IF they exist.
            If fb_DeleteJournalEntries = True Then
                ' Removes this user's journal entries of type 5 whose LinkID matches the
                ' manual-invoice pattern. The flag is then cleared so the delete runs only once.
                Dim lsql_Delete As String = "DELETE FROM ProjectJournal WHERE JType = 5 AND LinkID Like 'ManInv{}' AND EmployeeID='" & Replace(Session("gs_UserID").ToString, "'", "''") & "'"
                gf_ExecuteQuery(CType(Me.Session("cnGlobal"), OleDbConnection), lsql_Delete)
                fb_DeleteJournalEntries = False
            End If
            lblsubtotal.Focus()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Counts this project's pending, posted time entries in the time-detail batch, identified by
    ''' that session's GUID.
    ''' </summary>
    Private Function fp_TimeEntriesExist() As Boolean
        Dim lsql_Chk As String = "SELECT COUNT(TEID) FROM TimeEntry WHERE TEBillStatus='L' AND"
        ' Here only "JET" gets the {guid} literal, and every other provider gets a quoted string.
        Select Case UCase(Session("gs_DataProvider"))

            Case "JET"
                lsql_Chk = lsql_Chk & " ( BRID = {guid {" & Session("TEDetails_SessionGUID").ToString & "}} ) AND "
            Case Else
                lsql_Chk = lsql_Chk & " ( BRID = '{" & Session("TEDetails_SessionGUID").ToString & "}' ) AND "

        End Select
        lsql_Chk = lsql_Chk & "ProjectID='" & Session("BR_TEDProjectID").ToString.Replace("'", "''") & "' AND TEPosted=-1;"

        Try
            ' A zero count shows the alert and returns False. If the query throws, the function
            ' also returns False and hands the error to gp_ExceptionHandler.
            If CInt(gf_ExecuteQueryScalar(lsql_Chk, CType(Session("cnGlobal"), OleDbConnection))) > 0 Then
                fp_TimeEntriesExist = True
            Else
                Alert.Show("There are no associated " + Session("TECustomLabel") + " entries for the selected " + Session("gs_Project_CusLabels_0") + ".", "", False, "", Me.Page.Title)
                fp_TimeEntriesExist = False
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    ''' <summary>
    ''' Counts this project's pending, posted expense records in the expense-detail batch, and uses
    ''' the expense custom label in the alert.
    ''' </summary>
    Private Function fp_ExpenseEntriesExist() As Boolean
        Dim lsql_Chk As String = "SELECT COUNT(ELID) FROM ExpenseLog WHERE ELBilled='L' AND "
        Select Case UCase(Session("gs_DataProvider"))

            Case "JET"
                lsql_Chk = lsql_Chk & " ( BRID = {guid {" & Session("ExpDetails_SessionGUID").ToString & "}} ) AND "
            Case Else
                lsql_Chk = lsql_Chk & " ( BRID = '{" & Session("ExpDetails_SessionGUID").ToString & "}' ) AND "

        End Select
        lsql_Chk = lsql_Chk & " ProjectID= '" & Session("BR_TEDProjectID").ToString.Replace("'", "''") & "' " & _
                            "AND ELPosted = -1 "

        Try
            ' Same rule as the time-entry check: False on zero count with an alert, False through
            ' gp_ExceptionHandler on error.
            If CInt(gf_ExecuteQueryScalar(lsql_Chk, CType(Session("cnGlobal"), OleDbConnection))) > 0 Then
                fp_ExpenseEntriesExist = True
            Else
                Alert.Show("There are no associated " + Session("ELCustomLabel") + " entries for the selected " + Session("gs_Project_CusLabels_0") + ".", "", False, "", Me.Page.Title)
                fp_ExpenseEntriesExist = False
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function
#End Region

End Class
