' Builds a manual invoice's line items from a stored estimate or from an earlier invoice, and
' reloads them when a budget is picked from the dropdown. The estimate path reads the estimate's
' activity rows, then its expense rows, then sums what the project has already been billed. Each
' of these becomes one row in the DataTable kept in Session("MInvmyTable") and one entry in the
' page's parallel per-line lists (fs_, fd_, fb_), linked through the same running index. After the
' rows are built, the table is stored back in session, the grid is redrawn and the totals are
' recalculated.
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls.HtmlTable
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Imports WELLEZA.WebCtrl

Partial Public Class ManualInvoice
    Inherits BasePage

#Region " Controls "

#End Region

#Region " Global Variables "

#End Region

#Region " Local Variables "
#End Region


#Region "Create Invoice From Estimate"

    ''' <summary>
    ''' Replaces every line in the current invoice grid with lines taken from the estimate whose ID
    ''' is given. Statements that fail are skipped because of On Error Resume Next, so one bad row
    ''' does not stop the rest.
    ''' </summary>
    Private Sub fp_CreateInvFromEstimate(ByVal pstrEstimateID As String)
        On Error Resume Next
        Dim strSQLString As String
        Dim rstOldInv As IDataReader
        Dim rstOldExp As IDataReader
        Dim mrowNEW As DataRow
        Dim mIndex As Integer
        Dim dblAmt As Double
        Dim dblTotalTax As Double
        Dim dblTax As Double
        Dim dblPercentComplete As Double

        ' An empty ID returns before anything is cleared, so the grid keeps its current lines.
        If pstrEstimateID = "" Then
            Exit Sub
        End If

        'Show Hidden Rows
        fp_ShowHiddenGridColumns(True)

        ' Both load-from dropdowns are cleared, since the lines no longer come from an earlier
        ' invoice or a budget choice.
        ddPrevInvoice.SelectedValue = ""
        ddBudget.SelectedValue = ""

        ' Single quotes in the ID are doubled so the ID stays inside the SQL string literal; the
        ' estimate query below does the same.
        strSQLString = "SELECT BADescription, BAHours, BARate, PercentComplete, ActivityID FROM BudgetActivity " &
            "WHERE BudgetID = '" & Replace(pstrEstimateID, "'", "''") & "';"
        rstOldInv = gf_ExecuteReader(strSQLString, Session("cnGlobal"))

        fp_ResetGlobalVariables(False)

        ' The session table is cleared in place, so every row added below is written into the
        ' object that is stored in session.
        f_dtManInv = CType(Session("MInvmyTable"), DataTable)
        f_dtManInv.Clear()   'wipe the items out that were previously there

        ' mIndex runs on through the labour loop, the expense loop and the billed row. This keeps
        ' each row's ArrayNum equal to its index in the line lists.
        mIndex = 0
        ' The IsNot Nothing test skips the loop when the reader could not be opened.
        While rstOldInv IsNot Nothing AndAlso rstOldInv.Read

            dblAmt = 0
            dblPercentComplete = 0
            Dim mrow As DataRow = f_dtManInv.NewRow

            'redim array
            fp_AddListEntry()

            'fill global array---------------
            'set description
            fs_MIDescription(mIndex) = CStr(rstOldInv.Item("BADescription") & "")

            'set amount of manual item
            If Not IsDBNull(rstOldInv.Item("BARate")) And Not IsDBNull(rstOldInv.Item("BAHours")) Then
                ' When rate or hours is null, neither branch runs: amount stays 0, and the row
                ' keeps only its description and its item ID.
                If Not IsDBNull(rstOldInv.Item("PercentComplete")) Then
                    dblAmt = CDbl(rstOldInv.Item("BARate")) * CDbl(rstOldInv.Item("BAHours"))
                    fd_Rate(mIndex) = CDbl(rstOldInv.Item("BARate"))
                    fd_Units(mIndex) = CDbl(rstOldInv.Item("BAHours"))
                    ' The billable share is rate × hours × percent / 100; for example, rate 50,
                    ' hours 10 and 40% give an amount of 500 and a total of 200.
                    dblPercentComplete = CDbl(rstOldInv.Item("BARate")) * CDbl(rstOldInv.Item("BAHours")) * (CDbl(rstOldInv.Item("PercentComplete")) / 100)
                    ' CDbl(FormatNumber(...)) rounds the value to FormatNumber's default number of
                    ' decimals and turns it back into a number.
                    dblAmt = CDbl(FormatNumber(dblAmt))
                    fs_MIAmt(mIndex) = CStr(dblAmt)
                    fs_PercentComplete(mIndex) = rstOldInv.Item("PercentComplete")
                    dblPercentComplete = CDbl(FormatNumber(dblPercentComplete))
                    fd_MITot(mIndex) = dblPercentComplete
                    fd_MIPercentCompleteToTal(mIndex) = dblPercentComplete

                Else
                    dblAmt = CDbl(rstOldInv.Item("BARate")) * CDbl(rstOldInv.Item("BAHours"))
                    fd_Rate(mIndex) = CDbl(rstOldInv.Item("BARate"))
                    fd_Units(mIndex) = CDbl(rstOldInv.Item("BAHours"))
                    ' With no percent complete, the whole amount (rate × hours) is billed as the
                    ' line total.
                    dblPercentComplete = dblAmt
                    fs_PercentComplete(mIndex) = ""
                    dblAmt = CDbl(FormatNumber(dblAmt))

                    fs_MIAmt(mIndex) = CStr(dblAmt)
                    dblPercentComplete = CDbl(FormatNumber(dblPercentComplete))
                    fd_MITot(mIndex) = dblPercentComplete
                    fd_MIPercentCompleteToTal(mIndex) = dblPercentComplete
                End If

            End If

            ' Activity lines carry no tax.
            fd_MITax(mIndex) = 0
            fd_MITaxAmt(mIndex) = 0

            fb_ExpFlag(mIndex) = False
            fb_Memo(mIndex) = ""
            fs_ItemID(mIndex) = CStr(rstOldInv.Item("ActivityID") & "")
            ' Item type "1" marks a line built from BudgetActivity; expense lines use "0".
            fs_ItemType(mIndex) = "1"

            mrowNEW = f_dtManInv.NewRow

            mrowNEW.Item("Description") = CStr(rstOldInv.Item("BADescription") & "")

            ' A zero amount leaves the Amount cell null, so the grid shows it blank rather than 0.
            If dblAmt <> 0# Then
                mrowNEW.Item("Amount") = CStr(dblAmt)
            End If

            If CStr(rstOldInv.Item("PercentComplete") & "") <> "" Then
                mrowNEW.Item("PercentComplete") = CDbl(rstOldInv.Item("PercentComplete") & "")
            End If
            mrowNEW.Item("Taxpercent") = 0
            mrowNEW.Item("TaxAmt") = 0
            ' TotalAmt holds the percent-complete share, not the full amount.
            mrowNEW.Item("TotalAmt") = CDbl(dblPercentComplete)
            ' ArrayNum ties this grid row to its slot in the per-line lists.
            mrowNEW.Item("ArrayNum") = mIndex
            mrowNEW.Item("ExpFlag") = 0

            mrowNEW.Item("ItemUnits") = fd_Units(mIndex)
            mrowNEW.Item("ItemRate") = fd_Rate(mIndex)
            mrowNEW.Item("ManInvItemID") = CStr(rstOldInv.Item("ActivityID") & "")
            mrowNEW.Item("ManInvItemType") = "1"

            ' After each row, both row counters hold the number of lines added so far.
            fi_LastRowNum = mIndex + 1
            fi_RowNum = mIndex + 1
            mIndex = mIndex + 1
            f_dtManInv.Rows.Add(mrowNEW)
        End While
        gp_CloseReader(rstOldInv)

        strSQLString = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID "
        strSQLString = strSQLString & "FROM BudgetExpense WHERE BudgetID = '" & Replace(pstrEstimateID, "'", "''") & "';"

        rstOldExp = gf_ExecuteReader(strSQLString, Session("cnGlobal"))

        'fill the myTable datatable with all estimate items
        Dim mintIndex As Integer
        mintIndex = 0

        ' Expense rows continue from the mIndex reached by the activity loop, so their list slots
        ' follow the activity lines.
        While rstOldExp IsNot Nothing AndAlso rstOldExp.Read
            dblAmt = 0
            dblTotalTax = 0
            dblTax = 0
            dblPercentComplete = 0
            Dim mrow2 As DataRow = f_dtManInv.NewRow

            'redim array
            fp_AddListEntry()

            'fill global array---------------
            'set description
            fs_MIDescription(mIndex) = CStr(rstOldExp.Item("BEDescription") & "")

            'set amount of manual item
            If Not IsDBNull(rstOldExp.Item("BEUnits")) And Not IsDBNull(rstOldExp.Item("BEAmt")) Then
                ' Base amount is units × BEAmt, raised by the markup percent when a markup is set.
                If Not IsDBNull(rstOldExp.Item("PercentComplete")) Then

                    dblAmt = CDbl(rstOldExp.Item("BEUnits")) * CDbl(rstOldExp.Item("BEAmt"))
                    If Not IsDBNull(rstOldExp.Item("BEMarkUp")) Then
                        ' For example, 2 units at 100 with a 10% markup give 220.
                        dblAmt = dblAmt * (1 + (rstOldExp.Item("BEMarkUp") / 100))
                    End If
                    fd_Units(mIndex) = rstOldExp.Item("BEUnits")
                    fd_Rate(mIndex) = rstOldExp.Item("BEAmt")

                    ' dblTax is reset to 0 for each row, so the three tax rates are added up; a
                    ' null rate adds nothing.
                    If Not IsDBNull(rstOldExp.Item("BETax1_Rate")) Then
                        dblTax = CDbl(rstOldExp.Item("BETax1_Rate"))
                    End If
                    If Not IsDBNull(rstOldExp.Item("BETax2_Rate")) Then
                        dblTax = dblTax + rstOldExp.Item("BETax2_Rate")
                    End If
                    If Not IsDBNull(rstOldExp.Item("BETax3_Rate")) Then
                        dblTax = dblTax + rstOldExp.Item("BETax3_Rate")
                    End If
                    'Find Total amount of manual item
                    dblTotalTax = (dblAmt * (1 + (dblTax / 100)))
                    ' Find tax amount of manual item
                    dblPercentComplete = (dblAmt * (dblTax / 100))
                    dblTotalTax = dblAmt + dblPercentComplete

                    ' The taxed total is then scaled by percent complete, so at 50% the line total
                    ' becomes 124.3.
                    dblTotalTax = dblTotalTax * (CDbl(rstOldExp.Item("PercentComplete")) / 100)
                    dblTotalTax = dblTotalTax

                    fs_PercentComplete(mIndex) = CStr(rstOldExp.Item("PercentComplete") & "")

                    dblAmt = CDbl(FormatNumber(dblAmt))
                    dblTotalTax = CDbl(FormatNumber(dblTotalTax))
                    dblPercentComplete = CDbl(FormatNumber(dblPercentComplete))
                    dblTax = CDbl(FormatNumber(dblTax))
                    dblTotalTax = CDbl(FormatNumber(dblTotalTax))

                    fs_MIAmt(mIndex) = CStr(dblAmt)
                    fd_MITot(mIndex) = CStr(dblTotalTax)
                    ' The list keeps the pre-tax share (220 × 50% = 110) and, two lines down, the
                    ' tax share (14.3).
                    fd_MIPercentCompleteToTal(mIndex) = CDbl(CDbl(dblAmt) * CDbl((CDbl(rstOldExp.Item("PercentComplete")) / 100)))
                    fd_MITax(mIndex) = dblTax
                    fd_MITaxAmt(mIndex) = CDbl(dblPercentComplete * (CDbl(rstOldExp.Item("PercentComplete")) / 100))
                    fs_ItemID(mIndex) = CStr(rstOldExp.Item("ExpID") & "")
                    fs_ItemType(mIndex) = "0"
                Else
                    dblAmt = CDbl(rstOldExp.Item("BEUnits")) * CDbl(rstOldExp.Item("BEAmt"))
                    If Not IsDBNull(rstOldExp.Item("BEMarkUp")) Then
                        dblAmt = dblAmt * (1 + (rstOldExp.Item("BEMarkUp") / 100))
                    End If
                    fd_Units(mIndex) = rstOldExp.Item("BEUnits")
                    fd_Rate(mIndex) = rstOldExp.Item("BEAmt")
                    If Not IsDBNull(rstOldExp.Item("BETax1_Rate")) Then
                        dblTax = CDbl(rstOldExp.Item("BETax1_Rate"))
                    End If
                    If Not IsDBNull(rstOldExp.Item("BETax2_Rate")) Then
                        dblTax = dblTax + rstOldExp.Item("BETax2_Rate")
                    End If
                    If Not IsDBNull(rstOldExp.Item("BETax3_Rate")) Then
                        dblTax = dblTax + rstOldExp.Item("BETax3_Rate")
                    End If
                    'Find Total amount of manual item
                    dblTotalTax = (dblAmt * (1 + (dblTax / 100)))
                    ' Find tax amount of manual item
                    dblPercentComplete = (dblAmt * (dblTax / 100))


                    ' With no percent complete, the full taxed total, amount and tax are billed.
                    fs_PercentComplete(mIndex) = ""

                    dblAmt = CDbl(FormatNumber(dblAmt))
                    dblTotalTax = CDbl(FormatNumber(dblTotalTax))
                    dblPercentComplete = CDbl(FormatNumber(dblPercentComplete))
                    dblTax = CDbl(FormatNumber(dblTax))

                    fs_MIAmt(mIndex) = CStr(dblAmt)
                    fd_MITot(mIndex) = CStr(dblTotalTax)
                    fd_MIPercentCompleteToTal(mIndex) = dblAmt
                    'the fd_MIPercentCompleteToTal is for types already billed, so they can't be billed again, so set it to 0. Changed to allow this, because of problems.
                    fd_MITax(mIndex) = dblTax
                    fd_MITaxAmt(mIndex) = dblPercentComplete
                    fs_ItemID(mIndex) = CStr(rstOldExp.Item("ExpID") & "")
                    fs_ItemType(mIndex) = "0"
                End If
            End If

            ' Every expense row is flagged as an expense, whichever branch ran, including rows
            ' whose units or amount were null.
            fb_ExpFlag(mIndex) = True
            fb_Memo(mIndex) = ""

            Dim mrowNEW2 As DataRow = f_dtManInv.NewRow
            mrowNEW2.Item("Description") = CStr(rstOldExp.Item("BEDescription") & "")
            If dblAmt <> 0# Then
                mrowNEW2.Item("Amount") = CStr(dblAmt)
            End If

            If CStr(rstOldExp.Item("PercentComplete") & "") <> "" Then
                mrowNEW2.Item("PercentComplete") = CDbl(rstOldExp.Item("PercentComplete") & "")
            End If
            ' The row's TaxAmt holds the full tax (28.6 in the example), even when the line total
            ' is a percent-complete share.
            mrowNEW2.Item("Taxpercent") = dblTax
            mrowNEW2.Item("TaxAmt") = dblPercentComplete
            ' When the amount is zero, TotalAmt is left null along with Amount.
            If dblAmt <> 0 Then
                mrowNEW2.Item("TotalAmt") = CStr(dblTotalTax)
            End If


            mrowNEW2.Item("ArrayNum") = mIndex
            ' The grid marks expense rows with -1 and activity rows with 0.
            mrowNEW2.Item("ExpFlag") = -1

            mrowNEW2.Item("ItemUnits") = fd_Units(mIndex)
            mrowNEW2.Item("ItemRate") = fd_Rate(mIndex)
            mrowNEW2.Item("ManInvItemID") = CStr(rstOldExp.Item("ExpID") & "")
            mrowNEW2.Item("ManInvItemType") = "0"

            fi_LastRowNum = mIndex + 1
            fi_RowNum = mIndex + 1
            mIndex = mIndex + 1
            f_dtManInv.Rows.Add(mrowNEW2)

        End While

        gp_CloseReader(rstOldExp)

        ' Trying to fix problem of wrong percentage from old invoices.
        ' Get the past billed amount.
        If txtProjectID.Text.Trim <> "" Then
            ' Adds up the invoice amounts already billed on the project, leaving out payment rows
            ' (PayID set), rows with invoice number '0' and late-fee invoices.
            strSQLString = "SELECT SUM(TransactionInvBillAmt) " &
                    "FROM TransactionTable " &
                    "WHERE ProjectID = '" & Replace(txtProjectID.Text, "'", "''") & "' "
            strSQLString = strSQLString & "AND PayID IS NULL AND TransactionInvNum <> '0' AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0);"

            ' gf_ExecuteQueryScalar is called with "Double" as the result type, so the sums can be
            ' added directly.
            Dim dblOldInvoiceAmount As Double = gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"), "Double")

            'Get retainers as well. This fixes Invoice Detail doubling debit amounts when shifting between PP revisions
            strSQLString = "SELECT SUM(InvRetainerAmtApplied) " &
                    "FROM TransactionTable " &
                    "WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "' "
            strSQLString = strSQLString & "AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            ' Applied retainers are added as well, so the deduction covers both what was invoiced
            ' and what retainers already paid.
            Dim dblOldRetainerApplied As Double = gf_ExecuteQueryScalar(strSQLString, Session("cnGlobal"), "Double")

            ' The sum is negated to make a deduction line: for example, 1200 billed plus 300 of
            ' retainer gives -1500.
            Dim dblTotalBilled As Double = (dblOldInvoiceAmount + dblOldRetainerApplied) * -1

            mrowNEW = f_dtManInv.NewRow
            mrowNEW.Item("Description") = "Less Amount Billed"

            ' The list must gain its new slot before writing at mIndex, as in both loops above.
            fp_AddListEntry()
            fs_MIDescription(mIndex) = "Less Amount Billed"

            If dblTotalBilled <> 0.0 Then
                mrowNEW.Item("Amount") = CStr(dblTotalBilled)
                ' The list stores the currency-formatted text here, while the row's Amount keeps
                ' the plain number as a string.
                fs_MIAmt(mIndex) = FormatCurrency(CStr(dblTotalBilled))
                fd_MIPercentCompleteToTal(mIndex) = fs_MIAmt(mIndex)
            Else
                mrowNEW.Item("Amount") = FormatCurrency("0", gs_DecimalPlacesForAmounts)
                fs_MIAmt(mIndex) = "0"
                fd_MIPercentCompleteToTal(mIndex) = fs_MIAmt(mIndex)
            End If
            ' The deduction line carries no tax, so both tax cells are left blank.
            mrowNEW.Item("Taxpercent") = ""
            mrowNEW.Item("TaxAmt") = ""
            If dblTotalBilled <> 0.0 Then
                mrowNEW.Item("TotalAmt") = CStr(dblTotalBilled)
                fd_MITot(mIndex) = FormatCurrency(CStr(dblTotalBilled))
                fd_MIPercentCompleteToTal(mIndex) = fs_MIAmt(mIndex)
            Else
                mrowNEW.Item("TotalAmt") = FormatCurrency("0", gs_DecimalPlacesForAmounts)
                fd_MITot(mIndex) = 0
                fd_MIPercentCompleteToTal(mIndex) = fs_MIAmt(mIndex)

            End If

            mrowNEW.Item("ArrayNum") = mIndex
            ' The deduction row is flagged like an expense row but has no units, rate, item ID or
            ' item type.
            mrowNEW.Item("ExpFlag") = -1

            fi_LastRowNum = mIndex + 1
            fi_RowNum = mIndex + 1
            mIndex = mIndex + 1
            f_dtManInv.Rows.Add(mrowNEW)
        End If

        'update datagrid
        fp_PopulateManualInvoiceGrid(0, False)

        ' Clears any selected grid row, since the rows it pointed to have been replaced.
        grdManualInv.SelectedIndex = -1

        ' The table is written back to session so later postbacks see the rebuilt lines.
        Session("MInvmyTable") = f_dtManInv

        'Reset estimate text boxes at top
        mskMisc.Text = FormatCurrency(gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget WHERE BudgetID = '" & Replace(pstrEstimateID, "'", "''") & "';", Session("cnGlobal")), gs_DecimalPlacesForAmounts)

        ' Totals are recalculated only after all lists are filled, then the selected project's
        ' details are loaded again.
        fp_CalcArrayTotsLoop()
        fs_getSelProjectDetail(False)

    End Sub

#End Region

#Region " Create Invoice From Existing Invoice "

    ''' <summary>
    ''' Loads invoice lines from an earlier transaction; its ID string is turned into a Guid for
    ''' fp_GetOldInv.
    ''' </summary>
    Private Sub fp_CreateInvFromExistingInv(ByVal pstrTransactionID As String)
        On Error Resume Next

        ' An empty ID returns before the Guid is built.
        If pstrTransactionID = "" Then
            Exit Sub
        End If

        Dim pTransactionID As Guid
        pTransactionID = New Guid(pstrTransactionID)

        fp_GetOldInv(pTransactionID)

    End Sub

#End Region

#Region "Drop Down "

    ''' <summary>
    ''' Choosing a budget rebuilds the lines from it and then shows the load-from panel.
    ''' </summary>
    Protected Sub ddBudget_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddBudget.SelectedIndexChanged
        fp_CreateInvFromBudget(ddBudget.SelectedValue.Trim)
        fp_SetPannelLoadFromVisible()
    End Sub

    ''' <summary>
    ''' Shows the load-from panel and moves the grid, totals and memo areas lower to make room for
    ''' it.
    ''' </summary>
    Private Sub fp_SetPannelLoadFromVisible()
        pnlMainLoad.Style("display") = "block"
        pnlMainLoad.Style("top") = "119px"
        pnlMainLoad.Style("left") = "3px"
        dvGrdMI.Style("top") = "270px"
        pnlMain.Style("top") = "589px"
        pnlMemo.Style("top") = "689px"
        Dim imgd As New System.Web.UI.HtmlControls.HtmlImage
        ' FindControl returns Nothing when the image is not on the page, so the icon is changed to
        ' a minus sign only when the image is found.
        imgd = CType(Page.FindControl("imgShowFRomDetail1"), System.Web.UI.HtmlControls.HtmlImage)
        If Not imgd Is Nothing Then
            imgd.Src = "../Theme/CustomImages/minus.gif"
        End If
    End Sub
#End Region
End Class
