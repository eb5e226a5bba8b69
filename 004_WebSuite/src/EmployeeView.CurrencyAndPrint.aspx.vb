' Part of the employee view page: it fills the employee currency and security-template drop-downs,
' prints employee reports and saves the filter switch. Each print link passes a fixed report path
' to fp_PrintReport, which prefixes the session's report folder.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Web

Partial Class Employee_EmployeeView
    Inherits BasePage

    Private Sub fp_FillEmpCurrencyDD()
        Dim sSql As String = ""
        Dim dt As DataTable = Nothing
        Dim li As ListItem

        ' The display name joins country and symbol as "Country [ Symbol ]"; SQL Server
        ' concatenates with + while other providers use &, so the query text depends on the
        ' session's data provider.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSql = "SELECT CurrencyID," & _
                "Country + ' [ ' + CurrencySymbol  + ' ] ' AS Name " & _
                "from CurrencyMultiplier ORDER BY Country;"
        Else
            sSql = "SELECT CurrencyID," & _
                "Country & "" [ ""  & CurrencySymbol & "" ] ""  AS Name " & _
                "from CurrencyMultiplier ORDER BY Country;"
        End If

        dt = gf_GetDataTable2(Session("cnGlobal"), sSql, True)
        ddEmpCurrency.DataTextField = "Name"
        ddEmpCurrency.DataValueField = "CurrencyID"
        ddEmpCurrency.DataSource = dt
        ddEmpCurrency.DataBind()
        ' The blank first item has the empty GUID as its value, giving a no-currency choice ahead
        ' of the bound rows.
        ddEmpCurrency.Items.Insert(0, New ListItem("", Guid.Empty.ToString()))
        If Not ddEmpCurrency Is Nothing Then
            ' Each item's text is copied into a Title attribute so the full name shows as a
            ' tooltip.
            For Each li In ddEmpCurrency.Items
                li.Attributes.Add("Title", li.Text)
            Next
        End If

    End Sub


    Private Sub fp_FillEmpSecurity()
        Dim sSql As String = ""
        Dim dt As DataTable = Nothing

        ' DISTINCT leaves one entry per template name, and 'Billing and AP' is never offered; the
        ' name serves as both text and value.
        sSql = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate " & _
        "WHERE SettingName <>'Billing and AP';"

        dt = gf_GetDataTable2(Session("cnGlobal"), sSql, True)
        ddEmpSecurity.DataTextField = "SettingName"
        ddEmpSecurity.DataValueField = "SettingName"
        ddEmpSecurity.DataSource = Nothing
        ddEmpSecurity.DataSource = dt
        ddEmpSecurity.DataBind()
    End Sub

    Private Sub fp_PrintReport(ByVal reportName As String)
        ' Plain concatenation: every name passed below starts with a backslash, and sel stays
        ' empty, so no filter text is sent.
        Dim rptName As String = Session("ReportsPath") & reportName
        Dim sel As String = ""
        'Printing API     
        gp_PrintReportWithFilters(rptName, sel, Nothing, Nothing)
    End Sub

    Private Sub lnkPrintEmpDetailList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpDetailList.Click
        fp_PrintReport("\Employee\Employee Master File(detail).rpt")
    End Sub

    Private Sub lnkPrintEmpPerformance_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpPerformance.Click
        fp_PrintReport("\Employee\Employee Performance Tab.rpt")
    End Sub

    Private Sub lnkPrintEmpTCardSumm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpTCardSumm.Click
        fp_PrintReport("\Employee\Employee Time Card Summary.rpt")
    End Sub

    Private Sub lnkPrintEmpVacHolCmp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpVacHolCmp.Click
        fp_PrintReport("\Employee\Employee Vac Sick Holiday(Comparison).rpt")
    End Sub

    Private Sub lnkPrintEmpGrps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpGrps.Click
        fp_PrintReport("\Employee\Employee Master File By Groups.rpt")
    End Sub

    Private Sub lnkPrintEmpDailTCard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpDailTCard.Click
        fp_PrintReport("\Employee\Employee Time Card(daily).rpt")
    End Sub

    Private Sub lnkPrintEmpMonTCard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintEmpMonTCard.Click
        fp_PrintReport("\Employee\Employee Time Card(Monthly).rpt")
    End Sub

    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged
        ' The checkbox state is saved as a per-user setting under FILTER_SWITCH_EMP before
        ' fp_FillList is called.
        gf_WriteSettings(Session("cnGlobal"), "FILTER_SWITCH_EMP", chkFilters.Checked.ToString, True, Session("gs_UserID").ToString)
        fp_FillList()

    End Sub


End Class
