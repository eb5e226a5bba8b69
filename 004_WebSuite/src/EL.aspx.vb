' Responds to a change in the view-by choice on the expense log page. It clears the three lookup
' boxes, relabels the two lookup fields from custom labels held in session, and refreshes the
' page. It then gives the shared AJAX engine the current employee and project, the user, the
' filter settings and the security settings from session. It asks the engine for five active
' lookup tables and caches them in session. Finally it clears the stored last-callback values and
' reapplies the control attributes.
Imports Microsoft.VisualBasic
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.ScriptManager
Imports System.Data.OleDb
Imports System.Web.Security
Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls.WebControl
Imports System.Web
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.Configuration
Imports WebSuite.BQENUMS
Imports BQLockTime2015
Imports BQ_Updates2015

Partial Public Class EL1
    Inherits BasePage
    Implements ICallbackEventHandler

    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtExpense As System.Web.UI.WebControls.TextBox

    'Create AJAX Engine 
    Private obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables

    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        txtExpense.Text = String.Empty
        ' In view 0 the first box is the employee and the second the project. View 1 swaps this,
        ' and its second box takes an employee or a vendor. View 2 puts the vendor first and the
        ' project second, yet it still stores the employee label as ViewBy.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            txtExpense.Enabled = True
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        End If
        fp_Refresh(0)
        ' In views 0 and 2 the first box feeds CurrentEmployeeID. View 1 reverses the mapping, so
        ' the project is read from the first box.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
        End If
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' When session holds no limit, the engine caps results at 1000 records.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        ' Project control defaults to on. It is looked up only when the box that holds the project
        ' is filled. For example, in view 1 with P100 in the first box, the check runs for P100.
        Session("UseProjectCtrl") = True
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = mdlTimeExpense.gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        ElseIf txtEmpProj2.Text <> "" Then
            Session("UseProjectCtrl") = mdlTimeExpense.gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giEL_ApplyPConEC")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
        obj_GetDataTable.ProjectManagerSecurity = Session("gi_ELAllow_RUD_ProjMgrOnly")
        ' The EmpVen and Projects tables pass the view index, so their contents follow the
        ' selected view. Employees, Vendors and Expenses always pass 999.
        Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.EmpVen, BQWS_Status.Active, BQWS_CallingPage.ExpenseLogPage, "", cmbViewBy.SelectedIndex)
        Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Employees, BQWS_Status.Active, BQWS_CallingPage.ExpenseLogPage, "", 999)
        Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Vendors, BQWS_Status.Active, BQWS_CallingPage.ExpenseLogPage, "", 999)
        Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.ExpenseLogPage, "", cmbViewBy.SelectedIndex)
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Expenses, BQWS_Status.Active, BQWS_CallingPage.ExpenseLogPage, "", 999)
        ' The last-callback values are set to Nothing here, so nothing from before the view change
        ' is left in them.
        Session("LastAjaxSenderID") = Nothing
        Session("LastAjaxEmployeeID") = Nothing
        Session("LastAjaxProjectID") = Nothing
        Session("LastAjaxFilterOn") = Nothing
        Session("LastAjaxExpenseID") = Nothing
        ' Attributes are reapplied last, after the labels, text boxes and cached tables have all
        ' been updated.
        fp_ControlAttributes()
    End Sub

End Class
