' Fills the manual-invoice grid table f_dtManInv, and the page's parallel arrays, with time-entry
' lines for the project in txtProjectID that fall between the two build dates and carry the
' session's ManInv_SessionGUID as BRID. The query is built as a string, either one row per entry
' or one row per ActivityID and TEBill pair when chkGroupbyItem is checked, with SQL Server syntax
' or IIF/IsNull and # date syntax depending on Session("gs_DataProvider"). Each record read
' becomes one DataRow, and the same index li_RowNum is written into every parallel array, so table
' column ArrayNum and the array slot always match. With lb_FromBS False the table is cleared and
' numbering starts at 0; with lb_FromBS True rows are appended after fi_RowNum behind a leading
' "Extra Time" row. fi_RowNum and fi_LastRowNum are left at the next free index for a later call.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Partial Public Class ManualInvoice : Inherits BasePage

    Private Sub fp_PopupateGridTE(Optional ByVal lb_FromBS As Boolean = False)
        '**********************************************************************************************' 
        '* Object:          fp_PopupateGridTE()                                                       *'
        '* Process:         Populates the Datatable with records from the TimeEntry                   *'
        '**********************************************************************************************'
        Dim ld_Amount As Double
        Dim ls_DescPrevLine As String
        Dim ldr_NewRow As DataRow
        Dim ldr_Read As IDataReader = Nothing
        Dim ls_FormatDate As String
        Dim lb_ExpFlag As Boolean
        Dim ls_SqlDynamic As String = ""
        Dim ls_StartDate As String
        Dim ls_EndDate As String
        Dim ld_MarkUp As Double
        Dim ld_Tax As Double
        Dim li_RowNum As Integer

        ls_DescPrevLine = ""
        lb_ExpFlag = False

        ' An empty project ID leaves the table and the arrays untouched and skips the query
        ' entirely.
        If txtProjectID.Text.Trim = "" Then Exit Sub

        Try
            'Ln2037
            ls_StartDate = gf_ConvertDateToString(CDate(txtBuildDateFrom.Text).Day, CDate(txtBuildDateFrom.Text).Month, CDate(txtBuildDateFrom.Text).Year)
            ' CDate throws on text that isn't a date, so a bad date in either box ends in the
            ' Catch block before any row is cleared or added.
            ls_EndDate = gf_ConvertDateToString(CDate(txtBuildDateTo.Text).Day, CDate(txtBuildDateTo.Text).Month, CDate(txtBuildDateTo.Text).Year)
            ' Both dates go through gf_ConvertDateToString and then MakeUSDATE, and the resulting
            ' strings are pasted directly into the WHERE clause below.
            ls_StartDate = MakeUSDATE(CDate(ls_StartDate), False)
            ls_EndDate = MakeUSDATE(CDate(ls_EndDate), False)

            ' Ungrouped mode: one result row per time entry, with the three tax columns returned
            ' raw so they can be added together per row later.
            If chkGroupbyItem.Checked = False Then
                ls_SqlDynamic = "SELECT TEDate as pTEDate, TEBill as pTEBill, TEHours as pTEHours, TEDescription as pTEDescription,ActivityID as pActivityID, "

                'The Applied tax is the Arthmetic sum of the placed in columns of taxes
                'Give the name pTETax1, pTETax2 and pTETax
                ls_SqlDynamic = ls_SqlDynamic & "TEBillRate as pTEBillRate, TETax1 as pTETax1, TETax2 as pTETax2, TETax3 as pTETax3, WUD as pWUD, "
                ls_SqlDynamic = ls_SqlDynamic & "IncomeAccountID,ExpenseAccountID, ClassID,"
                ' pChargeAmount is hours × rate × (1 + tax sum/100) × WUD, with null taxes counted
                ' as 0. For example, 2 h at 50 with taxes 5, 3 and null and WUD 1.5 gives
                ' 2×50×1.08×1.5 = 162.
                ls_SqlDynamic = ls_SqlDynamic & " (TEHours*TEBillRate*(1+("
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                    ls_SqlDynamic = ls_SqlDynamic & "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                Else
                    ' Non-SQL providers get IIF(IsNull()) in place of COALESCE. Only the "SQL"
                    ' provider string selects the SQL Server form.
                    ls_SqlDynamic = ls_SqlDynamic & "IIF(IsNull(TETax1),0,TETax1) + IIF(IsNull(TETax2),0,TETax2) + IIF(IsNull(TETax3),0,TETax3)"
                End If
                ls_SqlDynamic = ls_SqlDynamic & ")/100))*WUD AS pChargeAmount "
                ' Single quotes in the project ID are doubled so that the value stays inside its
                ' quoted literal.
                ls_SqlDynamic = ls_SqlDynamic & "FROM TimeEntry WHERE TEBillStatus='L' AND ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND TEPosted=-1 AND (TEDate BETWEEN "
                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ' SQL dates are quoted strings and BRID is compared as a braced quoted
                        ' string. The other provider uses # date delimiters and a {guid {...}}
                        ' literal.
                        ls_SqlDynamic = ls_SqlDynamic & "'" & ls_StartDate & "' AND '" & ls_EndDate & "') " 'Ln1301
                        ls_SqlDynamic &= " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}'" 'Ln1301
                    Case Else
                        ls_SqlDynamic = ls_SqlDynamic & "#" & ls_StartDate & "# AND #" & ls_EndDate & "#) " 'Ln1301
                        ls_SqlDynamic &= " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}}" 'Ln1301
                End Select

                '******* Add Extra Time Indicator, if came from BS
                If lb_FromBS Then
                    ' Only extra-work entries are read when the call comes from lb_FromBS.
                    ls_SqlDynamic &= "AND TimeEntry.TEXtraWork=-1  "
                End If

                ' Leaving non-billable items unchecked keeps TEBill values -1 and 1 only. Checking
                ' it lets TEBill = 0 rows through, and those take the "(No Charge)" branch in the
                ' loop.
                If chkNonBilllableItems.Checked = False Then
                    ls_SqlDynamic &= "AND (TEBill=-1 or TEBill = 1)"
                End If

                ls_SqlDynamic &= " ORDER BY TEDate;"
            Else
                ' Grouped mode: hours are summed with WUD folded in, and pWUD is a fixed 1, so the
                ' loop does not apply WUD a second time.
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ls_SqlDynamic = "SELECT MAX(TEDate) as pTEDate, TEBill as pTEBill, SUM(TEHours*WUD) as pTEHours, MAX(TEDescription) as pTEDescription,ActivityID as pActivityID, "
                    ' The bill rate is hours-weighted. For example, 2 h at 50 and 3 h at 100 give
                    ' (100 + 300)/5 = 80. A zero hour total yields 0 instead of dividing by zero.
                    ls_SqlDynamic = ls_SqlDynamic & "CASE WHEN SUM(TEHours)=0 THEN 0 ELSE (SUM(TEBillRate*TEHours)/SUM(TEHours)) END as pTEBillRate, "
                    ' Each tax is weighted by hours × rate. With tax1 of 10 on the 100 line and 0
                    ' on the 300 line, the result is (10×100 + 0×300)/400 = 2.5.
                    ls_SqlDynamic = ls_SqlDynamic & "CASE WHEN SUM(TEHours*TEBillRate)=0 THEN 0 ELSE (SUM(TETax1*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) END as pTETax1, "
                    ls_SqlDynamic = ls_SqlDynamic & "CASE WHEN SUM(TEHours*TEBillRate)=0 THEN 0 ELSE (SUM(TETax2*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) END as pTETax2, "
                    ls_SqlDynamic = ls_SqlDynamic & "CASE WHEN SUM(TEHours*TEBillRate)=0 THEN 0 ELSE (SUM(TETax3*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) END as pTETax3, "
                    ls_SqlDynamic &= "1 as pWUD "
                    ' Account IDs, and ClassID below, are not grouping columns, so MAX picks one
                    ' value per group.
                    ls_SqlDynamic &= ",MAX(TimeEntry.IncomeAccountID) as IncomeAccountID,MAX(TimeEntry.ExpenseAccountID) As ExpenseAccountID "
                Else
                    ls_SqlDynamic = "SELECT MAX(TEDate) as pTEDate, TEBill as pTEBill, SUM(TEHours*WUD) as pTEHours, MAX(TEDescription) as pTEDescription,ActivityID as pActivityID, "
                    ls_SqlDynamic = ls_SqlDynamic & "IIF(SUM(TEHours)=0, 0, (SUM(TEBillRate*TEHours)/SUM(TEHours))) as pTEBillRate, "
                    ls_SqlDynamic = ls_SqlDynamic & "IIF(SUM(TEHours*TEBillRate)=0, 0, (SUM(TETax1*TEHours*TEBillRate)/SUM(TEHours*TEBillRate))) as pTETax1, "
                    ls_SqlDynamic = ls_SqlDynamic & "IIF(SUM(TEHours*TEBillRate)=0, 0, (SUM(TETax2*TEHours*TEBillRate)/SUM(TEHours*TEBillRate))) as pTETax2, "
                    ls_SqlDynamic = ls_SqlDynamic & "IIF(SUM(TEHours*TEBillRate)=0, 0, (SUM(TETax3*TEHours*TEBillRate)/SUM(TEHours*TEBillRate))) as pTETax3, "
                    ls_SqlDynamic &= "1 as pWUD "
                    ls_SqlDynamic &= ",MAX(TimeEntry.IncomeAccountID) as IncomeAccountID,MAX(TimeEntry.ExpenseAccountID) As ExpenseAccountID "
                End If

                ls_SqlDynamic &= ", MAX(TimeEntry.ClassID) as ClassID"
                ' The charge is summed per entry before grouping. In the example (WUD 1) this
                ' gives 100×1.1 + 300×1 = 410, which the loop later turns back into a 2.5 %
                ' markup.
                ls_SqlDynamic &= " ,SUM((TEHours*TEBillRate*(1+("
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                    ls_SqlDynamic = ls_SqlDynamic & "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                Else
                    ls_SqlDynamic = ls_SqlDynamic & "IIF(IsNull(TETax1),0,TETax1) + IIF(IsNull(TETax2),0,TETax2) + IIF(IsNull(TETax3),0,TETax3)"
                End If
                ls_SqlDynamic = ls_SqlDynamic & ")/100))*WUD) AS pChargeAmount "
                ls_SqlDynamic = ls_SqlDynamic & "FROM TimeEntry WHERE TEBillStatus='L' AND ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND TEPosted=-1 AND (TEDate BETWEEN "

                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ls_SqlDynamic = ls_SqlDynamic & "'" & ls_StartDate & "' AND '" & ls_EndDate & "') "
                        ls_SqlDynamic &= " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}'" 'Ln1301
                    Case Else
                        ls_SqlDynamic = ls_SqlDynamic & "#" & ls_StartDate & "# AND #" & ls_EndDate & "#) "
                        ls_SqlDynamic &= " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}}" 'Ln1301
                End Select

                '******* Add Extra Time Indicator, if came from BS
                If lb_FromBS Then
                    ls_SqlDynamic &= "AND TimeEntry.TEXtraWork=-1  "
                End If

                '******* Set copy to group, if track by activity = 0 rec's may show
                If chkNonBilllableItems.Checked = False Then
                    ls_SqlDynamic &= "AND (TEBill=-1 or TEBill = 1)"
                End If
                ' Grouping by TEBill as well as ActivityID keeps billable and non-billable hours
                ' of one activity on separate lines.
                ls_SqlDynamic = ls_SqlDynamic & "GROUP BY ActivityID, TEBill "

                ls_SqlDynamic &= " ORDER BY MAX(TEDate);"
            End If

            ' A call without lb_FromBS starts the grid over. A call with lb_FromBS keeps the rows
            ' that are already present.
            If lb_FromBS = False Then
                If Not f_dtManInv Is Nothing Then
                    f_dtManInv.Clear()
                End If
            End If

            If lb_FromBS Then
                ' Appended rows continue numbering from where the previous fill stopped, so they
                ' never overwrite array slots of existing rows.
                li_RowNum = fi_RowNum
            Else
                li_RowNum = 0
            End If

            Dim lb_ExtraHoursExist As Boolean = True 'to be sure we will enter extra hours only once

            ' The reader is opened on the session's shared OleDb connection and closed in Finally
            ' whether or not an exception occurs.
            ldr_Read = gf_ExecuteReader(ls_SqlDynamic, CType(Session("cnGlobal"), OleDbConnection))
            ''' Loop thru the time entries and populate the table
            While ldr_Read.Read

                If chkShowDates.Checked = True Then
                    ' The date prefix is right-aligned to 19 characters so descriptions line up
                    ' when dates are shown.
                    ls_FormatDate = DateValue(ldr_Read("pTEDate")) & " - "
                    ls_FormatDate = ls_FormatDate.PadLeft(19, " ")
                Else
                    ls_FormatDate = ""
                End If

                '************************ If this is the first element of the 
                '************************ TE loop, add an element for 'extratime',
                '************************ since  TE elements follow.
                If lb_ExtraHoursExist And lb_FromBS Then
                    ldr_NewRow = f_dtManInv.NewRow()
                    ' ls_DescPrevLine still holds the value set before the loop, because it is
                    ' assigned only after this block.
                    ldr_NewRow.Item("Description") = ls_DescPrevLine & "Extra Time"
                    ldr_NewRow.Item("Amount") = 0
                    ldr_NewRow.Item("PercentComplete") = DBNull.Value
                    ldr_NewRow.Item("Taxpercent") = 0
                    ldr_NewRow.Item("TaxAmt") = 0
                    ' The header takes the current index, and the increment below gives the first
                    ' time entry the next one.
                    ldr_NewRow.Item("ArrayNum") = li_RowNum
                    ldr_NewRow.Item("ExpFlag") = False
                    ldr_NewRow.Item("ManInvItemID") = ""
                    ldr_NewRow.Item("ManInvItemType") = 1
                    f_dtManInv.Rows.Add(ldr_NewRow) '************************* Add it to the table

                    ''************************* Set the static arrays from ManualInvoice
                    fs_MIDescription(li_RowNum) = ls_DescPrevLine
                    fs_MIAmt(li_RowNum) = 0
                    fs_PercentComplete(li_RowNum) = ""
                    fd_MITax(li_RowNum) = 0
                    fd_MITaxAmt(li_RowNum) = 0
                    fd_MITot(li_RowNum) = 0
                    fd_MIPercentCompleteToTal(li_RowNum) = 0
                    fb_ExpFlag(li_RowNum) = False
                    li_RowNum = li_RowNum + 1
                    lb_ExtraHoursExist = False
                End If


                ' The description is kept in a variable because both branches below and the array
                ' entries reuse it.
                ls_DescPrevLine = ls_FormatDate & ldr_Read("pTEDescription")

                '********* if TEBill = 0 we still need to display line but with no amount
                If ldr_Read("pTEBill") = 0 Then
                    ldr_NewRow = f_dtManInv.NewRow()

                    ldr_NewRow.Item("Description") = ls_DescPrevLine & " (No Charge)"
                    ldr_NewRow.Item("Amount") = 0
                    ldr_NewRow.Item("PercentComplete") = DBNull.Value
                    ldr_NewRow.Item("Taxpercent") = 0
                    ldr_NewRow.Item("TaxAmt") = 0
                    ldr_NewRow.Item("ArrayNum") = li_RowNum
                    ldr_NewRow.Item("ExpFlag") = False
                    ldr_NewRow.Item("ManInvItemID") = ldr_Read("pActivityID") & ""
                    ldr_NewRow.Item("ManInvItemType") = "1"
                    ldr_NewRow.Item("ItemRate") = 0
                    ldr_NewRow.Item("ItemUnits") = 0

                    fp_AddListEntry()

                    ''************************* Set the static arrays from Invoice
                    fs_MIDescription(li_RowNum) = ls_DescPrevLine
                    fs_MIAmt(li_RowNum) = 0
                    fs_PercentComplete(li_RowNum) = ""
                    fd_MITax(li_RowNum) = 0
                    fd_MITaxAmt(li_RowNum) = 0
                    fd_MITot(li_RowNum) = 0
                    fd_Rate(li_RowNum) = 0 'for item entry
                    fd_Units(li_RowNum) = 0 'for item entry
                    fd_MIPercentCompleteToTal(li_RowNum) = 0
                    fb_ExpFlag(li_RowNum) = False
                    fs_ItemID(li_RowNum) = ldr_Read("pActivityID") & ""
                    fs_ItemType(li_RowNum) = "1"

                    f_dtManInv.Rows.Add(ldr_NewRow) '************************* Add it to the table

                Else
                    ' The base amount is hours × rate × WUD. For example, 2 × 50 × 1.5 = 150, or
                    ' in grouped mode 5 × 80 × 1 = 400.
                    ld_Amount = ldr_Read("pTehours") * ldr_Read("pTeBillRate")
                    ld_Amount = ld_Amount * ldr_Read("pWUD") 'Units Markup

                    'Determine Tax Percent
                    If chkGroupbyItem.Checked Then
                        If ld_Amount = 0 Then
                            ld_MarkUp = 0
                        Else
                            ld_MarkUp = ((ldr_Read("pChargeAmount") - ld_Amount) / ld_Amount) * 100
                        End If
                    Else
                        ld_MarkUp = 0
                        ' Null tax columns are skipped. For example, taxes 5, 3 and null give a
                        ' markup of 8.
                        If Not ldr_Read("pTETax1").ToString = "" Then ld_MarkUp = ld_MarkUp + ldr_Read("pTETax1")
                        If Not ldr_Read("pTETax2").ToString = "" Then ld_MarkUp = ld_MarkUp + ldr_Read("pTETax2")
                        If Not ldr_Read("pTETax3").ToString = "" Then ld_MarkUp = ld_MarkUp + ldr_Read("pTETax3")
                    End If
                    ' The markup percentage becomes an amount: 8 × 0.01 × 150 = 12. The percentage
                    ' is then recomputed as 12/150 × 100 = 8, and a zero amount forces it to 0.
                    ld_Tax = ld_MarkUp * 0.01 * ld_Amount
                    If ld_Amount = 0 Then
                        ld_MarkUp = 0
                    Else
                        ld_MarkUp = (CDbl(CDbl(ld_Tax) / CDbl(ld_Amount))) * 100
                    End If

                    ' FormatNumber with -1 uses the regional default digit count, so the value is
                    ' rounded by going through a string and back into the Double.
                    ld_Amount = FormatNumber(ld_Amount, -1)
                    ld_Tax = FormatNumber(ld_Tax, -1)


                    '***************************** Make Record
                    ldr_NewRow = f_dtManInv.NewRow()
                    ldr_NewRow.Item("Description") = ls_DescPrevLine
                    ldr_NewRow.Item("Amount") = ld_Amount
                    ldr_NewRow.Item("PercentComplete") = DBNull.Value
                    ' The shown tax percent is rounded to the session's No_Decimals setting, while
                    ' fd_MITax keeps the unrounded value.
                    ldr_NewRow.Item("Taxpercent") = FormatNumber(ld_MarkUp, Session("No_Decimals"))
                    ldr_NewRow.Item("TaxAmt") = ld_Tax
                    ' In the example the total is 150 + 12 = 162, which matches pChargeAmount for
                    ' that entry.
                    ldr_NewRow.Item("TotalAmt") = ld_Amount + ld_Tax
                    ldr_NewRow.Item("ArrayNum") = li_RowNum
                    ldr_NewRow.Item("ExpFlag") = False
                    ldr_NewRow.Item("ManInvItemID") = ldr_Read("pActivityID") & ""
                    ldr_NewRow.Item("ManInvItemType") = "1"
                    fp_AddListEntry()

                    ldr_NewRow.Item("ItemRate") = ldr_Read("pTEBillRate")
                    fd_Rate(li_RowNum) = ldr_Read("pTEBillRate") 'for item entry
                    ldr_NewRow.Item("ItemUnits") = ldr_Read("pTEHours")
                    fd_Units(li_RowNum) = ldr_Read("pTEHours") 'for item entry

                    '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    '* Account for IncomeAccountID. If no associated AccountID in TimeEntry
                    '* set to default value in main DB
                    '*----------------------------------------------------------------------------- 
                    If ldr_Read("IncomeAccountID") Is DBNull.Value Then
                        ldr_NewRow.Item("IncomeAccountID") = ccDefaultIncomeAccount 'Add Default value to table

                        '' Add the default values to the static array
                        f_AL_IncomeAccountID(li_RowNum) = ccDefaultIncomeAccount
                    Else
                        ldr_NewRow.Item("IncomeAccountID") = ldr_Read("IncomeAccountID") 'Add value to table

                        '' Add the value to the static array
                        f_AL_IncomeAccountID(li_RowNum) = ldr_Read("IncomeAccountID").ToString
                    End If
                    '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                    '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    '* Account for ExpenseAccountID. If no associated in TimeEntry, set it
                    '* to default value
                    '*----------------------------------------------------------------------------- 
                    If ldr_Read("ExpenseAccountID") Is DBNull.Value Then
                        ldr_NewRow.Item("ExpenseAccountID") = ccDefaultExpenseAccount

                        '' Add the default values to the static array
                        f_AL_ExpenseAccountID(li_RowNum) = ccDefaultExpenseAccount
                    Else
                        ldr_NewRow.Item("ExpenseAccountID") = ldr_Read("ExpenseAccountID") 'Add value to table

                        '' Add the value to the static array
                        f_AL_ExpenseAccountID(li_RowNum) = ldr_Read("ExpenseAccountID").ToString
                    End If
                    '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    '* Account for ClassID. If no associated in TimeEntry, set it
                    '* to null
                    '*----------------------------------------------------------------------------- 
                    If ldr_Read("ClassID") Is DBNull.Value Then
                        ldr_NewRow.Item("ClassID") = DBNull.Value

                        '' Add the default values to the static array
                        f_AL_ClassID(li_RowNum) = DBNull.Value
                    Else
                        ldr_NewRow.Item("ClassID") = ldr_Read("ClassID")    'Add Class value to table

                        f_AL_ClassID(li_RowNum) = ldr_Read("ClassID").ToString 'Add class info to the static array
                    End If
                    '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    '* Account for Item Rates. These wil be used for item Create- only
                    '*----------------------------------------------------------------------------- 
                    ldr_NewRow.Item("ItemRate") = ldr_Read("pTEBillRate")
                    fd_Rate(li_RowNum) = ldr_Read("pTEBillRate") 'for item entry
                    '* Account for Item Units. These wil be used for item Create- only
                    '*----------------------------------------------------------------------------- 
                    ldr_NewRow.Item("ItemUnits") = ldr_Read("pTEHours")
                    fd_Units(li_RowNum) = ldr_Read("pTEHours") 'for item entry
                    ''************************* Set the static arrays from Invoice
                    fs_MIDescription(li_RowNum) = ls_DescPrevLine
                    fs_MIAmt(li_RowNum) = ld_Amount
                    fs_PercentComplete(li_RowNum) = ""
                    'Taxpercent is actually Markup percentage and not Sales Tax
                    fd_MITax(li_RowNum) = ld_MarkUp
                    fd_MITaxAmt(li_RowNum) = ld_Tax
                    fd_MITot(li_RowNum) = ld_Amount + ld_Tax
                    ' The percent-complete total is seeded with the pre-tax amount.
                    fd_MIPercentCompleteToTal(li_RowNum) = ld_Amount
                    fb_ExpFlag(li_RowNum) = False
                    fs_ItemID(li_RowNum) = ldr_Read("pActivityID") & ""
                    fs_ItemType(li_RowNum) = "1"

                    f_dtManInv.Rows.Add(ldr_NewRow) ''************************* Add the entry to the table
                    '********************* Signal that this entry has at least one TE element
                    Me.ViewState("HasTE_EL_Entries") = True
                End If

                ' Every record consumes one index, in both branches, keeping ArrayNum and array
                ' positions in step.
                li_RowNum = li_RowNum + 1

            End While
            ' The next free index is stored so that a later lb_FromBS call appends after these
            ' rows. It is not updated when an exception ends the fill.
            fi_RowNum = li_RowNum
            fi_LastRowNum = fi_RowNum


        Catch ex As Exception
            ' Any failure (bad dates, query or conversion errors) is passed to
            ' gp_ExceptionHandler. Rows already added stay in the table.
            gp_ExceptionHandler(ex, False, "")
            Exit Sub
        Finally
            gp_CloseReader(ldr_Read)
            ' Only the local reference is cleared. The rows it pointed to remain in f_dtManInv.
            ldr_NewRow = Nothing
        End Try
    End Sub

End Class
