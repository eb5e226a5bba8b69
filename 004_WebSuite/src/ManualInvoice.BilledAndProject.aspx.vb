' Manual invoice page logic that ties time entries and expenses to an invoice transaction, and
' reloads project settings when the project changes. fp_TEProcessedForB and fp_ExpProcessedForB
' move rows reserved under the session GUID from status 'L' to 'P' and stamp them with
' fg_CurrTransID. They then reload every row carrying that transaction ID, number the lines and
' save them back through a command builder; the time-entry pass also rescales WUD. Changing the
' project runs txtProjectID_TextChanged, which ends in fs_getSelProjectDetail; that method refills
' f_dsProject and sets the tax, class, account and fixed-fee fields that the totals and
' class-assignment methods read. Each SQL string is built twice, on Session("gs_DataProvider"):
' "SQL" uses quoted '{guid}' text, and other providers use the {guid {...}} literal.
Imports BQAcct2015
Imports BQTimeLock2015Netx64
Imports System.Math
Imports CTSY.Parse
Imports System.data.OleDb
Imports Microsoft.Exchange.WebServices.Data

Partial Public Class ManualInvoice
    Inherits BasePage

    ''' <summary>
    ''' Runs in three steps: an UPDATE claims the reserved rows, a SUM query derives one WUD
    ''' multiplier, and a DataTable pass numbers the lines and applies the multiplier. The UPDATE is
    ''' sent on its own, so if a later step throws, the claimed rows stay as 'P' with the new
    ''' TransactionID.
    ''' </summary>
    Private Sub fp_TEProcessedForB()
        'This sub sets the TE's for the current projectID to billed status 'B'

        Dim lo_OleDBCommandBuilder As OleDbCommandBuilder
        Dim lo_OleDBDataAdapter As OleDbDataAdapter

        Dim sNewQuery As String
        ' Stays at 1.0 unless both the database sum and the on-screen amount are non-blank and
        ' non-zero.
        Dim ld_WUDMultiplier As Double
        Dim lstr_ServicesAmt As String
        Dim lstr_ServiceTaxAmt As String
        Dim lstr_ExtraWorkAmt As String

        Dim ldt_TimeEntry As DataTable
        Dim li_line As Integer
        Dim ld_TimeEntryRow As DataRow
        Dim lex_Error As Exception
        Try
            sNewQuery = ""
            ' Both branches write TransactionID as plain quoted text; only the WHERE clause
            ' differs in how the GUID is written.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sNewQuery = "UPDATE TimeEntry SET TEBillStatus = 'P', "
                sNewQuery = sNewQuery & "BRID = NULL, "
                sNewQuery = sNewQuery & " TransactionID = '" & fg_CurrTransID.ToString & "'"
                'Only updating those TEs that were selected on the last BR.
                sNewQuery = sNewQuery & " WHERE (TEBillStatus='L' AND "
                ' Matching BRID to this session's GUID limits the update to rows this session
                ' reserved; rows that another session reserved keep status 'L'.
                sNewQuery = sNewQuery & " BRID = '{" & Session("ManInv_SessionGUID").ToString & "}' AND "
                sNewQuery = sNewQuery & " ProjectID= '" & Replace(Me.txtProjectID.Text.Trim, "'", "''") & "') AND "
                sNewQuery = sNewQuery & " TEPosted=-1;"

            Else
                sNewQuery = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'P', "
                sNewQuery = sNewQuery & "TE.BRID = NULL, "
                sNewQuery = sNewQuery & " TE.TransactionID = '" & fg_CurrTransID.ToString & "'"
                'Only updating those TEs that were selected on the last BR.
                sNewQuery = sNewQuery & " WHERE (TE.TEBillStatus='L' AND "
                sNewQuery = sNewQuery & " TE.BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}} AND "
                sNewQuery = sNewQuery & " TE.ProjectID= '" & Replace(Me.txtProjectID.Text.Trim, "'", "''") & "') AND "
                sNewQuery = sNewQuery & " TE.TEPosted=-1;"
            End If
            ' Must run before the SUM and SELECT queries below, because those find rows only by
            ' the TransactionID set here.
            gf_ExecuteQuery(Session("cnGlobal"), sNewQuery)

            'Update the TE TEBill with the proper calculated WUD value
            '(don't simply assign 1 to calculate the WUD)

            'Calculate WUD multiplying factor
            sNewQuery = "SELECT SUM(WUD * TEHours * TEBillRate * ( 1 + (TETax1 + TETax2 + TETax3 ) /100 )) AS ServiceTaxAmt FROM TimeEntry WHERE TransactionID = "
            ' Each row adds WUD*TEHours*TEBillRate*(1+(TETax1+TETax2+TETax3)/100); for example WUD
            ' 1, 10 hours, rate 100 and taxes 5, 0 and 0 give 1050.
            sNewQuery += IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            ' Only rows with a non-zero TEBill count toward the sum.
            sNewQuery += " AND TEBill<>0 "
            ' Holds the stored amount including tax, which is the denominator of the multiplier.
            lstr_ServicesAmt = gf_ExecuteQueryScalar(sNewQuery, Session("cnGlobal"))
            ' The target amount is the service amount plus service tax from the page; CDbl throws
            ' on blank or non-numeric text, which jumps to Catch and skips numbering and
            ' rescaling.
            lstr_ServiceTaxAmt = CDbl(txtServiceAmt.Text) + CDbl(txtServiceTaxAmt.Text)
            ' Appending to the same query keeps the TEBill<>0 filter, so this sums the billable
            ' extra-work rows only.
            sNewQuery += " AND TEXtraWork<>0"
            lstr_ExtraWorkAmt = gf_ExecuteQueryScalar(sNewQuery, Session("cnGlobal"))
            ' A missing or blank sum becomes "0" so the subtractions below have a number to use.
            If lstr_ExtraWorkAmt Is Nothing OrElse lstr_ExtraWorkAmt.Trim = "" Then lstr_ExtraWorkAmt = "0"
            ld_WUDMultiplier = 1.0

            If lstr_ServicesAmt.Trim <> "" And lstr_ServicesAmt.Trim <> "0" And lstr_ServiceTaxAmt.Trim <> "" And lstr_ServiceTaxAmt.Trim <> "0" Then
                ' With skipWUDXtraTE set, extra-work amounts are taken out of both sides. For
                ' example, DB 1000, extra 200 and screen 900 give (900-200)/(1000-200) = 0.875.
                If ViewState("skipWUDXtraTE") = True Then

                    ' The string subtraction is done as Double, and its result is parsed back as
                    ' currency text; a difference of zero or less leaves the multiplier at 1.
                    If Decimal.Parse(lstr_ServicesAmt - lstr_ExtraWorkAmt, System.Globalization.NumberStyles.Currency) > 0 Then
                        Dim ld_WUDMultiplier1 As Double = CDec(Decimal.Parse(lstr_ServiceTaxAmt - lstr_ExtraWorkAmt, System.Globalization.NumberStyles.Currency) / Decimal.Parse(lstr_ServicesAmt - lstr_ExtraWorkAmt, System.Globalization.NumberStyles.Currency))
                        ld_WUDMultiplier = ld_WUDMultiplier1.ToString
                    Else
                        ld_WUDMultiplier = CDbl("1")
                    End If
                Else
                    ' Without the flag the ratio is screen over database, e.g. 900/1000 = 0.9.
                    If Decimal.Parse(lstr_ServicesAmt, System.Globalization.NumberStyles.Currency) > 0 Then
                        Dim ld_WUDMultiplier1 As Double = CDec(Decimal.Parse(lstr_ServiceTaxAmt, System.Globalization.NumberStyles.Currency) / Decimal.Parse(lstr_ServicesAmt, System.Globalization.NumberStyles.Currency))
                        ld_WUDMultiplier = ld_WUDMultiplier1.ToString
                    Else
                        ld_WUDMultiplier = CDbl("1")
                    End If
                End If
            End If

            'Get the TEs that are actually being invoiced.
            sNewQuery = "SELECT * FROM TimeEntry WHERE TransactionID = "
            ' This also picks up rows already stamped with this transaction ID, not just the ones
            ' the UPDATE just changed.
            sNewQuery += IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            ' Ordering by CreatedOn makes the line numbers follow creation order.
            sNewQuery += " ORDER BY CreatedOn;"

            lo_OleDBDataAdapter = New OleDbDataAdapter(sNewQuery, CType(Session("cnGlobal"), OleDbConnection))
            ' The builder generates the UPDATE command that Update uses later; that needs the
            ' SELECT * result to include the table's key column.
            lo_OleDBCommandBuilder = New OleDbCommandBuilder(lo_OleDBDataAdapter)
            ldt_TimeEntry = New DataTable
            lo_OleDBDataAdapter.Fill(ldt_TimeEntry)

            'Number the lines and update the WUD value.
            li_line = 0
            For Each ld_TimeEntryRow In ldt_TimeEntry.Rows
                ' Line numbers are 1-based: li_line is the zero-based row index, and this writes
                ' li_line + 1.
                ld_TimeEntryRow("LineNumber") = li_line + 1

                ' Rows(li_line) is the same row as ld_TimeEntryRow. With the flag off, every row
                ' is rescaled; with it on, only rows whose TEXtraWork evaluates to 0 are, and
                ' blank or null counts as 0.
                If ViewState("skipWUDXtraTE") = False OrElse Val(ldt_TimeEntry.Rows(li_line)("TEXtraWork") & "") = 0.0 Then
                    ' A blank WUD is treated as 1, so with a multiplier of 0.9 it becomes 0.9,
                    ' while a stored 2 becomes 1.8.
                    ld_TimeEntryRow("WUD") = ld_WUDMultiplier * If(ldt_TimeEntry.Rows(li_line)("WUD").ToString = "", 1.0, CDbl(ldt_TimeEntry.Rows(li_line)("WUD")))
                End If
                li_line = li_line + 1
            Next

            ' Writes LineNumber and WUD back for every changed row.
            lo_OleDBDataAdapter.Update(ldt_TimeEntry)
            lo_OleDBDataAdapter.Dispose()
            ldt_TimeEntry.Dispose()


        Catch ex As Exception
            ' The exception is only kept in a local variable, so the caller continues as though
            ' the method succeeded.
            lex_Error = ex
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Works like the time-entry version: claim the reserved 'L' rows, then reload by TransactionID
    ''' and number them, with no amount rescaling.
    ''' </summary>
    Private Sub fp_ExpProcessedForB()
        'This sub sets the expenses for the current projectID to 'B'
        Dim lo_OleDBCommandBuilder As OleDbCommandBuilder
        Dim lo_OleDBDataAdapter As OleDbDataAdapter

        Dim sNewQuery As String
        Dim ldt_Expense As DataTable
        Dim li_line As Integer
        Dim ld_ExpenseRow As DataRow
        Dim lex_Error As Exception
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sNewQuery = "UPDATE ExpenseLog SET ELBilled = 'P', "
                sNewQuery = sNewQuery & "BRID = NULL, "
                sNewQuery = sNewQuery & "TransactionID = '" & fg_CurrTransID.ToString & "'"
                ' should be selected on the last BR.
                sNewQuery = sNewQuery & " WHERE (((ELBilled)='L') AND "
                sNewQuery = sNewQuery & "((ProjectID) = '" & Trim(Replace(Me.txtProjectID.Text.Trim, "'", "''")) & "') AND "
                sNewQuery = sNewQuery & "BRID = '{" & Session("ManInv_SessionGUID").ToString & "}' AND "
                ' Accepts both -1 and 1 as posted, so either true encoding in ELPosted matches.
                sNewQuery = sNewQuery & "((ELPosted) =-1  or (ELPosted) = 1));"
            Else
                sNewQuery = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'P', "
                sNewQuery = sNewQuery & "EL.BRID = NULL, "
                sNewQuery = sNewQuery & "EL.TransactionID = '" & fg_CurrTransID.ToString & "'"
                ' should be selected on the last BR.
                sNewQuery = sNewQuery & " WHERE (((EL.ELBilled)='L') AND "
                sNewQuery = sNewQuery & "EL.BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}} AND "
                sNewQuery = sNewQuery & "((EL.ProjectID) = '" & Trim(Replace(Me.txtProjectID.Text.Trim, "'", "''")) & "') AND "
                ' The non-SQL branch compares ELPosted to True or 1, covering both boolean and
                ' numeric storage.
                sNewQuery = sNewQuery & "((EL.ELPosted)=True OR (EL.ELPosted)=1 ));"
            End If
            ' Runs before the SELECT, which finds rows only by the TransactionID written here.
            gf_ExecuteQuery(Session("cnGlobal"), sNewQuery)

            'Get the Expenses that are actually being invoiced.
            sNewQuery = "SELECT * FROM ExpenseLog WHERE TransactionID = "
            sNewQuery += IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            sNewQuery += " ORDER BY CreatedOn;"

            lo_OleDBDataAdapter = New OleDbDataAdapter(sNewQuery, CType(Session("cnGlobal"), OleDbConnection))
            lo_OleDBCommandBuilder = New OleDbCommandBuilder(lo_OleDBDataAdapter)
            ldt_Expense = New DataTable
            lo_OleDBDataAdapter.Fill(ldt_Expense)

            'Number the expense lines.
            li_line = 1
            For Each ld_ExpenseRow In ldt_Expense.Rows
                ld_ExpenseRow("LineNumber") = li_line
                li_line = li_line + 1
            Next
            lo_OleDBDataAdapter.Update(ldt_Expense)
            lo_OleDBDataAdapter.Dispose()
            ldt_Expense.Dispose()

        Catch ex As Exception
            lex_Error = ex
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Reloads the entries through AutoFill. When the page has entries, it marks the buffer dirty
    ''' both in the hidden field and in client script, so the browser shows custom dirty message 2.
    ''' </summary>
    Private Sub fp_RefreshTEs()

        AutoFill()

        ' The Nothing check comes first so a missing ViewState value is treated as "no entries".
        If Not (ViewState("HasTE_EL_Entries") Is Nothing) AndAlso ViewState("HasTE_EL_Entries") = True Then
            txtBufferState.Value = "-1"
            Page.ClientScript.RegisterStartupScript(GetType(ManualInvoice), "MakeMIBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 2; </script>")
        End If
        Exit Sub
    End Sub
    ''' <summary>
    ''' Delegates straight to fp_RefreshTEs.
    ''' </summary>
    Protected Sub lnkRefreshTE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefreshTE.Click
        Call fp_RefreshTEs()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Keeps the sort expression in sortField and redraws the current page, then clears the row
    ''' selection; any error is ignored, leaving the grid as it was.
    ''' </summary>
    Private Sub grdManaulInv_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdManualInv.SortCommand
        Try
            sortField = e.SortExpression
            fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex, False)
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Redraws the grid from page 0 and clears the selection; errors are ignored.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: the grid is filled first, then estimate or budget lines are created, and
    ''' either of these sets lb_prcalc off to skip the totals loop below. Client and combo data load
    ''' next, and fs_getSelProjectDetail runs last; it always recalculates totals, whatever
    ''' lb_prcalc holds. Any exception ends the handler silently.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged

        ' Cleared so focus can be set again for the new project.
        ViewState("lFocusSet") = False

        Try
            Dim lb_prcalc As Boolean = True
            Call fp_ShowAvailableRetainer()

            Call fp_PopulateManualInvoiceGrid(0, False)
            If ddEstimate.Text <> "" Then
                fp_CreateInvFromEstimate(ddEstimate.Text)
                lb_prcalc = False
            End If
            If ddBudget.Text <> "" Then
                fp_CreateInvFromBudget(ddBudget.Text)

                lb_prcalc = False
            End If

            Dim ldr_Row As DataRow()
            Dim ldt As DataTable
            ldt = Session("MInvdtProject")

            ' Doubling single quotes keeps a project ID that contains an apostrophe valid inside
            ' the DataTable.Select filter.
            ldr_Row = ldt.Select("ProjectID = '" & Replace(Trim(Me.txtProjectID.Text), "'", "''") & "'")

            ' Reset first, so a project ID not found in the session table leaves the exempt tax at
            ' "0".
            Me.txtExemptItemTax.Text = "0"

            If ldr_Row.Length > 0 Then
                fp_GetClientInfo(Trim(CType(ldr_Row(0)("ClientID"), String)), "")

                ' Clearing the processed flags lets the new project's entries be processed again.
                fi_CurrTEProcessed = False
                fi_CurrExpProcessed = False
                fi_CurrBSProcessed = False
                fs_CurrClientID = Trim(CType(ldr_Row(0)("ClientID"), String))
                fs_CurrCliConID = ldr_Row(0)("CliConID") & ""
                fp_PopulateComboitems()
                If lb_prcalc = True Then
                    fp_CalcArrayTotsLoop()
                End If
                Me.txtExemptItemTax.Text = CType(ldr_Row(0)("NoTax"), String)

                ' When billing other managers' projects is not allowed and the user is not the
                ' project's EmployeeID, the buttons bound to lnkPP and lnkProcess are disabled;
                ' otherwise the normal security rules apply.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    If Session("gs_UserID").ToString <> ldr_Row(0)("EmployeeID").ToString Then
                        lnkPP.Enabled = False
                        lnkProcess.Enabled = False
                    Else
                        fp_ImplementSecurity()
                    End If
                End If
            End If

            Call FillBillingScheduleCombo(Me.txtProjectID.Text.Trim())
            fp_FillInvCombo()
            GetNewInvNumberMI()

            fs_getSelProjectDetail()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Reloads the project row into f_dsProject and copies its tax, attachment, class, account and
    ''' contract settings into page fields and ViewState, then recalculates totals and pushes the
    ''' class and accounts onto the grid. A blank project ID shows an alert, puts focus back on the
    ''' box and changes nothing.
    ''' </summary>
    Public Sub fs_getSelProjectDetail(Optional ByVal OldInv As Boolean = False)

        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','You must enter a " & Session("gs_Project_CusLabels_0") & " first.'); </script>")
            txtProjectID.Focus()
            Exit Sub
        End If

        ' Fill appends rows, so the table is cleared first; every read below uses Rows(0) and
        ' needs the current project's row in that position.
        If Not f_dsProject.Tables("projectvalues") Is Nothing Then
            f_dsProject.Tables("projectvalues").Clear()
        End If
        f_daProject = New OleDbDataAdapter("SELECT * FROM project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        f_daProject.Fill(f_dsProject, "projectvalues")

        ' MST and MET are left unchanged when the column is null.
        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("mainservicetax")) Then
            MST = CDec(f_dsProject.Tables("projectvalues").Rows(0)("mainservicetax"))
        End If
        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("mainexpensetax")) Then
            MET = CDec(f_dsProject.Tables("projectvalues").Rows(0)("mainexpensetax"))
        End If


        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("LinkELToInvoices")) Then
            hdnLinkELAttachments.Value = CStr(f_dsProject.Tables("projectvalues").Rows(0)("LinkELToInvoices"))
        End If

        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("LinkTEToInvoices")) Then
            hdnLinkTEAttachments.Value = CStr(f_dsProject.Tables("projectvalues").Rows(0)("LinkTEToInvoices"))
        End If

        ' Only an active class goes into ViewState("ProjectClassID"); when the class is inactive
        ' or null that entry is Nothing, and fp_AutoAssignProjectClass then falls back to each
        ' item's class.
        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("ClassID")) Then


            fs_ClassID = f_dsProject.Tables("projectvalues").Rows(0)("ClassID").ToString()
            If Not gf_IsClassInActive(fs_ClassID) Then
                ViewState("ProjectClassID") = fs_ClassID
                hdnClassID.Value = fs_ClassID
            Else
                ViewState("ProjectClassID") = Nothing
                hdnClassID.Value = fs_ClassID
            End If
        Else
            ViewState("ProjectClassID") = Nothing
            ' In this branch fs_ClassID is not reassigned, so the hidden field gets whatever value
            ' it already held.
            hdnClassID.Value = fs_ClassID
        End If

        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("IncomeAccountID")) Then
            fs_IncomeAccountID = f_dsProject.Tables("projectvalues").Rows(0)("IncomeAccountID")
            ViewState("ProjectIncomeAccountID") = fs_IncomeAccountID
        Else
            ViewState("ProjectIncomeAccountID") = Nothing
        End If

        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("ExpenseAccountID")) Then
            fs_ExpenseAccountID = f_dsProject.Tables("projectvalues").Rows(0)("ExpenseAccountID")
            ViewState("ProjectExpenseAccountID") = fs_ExpenseAccountID
        Else
            ViewState("ProjectExpenseAccountID") = Nothing
        End If

        If Not IsDBNull(f_dsProject.Tables("projectvalues").Rows(0)("ARAccountID")) Then
            ddARAccountID_MI.SelectedValue = f_dsProject.Tables("projectvalues").Rows(0)("ARAccountID").ToString()

        Else
            ' Falls back to ccARAccount when the project has no AR account.
            ddARAccountID_MI.SelectedValue = ccARAccount

        End If


        ' Both the service and the expense line-tax exclusions below are set from mstnoitemtax
        ' being -1.
        If f_dsProject.Tables("projectvalues").Rows(0)("mstnoitemtax") = -1 Then
            fb_ExcludeServiceLineTaxes = True
        Else
            fb_ExcludeServiceLineTaxes = False
        End If
        If f_dsProject.Tables("projectvalues").Rows(0)("mstnoitemtax") = -1 Then
            fb_ExcludeExpenseLineTaxes = True
        Else
            fb_ExcludeExpenseLineTaxes = False
        End If

        fb_Expensepartofcontract = f_dsProject.Tables("projectvalues").Rows(0)("exppartofcontract")
        ' For cost plus fixed fee, the percent is fixedfee / projectconamt * 100, so 5000 against
        ' 50000 gives 10. The amount billed so far is the sum of fixedfee on this project's
        ' transactions whose TransactionInvNum is not '0', and fd_Maxfixedfee holds the project's
        ' fixedfee as the cap.
        If f_dsProject.Tables("projectvalues").Rows(0).Item("projectcontype") = "Cost + Fixed Fee" Then
            Me.fd_fixedfeepercent = CDec(f_dsProject.Tables("projectvalues").Rows(0)("fixedfee") / f_dsProject.Tables("projectvalues").Rows(0)("projectconamt") * 100)
            Dim ls_sql As String
            ls_sql = "SELECT "
            ls_sql = ls_sql & " Sum(TransactionTable.fixedfee) AS SumfixedfeeAmountToDate"
            ls_sql = ls_sql & " From TransactionTable "
            ls_sql = ls_sql & " WHERE TransactionTable.TransactionInvNum <> '0' GROUP BY TransactionTable.ProjectID"
            ls_sql = ls_sql & " HAVING (((TransactionTable.ProjectID)= '" & Replace(Me.txtProjectID.Text, "'", "''") & "'));"
            Me.fd_fixedfeeTillDate = CDec(gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"), "Decimal"))
            Me.fd_Maxfixedfee = CDec(f_dsProject.Tables("projectvalues").Rows(0)("fixedfee"))
            Me.fb_isfixedfee = True
        ElseIf f_dsProject.Tables("projectvalues").Rows(0).Item("projectcontype") = "Cost + Percentage" Then
            Me.fd_fixedfeepercent = CDec(f_dsProject.Tables("projectvalues").Rows(0)("fixedfeepercentage"))
            Me.fd_Maxfixedfee = Nothing
            Me.fb_isfixedfee = True
        Else
            Me.fb_isfixedfee = False
        End If
        If OldInv = True Then
            Me.fb_IsoldInv = OldInv
        Else
            Me.fb_IsoldInv = False
        End If
        ' Runs only after the tax, exclusion and fixed-fee fields above are set for this project.
        fp_CalcArrayTotsLoop()

        'Auto assign class
        fp_AutoAssignProjectClass()

        fp_AutoAssignProjectIncomeAccount()
        fp_AutoAssignProjectExpenseAccount()

    End Sub

    ''' <summary>
    ''' Sets the class drop-down on each data row (item, alternating or edit row), skipping header
    ''' and footer rows. The project class takes priority; without one, the row's item class is used
    ''' if it has an item ID, and otherwise the first list entry. Errors go to gp_ExceptionHandler
    ''' with False.
    ''' </summary>
    Private Sub fp_AutoAssignProjectClass()
        Try
            Dim li_row As Integer
            Dim ls_ItemID As String

            For li_row = 0 To grdManualInv.Items.Count - 1
                If (grdManualInv.Items(li_row).ItemType = ListItemType.Item Or _
                    grdManualInv.Items(li_row).ItemType = ListItemType.EditItem Or _
                    grdManualInv.Items(li_row).ItemType = ListItemType.AlternatingItem) Then

                    CType(grdManualInv.Items(li_row).FindControl("ddClassID_MI"), DropDownList).SelectedValue = ViewState("ProjectClassID")
                    If Not (ViewState("ProjectClassID") Is Nothing) Then
                        CType(grdManualInv.Items(li_row).FindControl("ddClassID_MI"), DropDownList).SelectedValue = ViewState("ProjectClassID")
                    Else

                        ' The item ID typed in the row picks the class when the project has none.
                        ls_ItemID = CType(grdManualInv.Items(li_row).FindControl("txtNewItemID"), TextBox).Text
                        If ls_ItemID <> "" Then
                            CType(grdManualInv.Items(li_row).FindControl("ddClassID_MI"), DropDownList).SelectedValue = fp_GetItemClassID(ls_ItemID)
                        Else
                            CType(grdManualInv.Items(li_row).FindControl("ddClassID_MI"), DropDownList).SelectedIndex = 0
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try

    End Sub

End Class
