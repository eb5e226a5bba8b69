' Sets up a billing grid page from global settings read through the session's shared OleDb
' connection, and keeps its date filter and grid rows in step with that state. Initialization
' builds the data structure first, then loads two ceiling values into page fields and seeds the
' period combo and a ViewState flag. The date-visibility routine depends on the period text that
' initialization may set to "As Of". The row refresh copies hidden-field values, which the page
' fills elsewhere, into visible cells.
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices.Autodiscover
Partial Public Class br
    Inherits BasePage

    Private Sub fp_GetCeilingTaxSettings()
        Dim lsValue As String = String.Empty
        lsValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_MSTCEILING", "0", False, "")
        If lsValue = "" Then
            decMSTCeil = 0
        Else
            decMSTCeil = Convert.ToDouble(lsValue)
        End If

        lsValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_METCEILING", "0", False, "")
        If lsValue = "" Then
            decMETCeil = 0
        Else
            decMETCeil = Convert.ToDouble(lsValue)
        End If
    End Sub

    ''' <summary>
    ''' For one row, each hidden value that is not "0" overwrites its matching display cell. A "0"
    ''' value leaves the cell's previous text in place rather than showing zero.
    ''' </summary>
    Private Sub fp_UpdateBRGridAfterWUD(ByVal rowNumber As Integer)

        If CType(gridBR.Rows(rowNumber).FindControl("hdnBillableGrid"), HiddenField).Value <> "0" Then
            ' Cells are found by column name through gp_GetCellIndex, so reordering the grid
            ' columns does not break the mapping.
            gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "AmtBillable")).Text = CType(gridBR.Rows(rowNumber).FindControl("hdnBillableGrid"), HiddenField).Value
        End If

        If CType(gridBR.Rows(rowNumber).FindControl("hdnServiceAmt"), HiddenField).Value <> "0" Then
            gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "ServiceAmt")).Text = CType(gridBR.Rows(rowNumber).FindControl("hdnServiceAmt"), HiddenField).Value
        End If

        If CType(gridBR.Rows(rowNumber).FindControl("hdnServiceTaxAmt"), HiddenField).Value <> "0" Then
            gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "ServiceTaxAmt")).Text = CType(gridBR.Rows(rowNumber).FindControl("hdnServiceTaxAmt"), HiddenField).Value
        End If

        If CType(gridBR.Rows(rowNumber).FindControl("hdnNetBill"), HiddenField).Value <> "0" Then
            Dim asss As String = CType(gridBR.Rows(rowNumber).FindControl("hdnNetBill"), HiddenField).Value
            ' Net bill goes into the editable next-due textbox, not a cell. It is first normalised
            ' to US decimal form, then converted back to the global decimal format, so
            ' FormatCurrency parses it consistently with gs_DecimalPlacesForAmounts digits.
            If asss <> "" Then
                CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(asss)), gs_DecimalPlacesForAmounts)
            End If
        End If

        If CType(gridBR.Rows(rowNumber).FindControl("hdnMainServiceTaxAmt"), HiddenField).Value <> "0" Then
            gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "MainServiceTaxAmt")).Text = CType(gridBR.Rows(rowNumber).FindControl("hdnMainServiceTaxAmt"), HiddenField).Value
        End If

        If CType(gridBR.Rows(rowNumber).FindControl("hdnFixedFeeAmt"), HiddenField).Value <> "0" Then
            gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "FixedFeeAmt")).Text = CType(gridBR.Rows(rowNumber).FindControl("hdnFixedFeeAmt"), HiddenField).Value
        End If

        If CType(gridBR.Rows(rowNumber).FindControl("hdnTotalLabour"), HiddenField).Value <> "0" Then
            gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "TotalLabour")).Text = CType(gridBR.Rows(rowNumber).FindControl("hdnTotalLabour"), HiddenField).Value
        End If

    End Sub

    Private Sub subInitiliazeForm()
        Try
            ' The data structure is built before the settings are read, and any exception from
            ' either step is passed to gp_ExceptionHandler instead of stopping the page.
            fp_CreateDataStructure()
            fp_GetCeilingTaxSettings()

            ' The returned setting string is used directly as a Boolean condition.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "False", False, "") Then
                cmbPeriod.Text = "As Of"
            End If

            'Get the WUD is to have extra lines settings
            ViewState("skipWUDXtraTE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_WUD_XTRATIME", "0", False, ""))

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Private Sub fp_SetDateTextBoxVisibility()
        ' Only on the first load, and only when billing-through is enabled, the start date comes
        ' from the session and the end date defaults to today if blank. Postbacks keep whatever
        ' the user entered.
        If Not IsPostBack Then
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "False", False, "") Then
                txtDateFrom.Text = Session("gd_FromDate")
                If txtDateTo.Text = "" Then
                    txtDateTo.Text = Now().ToShortDateString
                End If
            End If
        End If

        ' The comparison is upper-cased, so any letter case matches. "As Of" shows only the end
        ' date at 720px, "Custom" shows both dates with labels and moves the end date to 838px,
        ' and every other period hides all four controls.
        If cmbPeriod.Text.ToUpper = "AS OF" Then
            txtDateFrom.Style.Add("display", "none")
            txtDateFrom.Style.Add("visibility", "hidden")
            txtDateTo.Style.Add("display", "block")
            txtDateTo.Style.Add("visibility", "visible")
            txtDateTo.Style.Add("left", "720px")
            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")
        ElseIf cmbPeriod.Text.ToUpper = "CUSTOM" Then
            txtDateFrom.Style.Add("display", "block")
            txtDateFrom.Style.Add("visibility", "visible")
            txtDateTo.Style.Add("display", "block")
            txtDateTo.Style.Add("visibility", "visible")
            txtDateTo.Style.Add("left", "838px")
            lblDateFrom.Style.Add("display", "block")
            lblDateTo.Style.Add("display", "block")
        Else
            txtDateFrom.Style.Add("display", "none")
            txtDateFrom.Style.Add("visibility", "hidden")
            txtDateTo.Style.Add("display", "none")
            txtDateTo.Style.Add("visibility", "hidden")
            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")
        End If
    End Sub

End Class
