' The Security page's Load, written from what its pieces leave to it: fp_GetSecurity,
' AddControlAttributes and ApplyToolTips are called nowhere else, FromEmployeeSecurityLink is read
' but set nowhere (the employee form opens the page with FromEmployee=True&EmployeeID=...), and
' ddShowList_SelectedIndexChanged loads the module grid for the name it puts in txtEmployee. The
' module and access tables are page fields made empty with each request, so their columns are
' given here, in the order and names their fillers use (MODID, MODNAME, Rights as in the saves;
' the access table's caption between), the module lists GS_SEC_MODULE_IDS/NAMES that no code
' fills are made (fp_SetModuleLists), and the sort order the module grid reads starts ascending.
Imports System.Data.OleDb

Partial Class Security
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        f_DtModule.Columns.Add("MODID", GetType(String))
        f_DtModule.Columns.Add("MODNAME", GetType(String))
        f_DtModule.Columns.Add("Rights", GetType(Boolean))
        f_DtAccessName.Columns.Add("MODID", GetType(String))
        f_DtAccessName.Columns.Add("MODNAME", GetType(String))
        f_DtAccessName.Columns.Add("CAPTION", GetType(String))
        f_DtAccessName.Columns.Add("Rights", GetType(Boolean))
        If Session("fs_SecSortOrder") Is Nothing Then Session("fs_SecSortOrder") = "ASC"
        fp_SetModuleLists()

        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        fp_GetSecurity(Session("gs_UserID"))
        If Page.IsPostBack Then fp_ReadShownSettings(False)
        ' The users' module-0 rows (password first) that the password change reads as table "Security",
        ' through the adapter that Page_Init makes.
        f_daSecurity.SelectCommand = New OleDbCommand("SELECT * FROM SecurityTable WHERE ModuleID=0;", CType(Session("cnGlobal"), OleDbConnection))
        f_daSecurity.Fill(f_dsSecurity, "Security")

        If Not Page.IsPostBack Then
            AddControlAttributes()
            ApplyToolTips()
            Dim lsEmployeeID As String = Request.QueryString("EmployeeID") & ""
            ddShowList_SelectedIndexChanged(Nothing, Nothing)
            ' The employee form's link opens the employee's security, as a user does: the list shows
            ' employees, then the employee is typed. The flag is set after the list's loads, whose
            ' access grid clears it.
            If Request.QueryString("FromEmployee") & "" <> "" AndAlso lsEmployeeID <> "" Then
                ddShowList.SelectedValue = "Employee"
                ddShowList_SelectedIndexChanged(Nothing, Nothing)
            End If
            Session("FromEmployeeSecurityLink") = (Request.QueryString("FromEmployee") & "" <> "" AndAlso lsEmployeeID <> "")
            If Session("FromEmployeeSecurityLink") = True Then
                txtEmployee.Text = lsEmployeeID
                txtEmployee_TextChanged(Nothing, Nothing)
            End If
        End If
    End Sub

    ' The modules that the left grid lists: those of SecurityModuleID after Main, in its order (so
    ' Security is module 28, as fp_GetSecurity reads it), under the names that fp_CreateAccessSettings
    ' gives their access captions, in the same order; both ";"-separated as fp_CreateleftGrid splits
    ' them.
    Private Sub fp_SetModuleLists()
        Dim lsNames() As String = {
            Session("Activity_CustomLabel"),
            "Billing Schedule",
            "Archive",
            "Billing",
            Session("Budget_CustomLabel"),
            Session("Client_CustomLabel"),
            Session("CompanyCustomLabel"),
            Session("TECustomLabel"),
            Session("gs_Employee_CusLabels_0"),
            Session("ELCustomLabel"),
            "Service Fee Schedule",
            "Expense Fee Schedule",
            "Invoice Review",
            "Payment",
            "User Preferences",
            Session("gs_Project_CusLabels_0"),
            "Standard Reports",
            "Custom Reports",
            "Report Center",
            "Global Settings",
            Session("EC_CustomLabel"),
            "Utilities Menu",
            "Timer",
            "Import",
            "Export",
            "Reminder",
            "Find",
            "Security",
            Session("VNDRCustonLabel"),
            "Custom Labels",
            Session("gs_Project_CusLabels_0") & "/" & Session("gs_Employee_CusLabels_0") & " Control",
            "Integration",
            Session("Estimate_CustomLabel"),
            "Document Management",
            "Log Viewer",
            "Currency Manager",
            "Message",
            "Terms",
            "Retainer History",
            "Auto Complete",
            "Credit Memo",
            Session("gs_Project_CusLabels_0") & " Notes",
            "Navigators",
            Session("PurchaseOrder_CustomLabel"),
            "Chart of Accounts",
            Session("VNDRCustonLabel") & " Bill",
            "Dashboard",
            Session("gs_Project_CusLabels_0") & " Notes Category",
            "Personal Time Off",
            "Reviewer",
            "Attachments",
            "Assign",
            "Memorized Invoices",
            "Allocate Hours and Units",
            "To-Do-List",
            "Workflow",
            "Deposits",
            "Pay " & Session("VNDRCustonLabel") & " Bills",
            "Write Checks",
            "Transfer Funds",
            "General Journal",
            "Accounts Payable",
            "Accounts Receivable",
            "Account Journal",
            "Bank Account Journal",
            "Credit Card",
            "Credit Card Payment",
            "Enter Credit",
            "Print Checks",
            "Reconcile",
            Session("gs_Project_CusLabels_0") & " Center",
            "Collections",
            "Overtime Calculator",
            "Class"}
        Dim lsIDs(lsNames.Length - 1) As String
        For i As Integer = 0 To lsNames.Length - 1
            lsIDs(i) = CStr(i + 1)
            lsNames(i) = (lsNames(i) & "").Trim
        Next
        GS_SEC_MODULE_IDS = String.Join(";", lsIDs)
        GS_SEC_MODULE_NAMES = String.Join(";", lsNames)
    End Sub

End Class
