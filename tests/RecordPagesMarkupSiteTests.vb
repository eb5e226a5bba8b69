' The record pages' markup (activity, client, employee, expense code and vendor pages)
' through the running site, behind the login: each tab panel holds its own fields, each field
' stands after its name, and a panel that the code shows renders only once the code opens it.
<Collection("Site")>
Public Class RecordPagesMarkupSiteTests

    Private ReadOnly LoginSite As LoginSite
    Private ReadOnly mcSession As System.Net.CookieContainer

    Public Sub New(ByVal pSite As LoginSite)
        LoginSite = pSite
        mcSession = LoginSite.LoggedIn("supervisor", "supervisor")
    End Sub

    Private Function Open(ByVal psPath As String) As String
        Return LoginSite.GetPage(psPath, mcSession)
    End Function

    Private Function Post(ByVal psPath As String, ByVal psPage As String, ByVal psTarget As String, ParamArray psFields As String()) As String
        Return LoginSite.PostBack(psPath, psPage, psTarget, mcSession, psFields)
    End Function

    ' Asserts that the panel holds each field and that the field's own line begins with its name.
    Private Shared Sub Holds(ByVal psPanel As String, ParamArray psNameAndField As String())
        For i As Integer = 0 To psNameAndField.Length - 1 Step 2
            Dim lmLine As Match = Regex.Match(psPanel, "\n([^\n]*?)<(?:input|select|textarea)[^>]*\bid=""" & psNameAndField(i + 1) & """")
            Assert.True(lmLine.Success, psNameAndField(i + 1) & " is not in the panel")
            Assert.Contains(psNameAndField(i), Regex.Replace(lmLine.Groups(1).Value, "<[^>]*>", ""))
        Next
    End Sub

    ''' <summary>New client: General, Billing, Other and Account each hold their fields after their
    ''' names, the tab buttons show their captions, and the auto-add project's fields render only
    ''' once Auto Add is ticked.</summary>
    <Fact>
    Public Sub ClientEditTabsHoldTheirNamedFields()
        Dim lsPage As String = Post("Client/Client.aspx", Open("Client/Client.aspx"), "lnkNew")
        Holds(Panel(lsPage, "ClientGeneral"), "Street:", "txtCliSt", "Fax:", "txtCliFax", "Web:", "txtCliWeb", "Status:", "cmbClientStatus")
        Holds(Panel(lsPage, "ClientBilling"), "Terms:", "ddClientTerm", "Message on Invoice:", "txtMsgOnInvoice")
        Holds(Panel(lsPage, "ClientDetails"), "First Name:", "txtFName", "Mobile:", "txtMobile")
        Holds(Panel(lsPage, "ClientAccounts"), "Date Range:", "ddDateRange", "Amount Owed:", "lblTotalAmtOwed")
        Assert.Matches(">\s*Billing\s*$", Panel(lsPage, "btnBilling"))
        Assert.DoesNotContain("id=""txtProjCode""", lsPage)
        lsPage = Post("Client/Client_Edit.aspx", lsPage, "chkAutoAdd", "txtCliID=H37T1", "chkAutoAdd=on")
        Holds(Panel(lsPage, "pnlAddNewProj"), "Project Code:", "txtProjCode", "Phase:", "txtProjPhase")
    End Sub

    ''' <summary>The employee and vendor forms: each tab panel that their tab scripts switch holds
    ''' its fields after their names.</summary>
    <Fact>
    Public Sub EmployeeAndVendorTabsHoldTheirNamedFields()
        Dim lsPage As String = Post("Employee/Employee.aspx", Open("Employee/Employee.aspx"), "lnkNew")
        Holds(Panel(lsPage, "EmployeeGeneral"), "Title:", "txtEmpTitle", "Email:", "txtEmpEmail")
        Holds(Panel(lsPage, "EmployeeRate"), "Bill Rate:", "txtEmpBR", "Cost Rate:", "txtEmpCR")
        Holds(Panel(lsPage, "EmployeeDetail"), "Vacation:", "txtEmpVacc", "Per Week:", "txtEmpPerWeek")
        Holds(Panel(lsPage, "EmployeeTax"), "Filing Status:", "ddEmpFedStatus", "State Withholding:", "txtEmpStateWith")
        Holds(Panel(lsPage, "EmployeeAllowance"), "Bank Routing Number:", "txtEmpBankRoute")
        Holds(Panel(lsPage, "EmployeePerformance"), "Date Range:", "cmbDateShortCuts", "Utilization %:", "lblUtilPercent")
        lsPage = Post("Vendor/Vendor.aspx", Open("Vendor/Vendor.aspx"), "lnkNew")
        Holds(Panel(lsPage, "VendorGeneral"), "Vendor ID:", "txtEmpID", "City:", "txtEmpCity")
        Holds(Panel(lsPage, "VendorRate"), "Overtime Bill Rate:", "txtEmpBROT", "Terms:", "ddVendorTerm")
        Holds(Panel(lsPage, "VendorDetail"), "Reminder Message:", "txtEmpRemindMess")
        Holds(Panel(lsPage, "VendorAccount"), "Grand Total:", "TextBox1", "Total Spent:", "lblTotalSpent")
    End Sub

    ''' <summary>Activity codes: the delete question's panel renders only after a row's Delete, and
    ''' its Cancel closes it.</summary>
    <Fact>
    Public Sub ActivityDeleteQuestionShowsOnlyWhenAsked()
        LoginSite.Execute("DELETE FROM Activity WHERE ActivityID = 'H37T:'")
        Dim lsPage As String = Post("Activity/ActivityCodes.aspx", Open("Activity/ActivityCodes.aspx"), "lnkAddNew")
        Holds(Panel(lsPage, "pnlEditPanel"), "Code:", "txtactcode", "Bill Rate:", "txtactbillrate", "Other 1:", "TxtOther1")
        Post("Activity/ActivityCodes.aspx", lsPage, "lnkSave", "txtactcode=H37T", "txtactdesc=Markup")
        lsPage = Post("Activity/ActivityCodes.aspx", Open("Activity/ActivityCodes.aspx"), "-", "ddRows=100")
        Assert.DoesNotContain("id=""PanelAlert""", lsPage)
        Dim lsDelete As String = Nothing
        For Each lmRow As Match In Regex.Matches(lsPage, "<tr.*?</tr>", RegexOptions.Singleline)
            If lmRow.Value.Contains(">H37T:<") Then lsDelete = Regex.Match(lmRow.Value, "__doPostBack\(&#39;([^&]*\$imgDeleteButton)&#39;").Groups(1).Value
        Next
        lsPage = Post("Activity/ActivityCodes.aspx", lsPage, lsDelete)
        Assert.Contains("Are you sure you want to delete the selected record?", Panel(lsPage, "PanelAlert"))
        lsPage = Post("Activity/ActivityCodes.aspx", lsPage, "cmdPnlCancel")
        Assert.DoesNotContain("id=""PanelAlert""", lsPage)
    End Sub

End Class
