Imports System.Data.OleDb
Imports BQAccounting

Partial Class Vendor_VendorEdit
    Inherits BasePage

#Region "VARIABLES"



#End Region

#Region "CONTROLS"
#End Region

#Region "DATE SELECTIONS EVENTS"
    Protected Sub cmbDateShortCuts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDateShortCuts.SelectedIndexChanged
        ' Any failure, such as a missing selected item, skips that statement and carries on, so
        ' the panel may still switch while the dates stay as they were.
        On Error Resume Next

        ' A custom range keeps whatever dates the user typed.
        If cmbDateShortCuts.Text.ToUpper = "CUSTOM" Then Exit Sub
        mdlGProc.gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)
        ' The flag is raised only while both boxes are written and is lowered right after.
        fSkipDDChange = True
        txtStartDate.Text = fs_StartDate
        txtEndDate.Text = fs_EndDate
        fSkipDDChange = False
        PanelToShow.Text = eRefreshPanelNames.tmAcctDet
    End Sub
#End Region

#Region "REFRESH"
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_refresh()

    End Sub

    Private Sub fp_refresh()
        fp_RefreshVendorTotals()

        Dim lc_Filter As String = ""
        ' A custom filter is stored as "Custom|start|end"; any other filter is just the shortcut's
        ' text.
        If cmbDateShortCuts.SelectedItem.Text = "Custom" Then
            lc_Filter = cmbDateShortCuts.SelectedItem.Text & "|" & txtStartDate.Text & "|" & txtEndDate.Text
        Else
            lc_Filter = cmbDateShortCuts.SelectedItem.Text
        End If

        ' The filter is saved per user and copied into Session, so the current session can read it
        ' without loading settings again.
        mdlGProc.gf_WriteSettings(Session("cnGlobal"), "LAST_FILTER_VEN_ACCT", lc_Filter, True, Session("gs_UserID").ToString)
        Session("LAST_FILTER_VEN_ACCT") = lc_Filter

    End Sub

#End Region

#Region "LINK CONTROL"
    Protected Sub lnkViewTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub

    Private Sub fp_RedirecttoToDo()
        If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ToDoTasks, 0) = True Then
            ' Both IDs are URL-encoded, and the entry type is added to the query string.
            Response.Redirect("../ToDo/Tasks.aspx?" & "VendorID=" & Server.UrlEncode(Session("txtEmpID")) & "&" & _
                                                          "pParticularLinkedRecordID=" & Server.UrlEncode(txtEmpID.Text) & "&" & _
                                                           "EntryType=" & eEntryType.VendorNewEdit)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Page.Title)
        End If

    End Sub

    Protected Sub lnkTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTasks.Click
        ' This checks the module security level option, not option 0 as fp_RedirecttoToDo does.
        If mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ToDoTasks, eSecurityOptionType.ModuleSecurityLevel) = False Then
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Page.Title)
            Exit Sub
        End If

    End Sub

#End Region


    Private Sub fp_FillCurrencyDD()
        Dim ldt_tmp As DataTable
        Dim lc_sqlstr As String = ""

        ' SQL Server joins strings with +, while the other provider uses &. The doubled quotes
        ' become literal quotes, which builds names such as "Country [ symbol ]".
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lc_sqlstr = "SELECT CurrencyID,Country + ' [ ' + CurrencySymbol  + ' ] ' AS Name from CurrencyMultiplier ORDER BY Country;"
        Else
            lc_sqlstr = "SELECT CurrencyID,Country & "" [ ""  & CurrencySymbol & "" ] ""  AS Name from CurrencyMultiplier ORDER BY Country;"
        End If

        ldt_tmp = mdlGDataAccess.gf_GetDataTable2(Session("cnGlobal"), lc_sqlstr, True)


        ddVendorCurrency.DataTextField = "Name"
        ddVendorCurrency.DataValueField = "CurrencyID"
        ddVendorCurrency.DataSource = ldt_tmp
        ddVendorCurrency.DataBind()

        ' A blank first item whose value is the empty Guid stands for no currency.
        ddVendorCurrency.Items.Insert(0, New ListItem("", Guid.Empty.ToString))
        Dim lItem As ListItem

        If ddVendorCurrency IsNot Nothing Then
            For Each lItem In ddVendorCurrency.Items
                ' The Title attribute shows each item's text as a tooltip.
                lItem.Attributes.Add("Title", lItem.Text)
            Next
        End If

    End Sub

    Private Sub fp_FillEmpSecurity()
        Dim ldt_tmp As DataTable
        Dim lc_sqlstr As String = ""

        ' DISTINCT lists each template name once, even when it has many rows.
        lc_sqlstr = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate;"
        ldt_tmp = mdlGDataAccess.gf_GetDataTable2(Session("cnGlobal"), lc_sqlstr, True)

        ddEmpSecurity.DataTextField = "SettingName"
        ddEmpSecurity.DataValueField = "SettingName"
        ddEmpSecurity.DataSource = Nothing
        ddEmpSecurity.DataSource = ldt_tmp
        ddEmpSecurity.DataBind()
    End Sub

    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' The checkbox state is stored per user as the text "True" or "False".
        mdlGProc.gf_WriteSettings(Session("cnGlobal"), "FILTER_SWITCH_VEN", chkFilters.Checked.ToString, True, Session("gs_UserID").ToString)
    End Sub
End Class
