' Recalculates a bill grid after a user edits the percent complete, discount or expenses cell of a
' row, and closes the page on request. Each edit handler recovers the row index from the sender's
' client ID. It then recomputes that row's totals for the edited column through fp_UpdateRowTotals
' and finishes with fp_UpdateGridTotals. The percent-complete handler also keeps the last
' non-blank entry per textbox in ViewState and rewrites the textbox as a percentage. Closing saves
' display settings, resets session state and hands navigation to client script.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BQ.TimeLock
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web.UI.DataVisualization.Charting
Imports System.Globalization
Imports System.Web.Security
Imports System.Net.Mail

Partial Public Class br
    Inherits BasePage

    Protected Sub txtPercentComplete_TextChanged(sender As Object, e As System.EventArgs)
        Dim strTemp As String
        Dim strContractAmt As String = ""
        Dim intRowPosition As Integer

        ' The row index comes from the control's client ID. For example,
        ' gridBR_ctl05_txtPercentComplete strips to 05, so CInt gives 5, and subtracting 2 gives
        ' row index 3 in gridBR.Rows.
        strTemp = sender.clientid
        strTemp = strTemp.Replace("gridBR_ctl", "")
        strTemp = strTemp.Replace("_txtPercentComplete", "")
        intRowPosition = CInt(strTemp)
        intRowPosition = intRowPosition - 2

        ' A blank entry is rejected. The textbox is refilled with its last stored value, or with 0
        ' if none is stored, so the recalculation below always sees a value.
        If CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = "" Then
            Alert.Show("Percent complete value is required. Please enter the necessary data.", "", False, "", Me.Page.Title)
            CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Focus()
            If Not Me.ViewState(CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).ClientID) = Nothing Then
                CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = Me.ViewState(CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).ClientID)
            Else
                CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = "0"
                Me.ViewState(CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).ClientID) = "0"
            End If
        Else
            ' ViewState is keyed by the textbox's ClientID, so each row keeps its own last
            ' accepted entry across postbacks.
            Me.ViewState(CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).ClientID) = CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text
        End If

        ' Marks that a percentage was edited during this postback.
        hdnPercentageChanged.Value = True

        ' The percent array is rebuilt first. The row's PercentComplete and AmtNextDue totals are
        ' then updated before the grid totals.
        fp_ReFillPercentCompleteArray()
        fp_UpdateRowTotals(intRowPosition, "PercentComplete", False)
        fp_UpdateRowTotals(intRowPosition, "AmtNextDue", False)
        fp_UpdateGridTotals()

        ' Update the textbox in edit mode to display as:
        ' a) the % amount entered if it is entered with English decimal separator into the English BQ or if it is entered with some other decimal separator which is the same as global in the global BQ. Eg. $0.12 or $12,01 -> $0.12 or $12,01
        ' b) the decimal amount converted to global if it is entered with decimal separator different to the global. Eg. $0.12 or $12,01 into BQ where global is Danish (global decimal separator mark is comma) -> $012 or $1201
        strContractAmt = gp_GetCellText(gridBR.Rows(intRowPosition), "ContractAmount")
        ' An entry containing gs_decCurrSym is treated as an amount and turned into a percentage
        ' of the contract amount in cell 16. For example, an amount of 120 against a contract of
        ' 1000 gives 120 / 1000 * 100 = 12, rounded to the BQ's decimal digits.
        If CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text.Contains(gs_decCurrSym) Then
            ' Cell 16 holds the contract amount. A blank cell renders as "&#160;", which is
            ' stripped before CDbl.
            Dim decGridContractAmountUnformatted As Double = FormatNumber(CDbl(gridBR.Rows(intRowPosition).Cells(16).Text.Replace("&#160;", "")), gs_BQNumberFormatInfo.NumberDecimalDigits)
            ' A contract amount of zero or less would make the division meaningless, so the
            ' percentage is set to 0 instead.
            If decGridContractAmountUnformatted > 0 Then
                CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = FormatNumber(gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text.Replace(gs_decCurrSym, "")) / decGridContractAmountUnformatted * 100, gs_BQNumberFormatInfo.NumberDecimalDigits)
            Else
                CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = 0
            End If
        ElseIf CDbl(strContractAmt) > 0 Then
            ' A plain number is kept as a percentage and reformatted to the BQ's number of decimal
            ' digits.
            CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = FormatNumber(CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text)), gs_BQNumberFormatInfo.NumberDecimalDigits)
        Else
            ' Without a positive contract amount, any entered percentage is replaced by 0.
            CType(gridBR.Rows(intRowPosition).FindControl("txtPercentComplete"), TextBox).Text = 0
        End If
    End Sub


    ''' <summary>
    ''' Same row-index derivation as the percent handler. Only the Discount column and the grid
    ''' totals are recomputed.
    ''' </summary>
    Protected Sub txtDiscount_TextChanged(sender As Object, e As System.EventArgs)

        Dim strTemp As String
        Dim intRowPosition As Integer

        strTemp = sender.clientid
        strTemp = strTemp.Replace("gridBR_ctl", "")
        strTemp = strTemp.Replace("_txtDiscount", "")
        intRowPosition = CInt(strTemp)
        intRowPosition = intRowPosition - 2

        fp_UpdateRowTotals(intRowPosition, "Discount", False)
        fp_UpdateGridTotals()
    End Sub


    ''' <summary>
    ''' Same pattern as the discount handler, but for the Expense column.
    ''' </summary>
    Protected Sub txtExpenses_TextChanged(sender As Object, e As System.EventArgs)

        Dim strTemp As String
        Dim intRowPosition As Integer

        strTemp = sender.clientid
        strTemp = strTemp.Replace("gridBR_ctl", "")
        strTemp = strTemp.Replace("_txtExpenses", "")
        intRowPosition = CInt(strTemp)
        intRowPosition = intRowPosition - 2

        fp_UpdateRowTotals(intRowPosition, "Expense", False)
        fp_UpdateGridTotals()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' Display settings are saved before state is reset. Session ResetTEEL is then forced to False
    ''' after gp_ResetTEEL runs.
    ''' </summary>
    Protected Sub fp_Close()
        fp_SaveDisplaySettings()

        gp_ResetTEEL(False)

        ' Ensure objects don't get refreshed
        Session("ResetTEEL") = False

        Me.MaintainScrollPositionOnPostBack = False
        ' Registering under the same type and key emits the script only once per response. The
        ' browser then runs LogoutNavigator instead of the server redirecting.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(br), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

End Class
