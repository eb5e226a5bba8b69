Imports System.Data.OleDb
Imports System.Web.UI.WebControls

' Members that EL1's pieces leave to the page's Load and that none of its pieces holds, written
' from their callers and from its twins, the time card (TC1_AJAX) and the simple expense log
' (TimeExpense_SimpleEL), whose Loads open the same way.
Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler

    ' Each request builds the engine that fills the lookup tables (the ID boxes' TextChanged, the
    ' view-by change, the sort); the first request reads the user's rights and settings and the
    ' last view the user left, then lists the expenses; postbacks leave that to the handlers.
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_EL") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        obj_GetDataTable.ProjectManagerSecurity = CType(Session("gi_ELAllow_RUD_ProjMgrOnly"), Boolean)
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            obj_GetDataTable.ProjectManagerSecurity = CType(Session("gi_ELAllow_RUD_ProjMgrOnly"), Boolean)
            fp_GetOtherSettings()
            fp_GetCustomLabelAndTypes_CustomFields()
            gp_FillTimeExpenseMoreFiltersOptions(ddApplyFilters, "EL")
            fp_FillCurrencyDD()
            fp_GetLastUserInfo()
            ' An invoice's expense details (InvoiceDetails' link) list the invoice's project.
            Session("CalledFromInvoiceDetails") = Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowExpenseEntryDetails") <> ""
            If Session("CalledFromInvoiceDetails") = True Then cmbViewBy.SelectedIndex = es_TimeExpVendor.PROJECT
            ' The view the printed expense logs title and list by, as the view-by change sets it.
            If cmbViewBy.SelectedIndex = es_TimeExpVendor.PROJECT Then
                Session("ViewBy") = Session("gs_Project_CusLabels_0")
            Else
                Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            End If
            fp_PopulateClassification()
            fp_ControlAttributes()
            Session("ReturnURL") = "TimeExpense/EL1.aspx"
            Session("SessionEditKey") = Guid.NewGuid.ToString()
            ViewState.Add("SessionEditKey", Session("SessionEditKey"))
            fp_HideEditPanel(True)
            fp_SetSecurity()
            fp_Refresh(0)
        End If
    End Sub

    ' Fills the currency list with the company's currencies, each as "CurrencyID|Multiplier|Symbol"
    ' (the form the entry's details and its save read), after an empty first item for no currency.
    Private Sub fp_FillCurrencyDD()
        Dim ldt_tmp As DataTable
        ldt_tmp = mdlGDataAccess.gf_GetDataTable2(Session("cnGlobal"), "SELECT CurrencyID, CurrentMultiplier, CurrencySymbol, Country FROM CurrencyMultiplier ORDER BY Country;", True)
        ddELCurrency.Items.Clear()
        ddELCurrency.Items.Add(New ListItem("", ""))
        If ldt_tmp Is Nothing Then Exit Sub
        For Each ldr As DataRow In ldt_tmp.Rows
            ddELCurrency.Items.Add(New ListItem(ldr("Country") & " [ " & ldr("CurrencySymbol") & " ]", ldr("CurrencyID").ToString & "|" & ldr("CurrentMultiplier") & "|" & ldr("CurrencySymbol")))
        Next
    End Sub

End Class
