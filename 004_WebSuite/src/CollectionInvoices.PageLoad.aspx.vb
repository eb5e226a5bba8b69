' Page_Load gates access to the collection invoices page and then sets it up. It ends the response
' with a message when the session is stale, when Mode is empty and the product flavor is not
' Enterprise, or when collection security is off. On the first request it fills the dropdowns,
' grid, combos and date controls, resets the sort state and then restores the last settings. Every
' request then applies the column chooser, security and date box visibility.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BQTimeLock2015Netx64
Imports BQTimeLock2015Netx64.TimeLockDatabase
Imports System.Resources

Partial Public Class CollectionInvoices
	Inherits BasePage

#Region " Web Form Designer Generated Code "

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' A Session("ID") that differs from the current SessionID is treated as an expired
		' session, and Response.End stops the rest of the load.
		If Session("ID") <> Session.SessionID Then
			'Pre-empt the Base Page (which checks and responds using this property).
			Me.MaintainScrollPositionOnPostBack = False
			gp_DisplaySessionTimeOutMessage("")
			Response.Write(gs_SessionExpireMessage)
			Response.End()
        End If

        ' The product flavor check applies only when Mode is empty.
        If Session("Mode") = "" Then
            If (gs_ProdFlavorFullName <> "Enterprise") Then
                'Pre-empt the Base Page (which checks and responds using this property).
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_ProdFlavorPermissionMessage)
                Response.End()
            End If
        End If

		If Session("MainSecurity_Collection") = False Then
			'Pre-empt the Base Page (which checks and responds using this property).
			Me.MaintainScrollPositionOnPostBack = False
			Response.Write(gs_SecurityPermissionMessage)
			Response.End()
		End If

		gp_AddGlobalClientVar(Page)


		If IsPostBack = False Then
			gp_FillNumofGridRowsDropdown(Me.ddRows)
			ldgrd()
			fp_GetIRSecurity(Session("gs_UserID").ToString())
			fp_CreateGridTable()
            fp_FillFromToCombos()
            fp_FillDatedd()
            fp_setListAttributes()
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' The sort defaults are set before fp_GetLastSettings runs, so any settings restored
            ' there replace them.
            Session("Collection_IR_LastSortField") = ""
			Session("Collection_IR_LastSortOrder") = "DESC"
			fp_FillDateTextBox()
			fp_GetLastSettings()
			lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/collection.htm',false)")
		End If
		' This and the following steps run on postbacks as well as on the first load.
		gp_SetColumnChooserSettings(gridIRCC, Session, "CollectionInvoices")
		fp_ImplementSecurity()
		fp_SetDateTextBoxVisibility()
		' For example, the short date pattern "M/d/yyyy" becomes "m/d/yy".
		currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
		currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
	End Sub


End Class
