Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits BasePage


#Region " Web Form Designer Generated Code "

#End Region

#Region " Page Description Header "
    '
    ' Name: ManualInvoice.aspx.vb
    ' Description: This page creates the Manual Invoice.
    '

#End Region


    'Tax Variables
    Private fi_RowNum As Integer
    ''' <summary>
    ''' After each row, both counters equal one past the last filled index, which is the count of
    ''' entries.
    ''' </summary>
    Private fi_LastRowNum As Integer


#Region " Page Setup "

    Private Sub fp_CreateInvFromBudget(ByVal pstrBudgetID As String)
        'This routine creates an invoice based upon the passed in Budget
        'Assumes we are called when creating a new Invoice from a budget.
        'Note:  This feature will not be available to users when creating Invoice based upon 
        ' estimates.
        Dim strSQL As String
        Dim rdoNew As IDataReader
        Dim rdo As IDataReader

        Dim dblAmount As Double
        Dim lngRowNum As Integer
        Dim lngRowCount As Integer
        Dim dblMarkup, dblTax As Double
        Dim dblItemTaxAmt As Double
        Dim dblItemPercCompTot As Double
        Dim dblItemTot As Double
        Dim blnBillMETonNoItemTax As Boolean
        Dim strMETNoItemTax As String
        Dim dblMETPercent As Double
        Dim dblMETAmount As Double
        Dim dblNoMarkTax As Double
        Dim dr As DataRow

        ' Any statement that raises an error is skipped and execution continues with the next one,
        ' so later values may be left from an earlier step or row.
        On Error Resume Next
        'Exit sub if BudgetID = ''
        'returns when clicking the budget button on the screen
        If pstrBudgetID = "" Then
            ' An empty budget ID returns before the grid, session table or line lists are
            ' touched.
            Exit Sub
        End If

        'Show the Hidden Columns on the Grid
        fp_ShowHiddenGridColumns(True)

        'Used to determine if MET is billed or not.
        blnBillMETonNoItemTax = False

        'Get the dblMETPercent of the date we want to calculate ETC's for.
        strSQL = "SELECT MainExpenseTax FROM Project" &
            " WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "';"
        dblMETPercent = CDbl(gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")))

        'check for MAX(METNoItemTax) on project or client level.
        strSQL = "SELECT MAX(METNoItemTax) FROM Project" & " WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
        strMETNoItemTax = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        ' A true flag arrives as the string "-1". The project setting wins; the client is checked
        ' only when the project flag is not "-1", and MAX means any client of the project with the
        ' flag set turns it on.
        If strMETNoItemTax = "-1" Then
            blnBillMETonNoItemTax = True
        Else
            strSQL = "SELECT MAX(METNoItemTax) FROM Client WHERE ClientID IN " &
                "(SELECT ClientID FROM Project WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "')"
            strMETNoItemTax = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strMETNoItemTax = "-1" Then
                blnBillMETonNoItemTax = True
            Else
                blnBillMETonNoItemTax = False
            End If
        End If

        ' Clearing these selections keeps this invoice tied only to the budget.
        ddPrevInvoice.SelectedValue = ""
        ddEstimate.SelectedValue = ""

        'Get all from BudgetActivity for this ProjectID
        strSQL = "SELECT BADescription, BAHours, BARate " &
            ", PercentComplete, ActivityID,BATax1_Rate,BATax2_Rate,BATax3_Rate" &
            " FROM BudgetActivity" &
            " WHERE BudgetID = '" & pstrBudgetID.Replace("'", "''") & "';"

        rdoNew = gf_ExecuteReader(strSQL, Session("cnGlobal"))

        ' The lists are reset before the session table is reloaded and cleared, so no rows or
        ' slots from an earlier build remain.
        fp_ResetGlobalVariables(False)
        f_dtManInv = Session("MInvmyTable")
        'Make sure the table is empty
        f_dtManInv.Clear()

        With rdoNew

            'Get of the count of the total number of rows
            lngRowNum = 0

            While rdoNew IsNot Nothing AndAlso .Read

                dblAmount = 0
                dblItemPercCompTot = 0
                dr = f_dtManInv.NewRow
                'Add GridList Entry
                fp_AddListEntry()
                'Description
                fs_MIDescription(lngRowNum) = ((rdoNew("BADescription")) & "")

                ' With a null rate or null hours, the amount stays 0 and the Amount and TotalAmt
                ' cells stay blank.
                If Not IsDBNull(.Item("BARate")) And Not IsDBNull(.Item("BAHours")) Then
                    'allow for write
                    If Not IsDBNull(.Item("PercentComplete")) Then
                        dblAmount = (CDbl(.Item("BARate")) * CDbl(.Item("BAHours")))
                        ' Example: rate 100, hours 10 and 50 percent complete give an amount of
                        ' 1000 and a percent-complete total of 500.
                        dblItemPercCompTot = CDbl(.Item("BARate")) * CDbl(.Item("BAHours")) * (CDbl(.Item("PercentComplete")) / 100)
                        fd_Rate(lngRowNum) = CDbl(.Item("BARate"))
                        fd_Units(lngRowNum) = CDbl(.Item("BAHours"))
                        ' FormatNumber with -1 digits rounds to the regional default decimal
                        ' count, and the string is converted back into the Double.
                        dblAmount = FormatNumber(dblAmount, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        fs_MIAmt(lngRowNum) = CStr(dblAmount)
                        fs_PercentComplete(lngRowNum) = .Item("PercentComplete")
                        dblItemPercCompTot = FormatNumber(dblItemPercCompTot, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        fd_MITot(lngRowNum) = dblItemPercCompTot
                        fd_MIPercentCompleteToTal(lngRowNum) = dblItemPercCompTot
                    Else
                        dblAmount = (CDbl(.Item("BARate")) * CDbl(.Item("BAHours")))
                        fd_Rate(lngRowNum) = CDbl(.Item("BARate"))
                        fd_Units(lngRowNum) = CDbl(.Item("BAHours"))
                        dblItemPercCompTot = dblAmount
                        fs_PercentComplete(lngRowNum) = ""
                        dblAmount = FormatNumber(dblAmount, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        fs_MIAmt(lngRowNum) = CStr(dblAmount)
                        dblItemPercCompTot = FormatNumber(dblItemPercCompTot, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        fd_MITot(lngRowNum) = (dblItemPercCompTot)
                        fd_MIPercentCompleteToTal(lngRowNum) = (dblItemPercCompTot)
                    End If
                End If
                'Catch up the rest
                'Tax
                fd_MITax(lngRowNum) = 0
                'Tax Amount
                fd_MITaxAmt(lngRowNum) = 0
                'Expense Flag
                fb_ExpFlag(lngRowNum) = False
                'Memo
                fb_Memo(lngRowNum) = ""
                'ItemID
                fs_ItemID(lngRowNum) = (rdoNew("ActivityID") & "")
                'ItemType
                fs_ItemType(lngRowNum) = "1"

                'Update the table that has the data for the FooterRow
                Dim drInvFoot As DataRow = f_dtManInv.NewRow
                drInvFoot("Description") = ((rdoNew("BADescription")) & "")
                ' A zero amount leaves the column DBNull so the grid cell shows nothing.
                If Not (dblAmount = 0) Then
                    drInvFoot("Amount") = CStr(dblAmount)
                Else
                    'then we do not want to show a value for amount when that value is 0
                End If

                ' Appending "" turns DBNull into an empty string, so a null percent leaves the
                ' column unset.
                If (.Item("PercentComplete") & "") <> "" Then
                    drInvFoot("PercentComplete") = CDbl((.Item("PercentComplete") & ""))
                Else
                    'then do not want to fill table with percent complete field
                    ' percent complete is NULL
                End If

                ' The activity tax percent is the sum of the three rates, e.g. 5 + 7 + 0 = 12.
                dblTax = 0
                If Not IsDBNull(rdoNew("BATax1_Rate")) Then dblTax = dblTax + CDbl(rdoNew("BATax1_Rate"))
                If Not IsDBNull(rdoNew("BATax2_Rate")) Then dblTax = dblTax + CDbl(rdoNew("BATax2_Rate"))
                If Not IsDBNull(rdoNew("BATax3_Rate")) Then dblTax = dblTax + CDbl(rdoNew("BATax3_Rate"))
                fd_MITax(lngRowNum) = dblTax
                drInvFoot("Taxpercent") = dblTax
                ' Activity tax is charged on the percent-complete total, not the full amount.
                ' Example: 500 * 12 / 100 = 60, giving a total of 560.
                dblItemTaxAmt = (dblItemPercCompTot) * (dblTax / 100)
                fd_MITaxAmt(lngRowNum) = dblItemTaxAmt
                ' When the amount is 0, TotalAmt stays empty and fd_MITot keeps its untaxed value.
                If Not (dblAmount = 0) Then
                    dblItemPercCompTot = dblItemPercCompTot * (1 + dblTax / 100)
                    drInvFoot("TotalAmt") = CStr(dblItemPercCompTot)
                    fd_MITot(lngRowNum) = dblItemPercCompTot
                Else
                    'do not want to see a value for total amount if Amount = 0
                End If
                'assign value to hidden column containing array subscript to GridRow
                drInvFoot("ArrayNum") = lngRowNum
                'assign value to hidden column containing if row item is an expense or activity
                'values can be true(-1) or false(0), true mean it is an expense
                drInvFoot("ExpFlag") = 0
                drInvFoot("ItemUnits") = CDbl(.Item("BAHours"))
                drInvFoot("ItemRate") = CDbl(.Item("BARate"))
                drInvFoot("ManInvItemID") = (rdoNew("ActivityID") & "")
                ' Item type "1" marks an activity and "0" marks an expense. ExpFlag 0 or -1
                ' carries the same distinction.
                drInvFoot("ManInvItemType") = "1"

                'Increment these values for next Loop
                fi_LastRowNum = lngRowNum + 1
                fi_RowNum = lngRowNum + 1
                lngRowNum = lngRowNum + 1
                f_dtManInv.Rows.Add(drInvFoot)
            End While
        End With

        Call gp_CloseReader(rdoNew)

        'Get all from BudgetExpense for this ProjectID
        strSQL = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt" &
            ", BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID " &
            "FROM BudgetExpense " &
            "WHERE BudgetID = '" & pstrBudgetID.Replace("'", "''") & "';"

        rdo = gf_ExecuteReader(strSQL, Session("cnGlobal"))

        With rdo
            'Get the count of the total number of rows
            lngRowCount = 0

            While rdo IsNot Nothing AndAlso .Read
                dblAmount = 0
                dblItemTaxAmt = 0
                dblMarkup = 0
                dblNoMarkTax = 0
                dblItemTot = 0

                dr = f_dtManInv.NewRow
                'Add GridList Entry
                fp_AddListEntry()
                'Description
                fs_MIDescription(lngRowNum) = (rdo("BEDescription") & "")

                'Amount
                If Not IsDBNull(.Item("BEUnits")) And Not IsDBNull(.Item("BEAmt")) Then
                    'If we put the markup on the pre-tax amount
                    'here instead of after, the tax amount would be really accurate.
                    'There is serious rounding error introduced here and below
                    If Not IsDBNull(.Item("PercentComplete")) Then
                        dblAmount = CDbl(.Item("BEUnits")) * CDbl(.Item("BEAmt"))
                        dblItemPercCompTot = ((CDbl(.Item("BEUnits")) * CDbl(.Item("BEAmt"))) * (CDbl(.Item("PercentComplete")) / 100))

                        If Not IsDBNull(.Item("BEMarkUp")) Then
                            ' Markup applies to the full amount. Example: 4 units at 25 is 100,
                            ' and markup 10 makes it 110.
                            dblAmount = dblAmount * (1 + (.Item("BEMarkUp") / 100))
                        End If

                        fd_Units(lngRowNum) = .Item("BEUnits")
                        fd_Rate(lngRowNum) = .Item("BEAmt")


                        ' From here dblMarkup holds the summed tax rates, not the BEMarkUp
                        ' percent. Null rates count as 0, e.g. 5 + 3 + null = 8.
                        If Not IsDBNull(.Item("BETax1_Rate")) Then
                            dblMarkup = .Item("BETax1_Rate")
                        End If

                        If Not IsDBNull(.Item("BETax2_Rate")) Then
                            dblMarkup = dblMarkup + .Item("BETax2_Rate")
                        End If

                        If Not IsDBNull(.Item("BETax3_Rate")) Then
                            dblMarkup = dblMarkup + .Item("BETax3_Rate")
                        End If

                        dblItemTot = dblAmount * (1 + dblMarkup / 100)

                        ' Tax is taken on the marked-up amount: 110 * 8 / 100 = 8.8.
                        dblNoMarkTax = dblAmount * (dblMarkup / 100)

                        'Store the percent complete value
                        fs_PercentComplete(lngRowNum) = .Item("PercentComplete") & ""

                        'Calculate the dblMETPercent of the MET to bill on activities item amount
                        'If no item Item tax then not to bill MET on full amount just to bill MET on marked up item amount
                        If blnBillMETonNoItemTax = True Then
                            dblMETAmount = dblAmount * dblMETPercent / 100
                        Else
                            dblMETAmount = (dblAmount + dblNoMarkTax) * dblMETPercent / 100
                        End If
                        dblNoMarkTax = dblNoMarkTax + dblMETAmount
                        ' MET is folded into the tax amount, and dblMarkup becomes the effective
                        ' tax percent of the marked-up amount: (8.8 + 2.2) / 110 * 100 = 10.
                        ' Double division does not raise an error, so when dblAmount is 0 this
                        ' yields NaN or infinity.
                        dblMarkup = (dblNoMarkTax / dblAmount) * 100

                        ' The percent-complete total includes tax and MET, and it replaces the
                        ' pre-markup value set above: (110 + 11) * 50 / 100 = 60.5.
                        dblItemPercCompTot = (dblAmount + dblNoMarkTax) * (CDbl(.Item("PercentComplete")) / 100)

                        ' For a partly complete expense, the item total is the percent-complete
                        ' total, not the full amount.
                        dblItemTot = dblItemPercCompTot

                        'Round-off 12/20/98
                        dblAmount = FormatNumber(dblAmount, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblItemTot = FormatNumber(dblItemTot, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblNoMarkTax = FormatNumber(dblNoMarkTax, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblMarkup = FormatNumber(dblMarkup, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblItemPercCompTot = FormatNumber(dblItemPercCompTot, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)

                        fs_MIAmt(lngRowNum) = CStr(dblAmount)
                        fd_MITot(lngRowNum) = CStr(dblItemTot)
                        fd_MITax(lngRowNum) = dblMarkup
                        ' This slot holds the pre-tax marked-up amount scaled by percent complete
                        ' (110 * 0.5 = 55). The tax slot below is scaled the same way (11 * 0.5 =
                        ' 5.5).
                        fd_MIPercentCompleteToTal(lngRowNum) = (dblAmount * (CDbl(.Item("PercentComplete")) / 100))
                        fd_MITaxAmt(lngRowNum) = dblNoMarkTax * (CDbl(.Item("PercentComplete")) / 100)

                        'ItemID
                        fs_ItemID(lngRowNum) = (.Item("ExpID") & "")
                        'ItemType
                        fs_ItemType(lngRowNum) = "0"

                    Else
                        'Do not allow for 0 as a value
                        fs_PercentComplete(lngRowNum) = ""
                        dblAmount = CDbl(.Item("BEUnits")) * CDbl(.Item("BEAmt"))

                        If Not IsDBNull(.Item("BEMarkUp")) Then
                            dblAmount = dblAmount * (1 + .Item("BEMarkUp") / 100)
                        End If

                        fd_Units(lngRowNum) = .Item("BEUnits")
                        fd_Rate(lngRowNum) = .Item("BEAmt")

                        ' Without percent complete, the percent-complete total is the full
                        ' marked-up amount.
                        dblItemPercCompTot = dblAmount

                        If Not IsDBNull(.Item("BETax1_Rate")) Then
                            dblMarkup = .Item("BETax1_Rate")
                        End If

                        If Not IsDBNull(.Item("BETax2_Rate")) Then
                            dblMarkup = dblMarkup + .Item("BETax2_Rate")
                        End If

                        If Not IsDBNull(.Item("BETax3_Rate")) Then
                            dblMarkup = dblMarkup + .Item("BETax3_Rate")
                        End If

                        dblItemTot = dblAmount * (1 + dblMarkup / 100)

                        dblNoMarkTax = dblAmount * (dblMarkup / 100)

                        'Calculate the dblMETPercent of the MET to bill on activities item amount
                        'If no item Item tax then not to bill MET on full amount just to bill MET on marked up item amount
                        If blnBillMETonNoItemTax = True Then
                            dblMETAmount = dblAmount * dblMETPercent / 100
                        Else
                            dblMETAmount = (dblAmount + dblNoMarkTax) * dblMETPercent / 100
                        End If

                        dblMarkup = (dblNoMarkTax / dblAmount) * 100

                        ' Without percent complete, the total is the marked-up amount plus item
                        ' tax: 110 + 8.8 = 118.8.
                        dblItemTot = dblAmount + dblNoMarkTax

                        'Round-off 12/20/98

                        dblAmount = FormatNumber(dblAmount, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblItemTot = FormatNumber(dblItemTot, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblNoMarkTax = FormatNumber(dblNoMarkTax, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblMarkup = FormatNumber(dblMarkup, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                        dblItemPercCompTot = FormatNumber(dblItemPercCompTot, NumDigitsAfterDecimal:=-1, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)

                        fs_MIAmt(lngRowNum) = CStr(dblAmount)
                        fd_MITot(lngRowNum) = CStr(dblItemTot)
                        fd_MITax(lngRowNum) = dblMarkup
                        fd_MITaxAmt(lngRowNum) = dblNoMarkTax
                        fd_MIPercentCompleteToTal(lngRowNum) = dblItemPercCompTot

                        'ItemID
                        fs_ItemID(lngRowNum) = (.Item("ExpID") & "")
                        'ItemType
                        fs_ItemType(lngRowNum) = "0"
                    End If

                    'Allow stuff to be written
                End If

                ' Every expense row is flagged as an expense, even when units or amount are null.
                fb_ExpFlag(lngRowNum) = True
                'Memo
                fb_Memo(lngRowNum) = ""

                'Update the table that has the data for the FooterRow
                Dim drInvFoot As DataRow = f_dtManInv.NewRow
                drInvFoot("Description") = ((rdo("BEDescription")) & "")
                If Not (dblAmount = 0) Then
                    drInvFoot("Amount") = CStr(dblAmount)
                Else
                    'do not want to show a value for amount when that value is 0
                End If

                If (.Item("PercentComplete") & "") <> "" Then
                    drInvFoot("PercentComplete") = CDbl(.Item("PercentComplete") & "")
                Else
                    'not doing any conversion so that column in the datagrid row does not show data
                    ' MI.Item("PercentComplete") is NULL
                End If

                drInvFoot("Taxpercent") = dblMarkup
                ' The grid row shows the unscaled tax amount, while fd_MITaxAmt holds the value
                ' scaled by percent complete.
                drInvFoot("TaxAmt") = dblNoMarkTax
                If Not (dblAmount = 0) Then
                    drInvFoot("TotalAmt") = CStr(dblItemTot)
                Else
                    'do not want to show any value for the dblITemTotal amount when the amount is 0
                End If
                'assign value to hidden column containing array subscript to GridRow
                drInvFoot("ArrayNum") = lngRowNum
                'assign value to hidden column containing if row item is an expense or activity
                'values can be true(-1) or false(0), true mean it is an expense
                drInvFoot("ExpFlag") = -1

                'update ManualInvoice item qty and rate data
                drInvFoot("ItemUnits") = (fd_Units(lngRowNum))
                drInvFoot("ItemRate") = (fd_Rate(lngRowNum))
                drInvFoot("ManInvItemID") = (rdo("ExpID") & "")
                drInvFoot("ManInvItemType") = "0"
                'Increment these values for next Loop
                fi_LastRowNum = lngRowNum + 1
                fi_RowNum = lngRowNum + 1
                lngRowNum = lngRowNum + 1
                f_dtManInv.Rows.Add(drInvFoot)
            End While
        End With

        Call gp_CloseReader(rdo)

        ' The amount-billed line is added only when a project is loaded.
        If txtProjectID.Text.Trim <> "" Then
            Dim dblPreviouslyBilled As Double
            Dim dblAmtBilled As Double
            Dim dblRetainerAmounts As Double
            'Get the sum of the previously billed amounts
            strSQL = "SELECT SUM(TransactionInvBillAmt) FROM TransactionTable WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "'" &
                " AND PayID IS NULL AND TransactionInvNum <> '0' AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0);"
            dblPreviouslyBilled = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            'manual retainer tweaks
            strSQL = "SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "'" &
            " AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            dblRetainerAmounts = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            ' The sum is negated so that it reduces the invoice: billed 800 plus retainer 200
            ' gives -1000.
            dblAmtBilled = (dblPreviouslyBilled + dblRetainerAmounts) * -1
            'Create a Footer row for the amount Billed
            Dim drInvFoot As DataRow = f_dtManInv.NewRow
            'Description
            drInvFoot("Description") = "Less Amount Billed"
            'Add GridList Entry
            fp_AddListEntry()
            fs_MIDescription(lngRowNum) = "Less Amount Billed"
            If Not (dblAmtBilled = 0) Then
                drInvFoot("Amount") = CStr(dblAmtBilled)
                'Store the value of dblAmtBilled into the array
                fs_MIAmt(lngRowNum) = FormatCurrency(CStr(dblAmtBilled))
                fd_MIPercentCompleteToTal(lngRowNum) = fs_MIAmt(lngRowNum)
            Else
                ' A zero is shown as formatted currency so the line still appears.
                drInvFoot("Amount") = FormatCurrency("0", NumDigitsAfterDecimal:=gs_DecimalPlacesForAmounts, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                fs_MIAmt(lngRowNum) = "0"
                fd_MIPercentCompleteToTal(lngRowNum) = fs_MIAmt(lngRowNum)
            End If
            drInvFoot("Taxpercent") = ""
            drInvFoot("TaxAmt") = ""
            If Not (dblAmtBilled = 0) Then
                drInvFoot("TotalAmt") = CStr(dblAmtBilled)
                fd_MITot(lngRowNum) = FormatCurrency(CStr(dblAmtBilled))
            Else
                drInvFoot("TotalAmt") = FormatCurrency("0", NumDigitsAfterDecimal:=gs_DecimalPlacesForAmounts, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)
                fd_MITot(lngRowNum) = 0
            End If
            'assign value to hidden column containing array subscript to GridRow
            drInvFoot("ArrayNum") = lngRowNum
            'assign value to hidden column containing if row item is an expense or activity
            'values can be true(-1) or false(0), true mean it is an expense
            drInvFoot("ExpFlag") = -1
            'Increment these values for next Loop
            fi_LastRowNum = lngRowNum + 1
            fi_RowNum = lngRowNum + 1
            lngRowNum = lngRowNum + 1
            'Add Footer Row
            f_dtManInv.Rows.Add(drInvFoot)
        Else
            'this is a new invoice there is no project information
        End If

        ' The grid is filled before the selection is cleared and the table is written back to the
        ' session.
        fp_PopulateManualInvoiceGrid(0, False)

        'No Current Row
        grdManualInv.SelectedIndex = -1

        'Re-Setting the session value
        Session("MInvmyTable") = f_dtManInv

        ' The miscellaneous amount is summed from the Budget table rather than from the item rows.
        mskMisc.Text = FormatCurrency(gf_ExecuteQueryScalar(
            "SELECT SUM(BudgetMiscAmt) FROM Budget WHERE BudgetID = '" &
            pstrBudgetID.Replace("'", "''") & "';",
            Session("cnGlobal")), NumDigitsAfterDecimal:=gs_DecimalPlacesForAmounts, UseParensForNegativeNumbers:=TriState.UseDefault, GroupDigits:=TriState.UseDefault)

        ' Totals are computed only after every slot, including the amount-billed line, is filled.
        fp_CalcArrayTotsLoop()

        fs_getSelProjectDetail(False)


    End Sub



#End Region

End Class
