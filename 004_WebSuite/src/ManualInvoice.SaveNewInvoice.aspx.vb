' Saves a manual invoice entered on this page. It writes one ManInvDetail row for each non-blank
' invoice line, then one TransactionTable header row that shares the same new transaction ID. When
' the paid-today amount is non-zero, it also writes a Payment row and a second TransactionTable
' row linked to that payment. It then marks time and expense entries, links the billing schedule,
' may mark the project completed, recalculates totals and posts the invoice to AR. Page controls,
' Session keys and page fields such as fi_CurrentCRA, fg_TermID, fg_CurID and fg_CurrTransID carry
' state into and out of the save. Each adapter Update runs as soon as its row is built, so an
' exception stops the remaining steps and goes to gp_ExceptionHandler.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ManualInvoice
    Inherits BasePage

#Region "Functions and Subs"
    Private Sub fp_AddNewInv()

        Dim lrow As DataRow
        ' In VB, "As New" on a multi-variable Dim creates a separate instance for each adapter.
        ' The three builders start as Nothing and are assigned inside the Try.
        Dim ldaTrans,
            ldaPay As New OleDbDataAdapter
        Dim lcbTrans, lcbPay, lcbTransTable As OleDbCommandBuilder
        lcbTrans = Nothing
        lcbPay = Nothing
        lcbTransTable = Nothing

        Dim lsSql As String
        Dim ldtInvDate As DateTime
        Dim ldValidInvDate As Date
        Dim lSelCmd As New OleDbCommand()
        Dim ldPayAmt As Decimal

        Dim lguPayID1 As Guid
        Dim lshMainBillDone As Short
        Dim lshExpOnlyBillDone, lshIndex As Short
        Dim ldtNow As DateTime
        Dim lsIncome As String
        Dim loTotRows As DataRow()
        Dim lblnUseTransMemo2 As Boolean

        ' Today's date at midnight is only a starting value; the validated invoice date replaces
        ' it before the header row and the payment row use it.
        ldtInvDate = Now.ToShortDateString

        ' An existing Session value is kept. Each default is written only when its key is absent,
        ' so the payment rows further down can always read a memo, a method and a date.
        If Session("Pay_Memo") Is Nothing Then
            Session("Pay_Memo") = "MANUAL INVOICE"
        End If

        If Session("paymethod") Is Nothing Then
            Session("paymethod") = "5"
        End If

        If Session("PaymentDate") Is Nothing Then
            Session("PaymentDate") = gf_ConvertDateToString(CDate(txtInvDate.Text).Day, CDate(txtInvDate.Text).Month, CDate(txtInvDate.Text).Year) 'this will give you MM/dd/yyyy date format according to the format set up in the current culture info of the client

        End If


        ' A date that cannot be converted is reported, and the save stops before any row is
        ' written.
        Try
            ' The result is converted to Date by Option Strict Off. Text that CDate cannot parse
            ' throws here, which is why this happens in its own Try before any data is touched.
            ldValidInvDate = gf_ConvertDateToString(CDate(txtInvDate.Text).Day, CDate(txtInvDate.Text).Month, CDate(txtInvDate.Text).Year)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Exit Sub
        End Try
        '---------------------------------------------------------------------
        Try

            ' Stays 0 unless a payment row is written, and is passed to fp_CalcInvTotals at the
            ' end.
            ldPayAmt = 0

            ' A command builder generates the INSERT command from its adapter's SelectCommand, so
            ' each adapter needs a select command and a filled table before its Update runs.
            lcbTrans = New OleDbCommandBuilder(ldaTrans)
            lcbPay = New OleDbCommandBuilder(ldaPay)
            lcbTransTable = New OleDbCommandBuilder(l_daTransaction)

            lshMainBillDone = -1
            lshExpOnlyBillDone = -1
            ' Blank amount boxes are set to the formatted zero so the CDec calls below get a
            ' number. This also makes the paid-today checks, which compare the amount with zero,
            ' treat a blank box as no payment.
            If mskPaidToday.Text = "" Then
                mskPaidToday.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If mskMisc.Text = "" Then
                mskMisc.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If mskDisc.Text = "" Then
                mskDisc.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If mskRetainer.Text = "" Then
                mskRetainer.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If txtRetainage.Text = "" Then
                txtRetainage.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If txtServiceAmt.Text = "" Then
                txtServiceAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If txtServiceTaxAmt.Text = "" Then
                txtServiceTaxAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If txtExpAmt.Text = "" Then
                txtExpAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If txtExpTaxAmt.Text = "" Then
                txtExpTaxAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If lblTotal.Text = "" Then
                lblTotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            ' One command object serves as the select command for all three adapters. Its
            ' CommandText is changed before each Fill, so a Fill must follow directly after the
            ' text it needs is set.
            With lSelCmd
                .Connection = CType(Session("cnGlobal"), OleDbConnection)
                .CommandType = CommandType.Text
            End With
            l_daTransaction.SelectCommand = lSelCmd


            Dim lstrSQL1 As String
            ' The whole ManInvDetail table is read so the "ManInv" DataTable gets its columns;
            ' this method only adds new rows to it.
            lstrSQL1 = "SELECT * FROM ManInvDetail;"
            lSelCmd.CommandText = lstrSQL1
            ldaTrans.SelectCommand = lSelCmd

            ' Clearing first keeps Fill from merging into rows left in the page-level dataset by
            ' an earlier save.
            If l_dsTransaction.Tables("ManInv") IsNot Nothing Then
                l_dsTransaction.Tables("ManInv").Clear()
            End If
            ldaTrans.Fill(l_dsTransaction, "ManInv")
            lcbTrans = New OleDbCommandBuilder(ldaTrans)
            'Insert information into database
            fp_AddListEntry()
            Dim lintLine As Integer = 0

            Dim lNewID As Guid
            ' This one ID links the detail rows, the header row, the recurring schedule update,
            ' the billing schedule, the totals and the AR posting. The payment's own transaction
            ' row gets a different ID.
            lNewID = Guid.NewGuid()
            ' The fs_, fd_, fb_ and f_AL_ lists are read by the same index, so every list must
            ' hold at least as many entries as fs_MIDescription. fp_AddListEntry runs just before
            ' this to fill them.
            For lshIndex = 0 To CShort(fs_MIDescription.Count - 1)
                ' A line is skipped only when all four text fields are blank and its total text is
                ' exactly "0". A blank line whose total reads "0.00" is still saved. A line with a
                ' blank description but an amount of "10" is also saved.
                If fs_MIDescription.Item(lshIndex).ToString.Trim = "" And fs_ItemID.Item(lshIndex).ToString.Trim = "" And fs_MIAmt.Item(lshIndex).ToString.Trim = "" And fs_PercentComplete.Item(lshIndex).ToString.Trim = "" And fd_MITot.Item(lshIndex).ToString.Trim = "0" Then
                    Continue For
                End If
                lrow = l_dsTransaction.Tables("ManInv").NewRow
                lrow.Item("ManInvDetailID") = System.Guid.NewGuid
                lrow.Item("TransactionID") = lNewID
                lrow.Item("ManInvDetailDesc") = fs_MIDescription.Item(lshIndex) & ""
                ' Units and rate are stored as null when missing or empty. Otherwise the text form
                ' is assigned and the column converts it to its own type.
                If Not IsDBNull(fd_Units.Item(lshIndex)) AndAlso fd_Units.Item(lshIndex).ToString <> "" Then
                    lrow.Item("ItemUnits") = fd_Units.Item(lshIndex) & ""
                Else
                    lrow.Item("ItemUnits") = System.DBNull.Value
                End If
                If Not IsDBNull(fd_Rate.Item(lshIndex)) AndAlso fd_Rate.Item(lshIndex).ToString <> "" Then
                    lrow.Item("ItemRate") = fd_Rate.Item(lshIndex) & ""
                Else
                    lrow.Item("ItemRate") = System.DBNull.Value
                End If


                lrow.Item("IncomeAccountID") = f_AL_IncomeAccountID.Item(lshIndex)
                lrow.Item("ExpenseAccountID") = f_AL_ExpenseAccountID.Item(lshIndex)
                ' The class ID is stored only when gf_IsGuidMalformed returns a non-empty string;
                ' an empty result stores null.
                If gf_IsGuidMalformed(f_AL_ClassID.Item(lshIndex)) <> "" Then
                    lrow.Item("ClassID") = f_AL_ClassID.Item(lshIndex)
                Else
                    lrow.Item("ClassID") = DBNull.Value
                End If
                If fs_ItemID.Item(lshIndex) = "" Then
                    lrow.Item("ManInvItemID") = DBNull.Value
                Else
                    lrow.Item("ManInvItemID") = fs_ItemID.Item(lshIndex) & ""
                End If

                ' When the type, amount or percent is blank, the column keeps the new row's
                ' default value.
                If fs_ItemType.Item(lshIndex) <> "" Then
                    lrow.Item("ManInvItemType") = fs_ItemType.Item(lshIndex)
                End If
                If CStr(fs_MIAmt.Item(lshIndex)) <> "" Then
                    lrow.Item("ManInvDetailAmt") = CDec(fs_MIAmt.Item(lshIndex))
                End If
                If CStr(fs_PercentComplete.Item(lshIndex)) <> "" Then
                    lrow.Item("PercentComplete") = CDec(fs_PercentComplete.Item(lshIndex))
                End If
                lrow.Item("ManInvDetailTaxPerc") = fd_MITax.Item(lshIndex)
                lrow.Item("ManInvDetailTaxAmt") = fd_MITaxAmt.Item(lshIndex)
                lrow.Item("ManInvDetailTot") = CDec(fd_MITot.Item(lshIndex))
                lrow.Item("ExpFlag") = fb_ExpFlag.Item(lshIndex)
                ' Only saved lines take a number, so numbering stays consecutive from 0. For
                ' example, with lines blank, A and B, A gets 0 and B gets 1.
                lrow.Item("ManInvLineNum") = lintLine
                lintLine += 1
                lrow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                l_dsTransaction.Tables("ManInv").Rows.Add(lrow)
                ' Update runs inside the loop, so each row is inserted as it is added. Rows
                ' already sent are Unchanged and are not inserted again.
                ldaTrans.Update(l_dsTransaction.Tables("ManInv"))

            Next




            ' l_daTransaction already uses the shared command, so this text is what its Fill runs.
            ' The assignment to ldaTrans only points that adapter at the same object.
            lstrSQL1 = "SELECT  TransactionTable.* FROM TransactionTable"
            lSelCmd.CommandText = lstrSQL1
            ldaTrans.SelectCommand = lSelCmd
            If l_dsTransaction.Tables("TransactionTable") IsNot Nothing Then
                l_dsTransaction.Tables("TransactionTable").Clear()
            End If
            l_daTransaction.Fill(l_dsTransaction, "TransactionTable")
            lcbTransTable = New OleDbCommandBuilder(l_daTransaction)
            ' OverwriteChanges makes the generated UPDATE and DELETE match on the key alone. Here
            ' the adapter only inserts.
            lcbTransTable.ConflictOption = ConflictOption.OverwriteChanges

            lrow = l_dsTransaction.Tables("TransactionTable").NewRow
            lrow.Item("TransactionID") = lNewID
            lrow.Item("TransactionDate") = Now()
            ldtInvDate = ldValidInvDate
            lrow.Item("InvoiceDate") = ldtInvDate
            lrow.Item("ProjectID") = Trim(txtProjectID.Text.Trim) & ""
            ' FormatNumber rounds each amount to gs_DecimalPlacesForAmounts places as text, and
            ' the DataRow converts that text to the column type. The bill total below is stored
            ' without this rounding.
            lrow.Item("ServiceAmt") = FormatNumber(CDec(txtServiceAmt.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("RetainageAmount") = FormatNumber(CDec(txtRetainage.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("TransactionInvBillAmt") = CDec(lblTotal.Text)

            lsSql = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & Trim(txtProjectID.Text).Replace("'", "''") & "'"
            ' The project's invoice message is copied onto the invoice, and a blank result is
            ' stored as null.
            lrow.Item("MessageOnInvoice") = gf_ExecuteQueryScalar(lsSql, CType(Session("cnGlobal"), OleDbConnection))
            If lrow.Item("MessageOnInvoice").ToString.Trim = "" Then
                lrow.Item("MessageOnInvoice") = DBNull.Value
            End If

            ' Only an amount of zero counts as no payment. Any other amount marks the bill "B".
            If CDec(mskPaidToday.Text) <> 0 Then
                lrow.Item("TransactionInvSendBillFlag") = "B"
            Else
                lrow.Item("TransactionInvSendBillFlag") = "Y"
            End If
            ' The statement flag is "Y" whether or not a payment was made.
            lrow.Item("InvSendStatementFlag") = "Y"

            lrow.Item("TransactionInvNum") = Trim(txtInv.Text) & ""
            ' -1 is the VB True value; the payment's own transaction row sets this column to 0.
            lrow.Item("TransactionManInv") = -1
            lrow.Item("TransactionManInvMiscAmt") = FormatNumber(CDec(mskMisc.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("TransactionManInvPaidToday") = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("TransactionInvDiscount") = FormatNumber(CDec(mskDisc.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("InvRetainerAmtApplied") = FormatNumber(CDec(mskRetainer.Text), gs_DecimalPlacesForAmounts)
            ' The period is optional: a blank box is stored as null.
            lrow.Item("TransactionInvDateFrom") = IIf(txtDateFrom.Text.Trim = "", DBNull.Value, txtDateFrom.Text)
            lrow.Item("TransactionInvDateTo") = IIf(txtDateTo.Text.Trim = "", DBNull.Value, txtDateTo.Text)
            lrow.Item("MainServiceTaxAmt") = FormatNumber(CDec(txtMST.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("MainExpenseTaxAmt") = FormatNumber(CDec(txtMET.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("Fixedfee") = FormatNumber(CDec(txtFixedFee.Text.Trim()), gs_DecimalPlacesForAmounts)
            ' The CRA and PRA page fields are consumed by this save and reset to 0, so a later
            ' save does not reuse them.
            lrow.Item("CRA") = fi_CurrentCRA
            lrow.Item("PRA") = fi_CurrentPRA
            fi_CurrentCRA = 0
            fi_CurrentPRA = 0

            ' A blank client or contact leaves the column at its default instead of storing an
            ' empty string.
            If Trim(fs_CurrClientID) = "" Then
            Else
                lrow.Item("ClientID") = fs_CurrClientID
            End If


            If Trim(fs_CurrCliConID) = "" Then
            Else
                lrow.Item("CliConID") = fs_CurrCliConID
            End If

            lrow.Item("ServiceTaxAmt") = FormatNumber(CDec(txtServiceTaxAmt.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("ExpAmt") = FormatNumber(CDec(txtExpAmt.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("ExpTaxAmt") = FormatNumber(CDec(txtExpTaxAmt.Text), gs_DecimalPlacesForAmounts)
            lrow.Item("IsDraft") = 0
            lrow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            lsIncome = ccDefaultIncomeAccount

            ' The income account comes from the project's ViewState value first, then
            ' ccDefaultIncomeAccount, and is null only when both are empty.
            If ViewState("ProjectIncomeAccountID") IsNot Nothing AndAlso ViewState("ProjectIncomeAccountID") & "" <> "" Then
                lrow.Item("IncomeAccountID") = ViewState("ProjectIncomeAccountID").ToString
            ElseIf Not lsIncome = "" Then
                lrow.Item("IncomeAccountID") = lsIncome
            Else
                lrow.Item("IncomeAccountID") = System.DBNull.Value
            End If


            If ViewState("ProjectClassID") IsNot Nothing AndAlso ViewState("ProjectClassID") & "" <> "" Then
                lrow.Item("ClassID") = ViewState("ProjectClassID").ToString
            Else
                lrow.Item("ClassID") = System.DBNull.Value
            End If

            ' The AR account chosen in the dropdown wins; with no selection ccARAccount is used.
            If Me.ddARAccountID_MI.SelectedValue <> "" Then
                lrow.Item("ARAccountID") = Me.ddARAccountID_MI.SelectedValue
            Else
                lrow.Item("ARAccountID") = ccARAccount
            End If

            Dim sPO_MI As String
            ' The PO is looked up even with a blank project ID but is stored only when a project
            ' is given.
            sPO_MI = gf_ExecuteQueryScalar("Select ProjectPONum from Project where ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
            If txtProjectID.Text.Trim <> "" Then
                lrow.Item("ProjectPO") = sPO_MI
            End If
            ' When a project ID is given, it must have a row in the Session table "MInvdtProject",
            ' because the first match is read directly. That row supplies the term, the currency
            ' and the contract amount.
            loTotRows = (CType(Session("MInvdtProject"), DataTable)).Select("ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "'")
            If txtProjectID.Text.Trim <> "" Then
                If Not IsDBNull(loTotRows(0).Item("TermID")) Then
                    fg_TermID = loTotRows(0).Item("TermID")
                Else
                    fg_TermID = Guid.Empty
                End If


                If Not IsDBNull(loTotRows(0).Item("CurrencyID")) Then
                    fg_CurID = loTotRows(0).Item("CurrencyID")
                Else
                    fg_CurID = Guid.Empty
                End If

                lrow.Item("ProjectConAmt") = loTotRows(0).Item("ProjectConAmt")

            Else
                fg_TermID = Guid.Empty
                fg_CurID = Guid.Empty
            End If


            ' Guid.Empty, meaning no term, leaves TermID at its default.
            If fg_TermID.ToString <> "00000000-0000-0000-0000-000000000000" Then
                lrow.Item("TermID") = fg_TermID
            End If


            Dim lsCurrDataFormat As String = ""
            Dim lfCurrMultiplier As Single
            ' The multiplier and data format left in these two variables for the project's
            ' currency, or for Guid.Empty when there is none, are stored on the header.
            fp_subGetCurMF(fg_CurID.ToString, lfCurrMultiplier, lsCurrDataFormat)
            lrow.Item("CurrentMultiplier") = lfCurrMultiplier
            lrow.Item("CurrencyDataFormat") = lsCurrDataFormat

            lblnUseTransMemo2 = False
            ' The setting defaults to "0" and is converted to Boolean. It decides which of the two
            ' memo columns receives the memo text.
            lblnUseTransMemo2 = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "0", False, "")

            If lblnUseTransMemo2 = True Then
                lrow.Item("TransactionMemo2") = txtMemo.Text.Trim
            Else

                lrow.Item("TransactionMemo") = txtMemo.Text.Trim
            End If


            ' Both memo columns are checked. The column that was not written reads as an empty
            ' string, so it is set to null too.
            If lrow.Item("TransactionMemo").ToString.Trim = "" Then
                lrow.Item("TransactionMemo") = DBNull.Value
            End If
            If lrow.Item("TransactionMemo2").ToString.Trim = "" Then
                lrow.Item("TransactionMemo2") = DBNull.Value
            End If
            lrow.Item("RetainageAmount") = FormatNumber(CDec(txtRetainage.Text), gs_DecimalPlacesForAmounts)
            Dim lsCalcRetainageAmtToDate As String
            ' The sum runs before this row is inserted, so it covers only earlier rows. For
            ' example, earlier retainages of 100 and 50 store 150. A blank result stores 0.
            lsCalcRetainageAmtToDate = gf_ExecuteQueryScalar("SELECT SUM(RetainageAmount) FROM TransactionTable WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
            lrow.Item("CalcRetainageAmtToDate") = IIf(lsCalcRetainageAmtToDate.Trim = "", 0, lsCalcRetainageAmtToDate)

            lrow.Item("TransactionJointInv") = 0
            lrow.Item("EmployeeID") = Session("gs_UserID").ToString
            lrow.Item("isLateFeeInvoice") = 0
            lrow.Item("ReferenceNum") = gf_GETReferenceNum(txtInv.Text)
            lrow.Item("RFNumber") = gf_GetRFNumber(txtInv.Text)
            l_dsTransaction.Tables("TransactionTable").Rows.Add(lrow)
            ' The header is inserted here. fg_CurrTransID is set only after the insert succeeds.
            l_daTransaction.Update(l_dsTransaction.Tables("TransactionTable"))
            fg_CurrTransID = lNewID
            ' When an invoice number is selected, recurring schedules that point at the selected
            ' transaction ID are moved to the new one. A failure is reported by its own Catch and
            ' the save goes on.
            Try
                If ddInvNum.SelectedItem IsNot Nothing Then

                    If ddInvNum.SelectedItem.Text <> "" Then
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE RecurringSchedules SET " &
                            gf_AppendSQLUpdateString("TransactionID", lNewID.ToString, "guid", CStr(Session("gs_DataProvider"))) &
                            " WHERE " & gf_AppendSQLUpdateString("TransactionID", ddInvNum.SelectedItem.Value, "guid", CStr(Session("gs_DataProvider"))))
                    End If

                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try


            'On payment process it
            If (CDec(mskPaidToday.Text) <> 0) Then

                lstrSQL1 = "SELECT Payment.* FROM Payment;"
                lSelCmd.CommandText = lstrSQL1
                ldaPay.SelectCommand = lSelCmd
                If l_dsTransaction.Tables("Pay") IsNot Nothing Then
                    l_dsTransaction.Tables("Pay").Clear()
                End If

                ' As with ManInvDetail, the full Payment table is read for its columns before one
                ' row is added.
                ldaPay.Fill(l_dsTransaction, "Pay")
                lcbPay = New OleDbCommandBuilder(ldaPay)
                lrow = l_dsTransaction.Tables("Pay").NewRow
                lrow.Item("PayID") = Guid.NewGuid
                ' PayDate comes from the Session value set at the top, which defaults to the
                ' invoice date.
                lrow.Item("PayDate") = Session("PaymentDate")

                lrow.Item("PayAmt") = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)
                ldPayAmt = CDec(lrow.Item("PayAmt"))
                lrow.Item("PayMemo") = Session("Pay_Memo")
                lrow.Item("ClientID") = fs_CurrClientID
                lrow.Item("PayLastModifiedOn") = Session("PaymentDate")
                lrow.Item("PayRef") = Session("PayRef")
                lrow.Item("PayNotes") = Session("PayCliNote")
                lrow.Item("PayRetainer") = 0
                lrow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                lrow.Item("PayMethod") = gf_PaymentMethod(Session("paymethod") & "")
                l_dsTransaction.Tables("Pay").Rows.Add(lrow)
                ldaPay.Update(l_dsTransaction.Tables("Pay"))
                'Save payid of main bill

                With l_dsTransaction.Tables("Pay")
                    ' The added row is last in the table, so this reads back the GUID assigned to
                    ' PayID above.
                    lguPayID1 = .Rows(.Rows.Count - 1).Item("PayID")
                End With


                'Create new transaction into transaction table of payment date
                lrow = l_dsTransaction.Tables("TransactionTable").NewRow()
                ' The payment's transaction row gets its own ID and is tied to the invoice through
                ' PayID and the invoice number. Here TransactionDate takes the invoice date and
                ' InvoiceDate takes the current time.
                lrow.Item("TransactionID") = System.Guid.NewGuid()
                ldtNow = ldtInvDate
                lrow.Item("TransactionDate") = ldtNow
                lrow.Item("InvoiceDate") = Now
                lrow.Item("ProjectID") = Trim(txtProjectID.Text) & ""
                lrow.Item("TransactionInvSendBillFlag") = "B"
                lrow.Item("PayID") = lguPayID1
                lrow.Item("TransactionPayAmtApplied") = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)
                If "" & Session("PaymentDate") <> "" Then
                    lrow.Item("PaymentDate") = CDate(Session("PaymentDate"))
                End If
                lrow.Item("PaymentMethod") = gf_PaymentMethod(Session("paymethod") & "")
                lrow.Item("TransactionInvNum") = Trim(txtInv.Text) & ""
                lrow.Item("ReferenceNum") = gf_GETReferenceNum(Trim(txtInv.Text) & "")
                lrow.Item("RFNumber") = gf_GetRFNumber(Trim(txtInv.Text) & "")
                lrow.Item("TransactionPayLateFeeRecd") = 0
                lrow.Item("ClientID") = fs_CurrClientID & ""
                lrow.Item("TransactionJointInv") = 0
                lrow.Item("TransactionManInv") = 0
                lrow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If lblnUseTransMemo2 = True Then
                    If txtMemo.Text.Trim <> "" Then
                        lrow.Item("TransactionMemo2") = txtMemo.Text.Trim
                    Else
                        lrow.Item("TransactionMemo2") = DBNull.Value
                    End If
                Else

                    If txtMemo.Text.Trim <> "" Then
                        lrow.Item("TransactionMemo") = txtMemo.Text.Trim
                    Else
                        lrow.Item("TransactionMemo") = DBNull.Value
                    End If
                End If

                ' The IsNumeric guard keeps a code such as "A" from being compared with numbers.
                ' Methods 3, 4 and 6 post to the project's income account, "A" posts to its
                ' liability account, and any other method posts to cUnDepositedFundAccount. Each
                ' project lookup falls back to its default when blank.
                If IsNumeric(lrow.Item("PaymentMethod")) AndAlso (lrow.Item("PaymentMethod") = 6 Or lrow.Item("PaymentMethod") = 4 Or lrow.Item("PaymentMethod") = 3) Then
                    Dim lsIncAccn As String
                    lsIncAccn = gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM PROJECT WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    If lsIncAccn <> "" Then
                        lrow.Item("IncomeAccountID") = lsIncAccn
                    Else
                        lrow.Item("IncomeAccountID") = cDefaultIncomeAccount
                    End If
                ElseIf lrow.Item("PaymentMethod") = "A" Then 'Advance Money
                    Dim lsUncollectedAccn As String
                    lsUncollectedAccn = gf_ExecuteQueryScalar("SELECT LiabilityAccountID FROM PROJECT WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    If lsUncollectedAccn <> "" Then
                        lrow.Item("IncomeAccountID") = lsUncollectedAccn
                    Else
                        lrow.Item("IncomeAccountID") = cDefaultRetainerLiabilityAccount
                    End If
                Else
                    lrow.Item("IncomeAccountID") = cUnDepositedFundAccount
                End If

                Dim lsARAccn As String
                ' The AR account for the payment row comes from the project record or cARAccount,
                ' not from the page dropdown used for the header.
                lsARAccn = gf_ExecuteQueryScalar("SELECT ARAccountID FROM PROJECT WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "';", CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                If lsARAccn <> "" Then
                    lrow.Item("ARAccountID") = lsARAccn
                Else
                    lrow.Item("ARAccountID") = cARAccount
                End If

                l_dsTransaction.Tables("TransactionTable").Rows.Add(lrow)
                l_daTransaction.Update(l_dsTransaction.Tables("TransactionTable"))
                ' The payment row is posted to AR right after it is inserted.
                gp_InsertPaymentsIntoAR(lrow.Item("TransactionID").ToString, False, False, Nothing)
            End If

            ' These run after the header is saved and receive lNewID, where it is passed, so the
            ' processed entries and the billing schedule can point at the stored invoice.
            fp_TEProcessedForB()

            fp_ExpProcessedForB()
            fp_AssocBillSched(lNewID) 'Associate current billing schedule id to transactiontable        
            Dim lsprojectid As String
            lsprojectid = Trim(txtProjectID.Text.Trim)
            ' The sum now includes this invoice, because its header is already saved. For example,
            ' a contract of 10,000 with service amounts of 6,000 and 4,000 gives 10,000 >= 10,000,
            ' so the project is marked Completed and an alert is shown. The status filter means a
            ' project already Completed returns no contract amount, and a blank result skips the
            ' check.
            If Session("Auto_Completed") = True Then
                Dim lsSqlinv, lsSqlproj As String
                lsSqlinv = gf_ExecuteQueryScalar("SELECT SUM(TransactionTable.ServiceAmt) FROM TransactionTable where ProjectID ='" & lsprojectid.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                lsSqlproj = gf_ExecuteQueryScalar("SELECT ProjectConAmt FROM Project where ProjectID ='" & lsprojectid.Replace("'", "''") & "' AND  ProjectStatus <>'Completed'", CType(Session("cnGlobal"), OleDbConnection))
                If (lsSqlinv <> "") And (lsSqlproj <> "") Then
                    ' NumberStyles.Currency lets the parse accept currency symbols and group
                    ' separators in the query results.
                    If (Decimal.Parse(lsSqlproj, System.Globalization.NumberStyles.Currency) > 0) Then
                        If (Decimal.Parse(lsSqlinv, System.Globalization.NumberStyles.Currency) >= Decimal.Parse(lsSqlproj, System.Globalization.NumberStyles.Currency)) Then
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID ='" & lsprojectid.Replace("'", "''") & "'")
                            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.ManualInvoice), _
                                                "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Manual Invoice','One or more of your " & _
                                                Session("gs_Project_CusLabels_0").ToString & "(s) have been billed 100% of the Contract Amount.'); </script>")
                        End If
                    End If
                End If
            End If
            ' Totals are recalculated against the stored header rows, with ldPayAmt still 0 when
            ' no payment was made. The invoice is posted to AR only after that.
            fp_CalcInvTotals(lNewID, lsprojectid, l_dsTransaction.Tables("TransactionTable"), ldPayAmt)
            gp_AttachTEELToInvoices(lNewID.ToString, Trim(txtInv.Text), hdnLinkELAttachments.Value, hdnLinkELAttachments.Value)
            gp_InsertInvoicesIntoAR(lNewID.ToString, False, Nothing)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' l_daTransaction and l_dsTransaction are not declared in this method and are not
            ' disposed here.
            lSelCmd.Dispose()
            lcbTrans.Dispose()
            ldaTrans.Dispose()
            lcbPay.Dispose()
            ldaPay.Dispose()
            lrow = Nothing
        End Try
    End Sub
#End Region

End Class
