' Recalculates client totals on refresh and saves the chosen date-range filter to the user's
' settings and the session. It also prints the client account tab report for the current client
' and date range. Errors in both routines go to gp_ExceptionHandler instead of propagating.
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class Client_Edit
    Inherits BasePage

    Private Sub fp_Refresh()
        Try
            fp_CalcClientTotals()
            PanelToShow.Value = 4

            Dim lsLastFilter As String = ""

            If String.Equals(ddDateRange.SelectedItem.Text, "Custom") Then
                ' A custom range keeps its bounds, as "Custom|<from>|<to>". Other ranges store
                ' only their name.
                lsLastFilter = ddDateRange.SelectedItem.Text & "|" & txtDateFrom.Text & "|" & txtDateTo.Text
            Else
                lsLastFilter = ddDateRange.SelectedItem.Text
            End If

            mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_FILTER_CLIENT_ACCOUNT", lsLastFilter, True, Session("gs_UserID").ToString)
            ' The session copy mirrors the stored setting under the same key.
            Session("LAST_FILTER_CLIENT_ACCOUNT") = lsLastFilter

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub

    Private Sub fp_PrintAccountTabReport()
        Dim lsReportFile As String
        Dim lsReportSelectionFormula As String
        Dim lasReportFieldsName(1) As String
        Dim lasReportFieldsValue(1) As String
        Dim lnReportFields As Short = 0

        Dim lsWorkingDirectory As String = ""

        lsReportFile = ""
        Try
            lsReportFile = Session("ReportsPath") & "Client\Client Account Tab.rpt"
            lasReportFieldsName(0) = "DateFrom"
            ' Each value is wrapped in double quotes so the report receives it as a string
            ' literal.
            lasReportFieldsValue(0) = """" & txtDateFrom.Text & """"
            lasReportFieldsName(1) = "DateTo"
            lasReportFieldsValue(1) = """" & txtDateTo.Text & """"

            ' Both arrays are declared with upper bound 1, so this is 2.
            lnReportFields = lasReportFieldsName.Length
            ' Apostrophes are doubled, so O'Neil becomes 'O''Neil' and stays inside the literal.
            lsReportSelectionFormula = "({Client.ClientID} = '" & Replace(txtCliID.Text.Trim, "'", "''") & "')"
            mdlReports.gp_PrintReportNET("PV", lsReportFile, lsReportSelectionFormula, lnReportFields, lasReportFieldsName, lasReportFieldsValue,
                                         "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally

        End Try
    End Sub

End Class
