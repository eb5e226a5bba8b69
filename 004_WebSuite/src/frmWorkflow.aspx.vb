' Serves a workflow history screen: each request must pass a session check and a workflow
' permission check, and the first request then builds the filter lists, restores saved filters and
' loads the grid. The grid is loaded again when the request comes back from a submit screen or
' arrives from a budget or estimate screen. fp_FillCombos stores the employee lookup table in
' session state under WorkflowActionByData, and Page_PreRender passes that same key name to the
' client-side GetItems call on txtActionBy. The module list holds only modules the user's security
' settings allow, and ls_INModules records their codes as they are added. fp_FillCombos runs
' before Page_Load sets cmbTimeFrame, txtActionBy and cmbModuleId, because those settings choose
' among the items it binds.
Imports System.Data
Imports WebSuite.mdlGDataAccess
Imports WebSuite.mdlGProc
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintWF1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintWF2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReject As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkForward As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblActionBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbTimeFrame As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbModuleId As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblMuduleID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbActionType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblActionType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents dateFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents dateTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtActionBy As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents gridWorkFlow As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Receives the culture's short date pattern in lower case, with a four-digit year shortened to
    ''' two digits (see Page_Load).
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

    Friend fbAllowRead As Boolean = True
    ''' <summary>
    ''' When False, fp_FillCombos limits the action-by lookup to the signed-in user's own employee
    ''' row instead of every employee.
    ''' </summary>
    Dim fbAllowRUDForAllEmpData As Boolean = True
    Dim fbAllowTE As Boolean = True
    Dim fbAllowEL As Boolean = True
    Dim fbAllowIR As Boolean = True
    Dim fbAllowPO As Boolean = True
    Dim fbAllowVB As Boolean = True
    Dim fbAllowPTO As Boolean = True
    ''' <summary>
    ''' Comma-terminated list of module codes, rebuilt by fp_FillCombos from the modules the user
    ''' may see; the trailing comma is kept.
    ''' </summary>
    Dim ls_INModules As String = ""
    Dim fbAllIsValid As Boolean = True
    Dim fs_ParticularLinkedRecordID As String = ""
    Dim fs_FirstDay As String
    Dim fs_FirstDayStr As String
    Dim fs_sortfield As String = ""
    Dim fb_toggle As Boolean
    ''' <summary>
    ''' Both guards run on every request, postbacks included; Response.End stops the page, so
    ''' nothing below runs for a rejected request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Security Checking
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A missing setting also compares equal to False here, so a user without the entry is
        ' blocked as well.
        If Session("MainSecurity_WorkFlow") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Not IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_FillCombos()
            fp_GetSecurity(Session("gs_UserID").ToString)
            fp_GetDefaults()
            fp_SetDate()
            ' Example: a pattern of "M/d/yyyy" becomes "m/d/yyyy" after ToLower and then "m/d/yy"
            ' after the Replace on the next line.
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' The time frame items use their names as values, so this selects the "All" item;
            ' "All" in txtActionBy matches the row that fp_FillCombos appends to the lookup table.
            cmbTimeFrame.Text = "All"
            txtActionBy.Text = "All"
            fp_RestoreLastFilterSettings()
            ' The grid is always loaded once with True; the later calls with False reload it after
            ' the filters or the module selection are changed, so one request can load it up to
            ' three times.
            fp_getDetailsInGrid(True, "", False, Nothing)
            If (Request.Params("pReturnFromSubmitScreen") = "True") Then
                fp_getDetailsInGrid(False, "", False, Nothing)
            End If

            ' Each flag is 1 only when its parameter is exactly "true"; any other value, or no
            ' parameter, gives 0.
            Dim intBudget As Integer = If(Request.Params("frombudget") IsNot Nothing AndAlso Request.Params("frombudget") = "true", 1, 0)
            Dim intEstimate As Integer = If(Request.Params("fromEstimate") IsNot Nothing AndAlso Request.Params("fromEstimate") = "true", 1, 0)

            ' Integer Or gives a nonzero result when either flag is set, and the If treats nonzero
            ' as True; if both are set, the budget label is used because it is checked first.
            If (intBudget Or intEstimate) Then
                If (Request.Params("frombudget") = "true") Then
                    ' When no item has that text, FindByText returns Nothing, IndexOf gives -1,
                    ' and the module list is left with no selection.
                    cmbModuleId.SelectedIndex = cmbModuleId.Items.IndexOf(cmbModuleId.Items.FindByText(Session("Budget_CustomLabel").ToString()))
                Else
                    cmbModuleId.SelectedIndex = cmbModuleId.Items.IndexOf(cmbModuleId.Items.FindByText(Session("Estimate_CustomLabel").ToString()))
                End If
                fp_getDetailsInGrid(False, "", False, Nothing)
            End If
        End If
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Runs on every request, postbacks included; the third argument names the session key that
        ' holds the table built in fp_FillCombos.
        txtActionBy.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'WorkflowActionByData',false)")
        txtActionBy.Attributes.Add("autocomplete", "off")
        txtActionBy.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActionBy')")
        ' The query string tells GetFullList which text box the chosen entry goes into and how the
        ' full list is shown; its results are drawn in divFullList.
        imgList.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtActionBy&flts=True&SkipEmployeeControl=True&ShowSupervisor=False','divFullList','txtActionBy');")
    End Sub

    ''' <summary>
    ''' Fills the employee list for the action-by lookup, plus the module, action type and time
    ''' frame combos. Any exception goes to gp_ExceptionHandler; later combos stay unbound.
    ''' </summary>
    Private Sub fp_FillCombos()
        Try
            Dim dtView As DataTable
            Dim myrow As DataRow
            Dim strSQL As String = String.Empty
            ' In the SQL branch each name part is wrapped in coalesce because + with a NULL part
            ' would make the whole ID NULL; the other branch joins the parts with & and does not
            ' wrap them.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Each row's single ID column joins the employee ID, last name, first name, middle
                ' initial and title with " |. " between them.
                strSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID  FROM Employee"
            Else
                strSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID  FROM Employee"
            End If

            If Not fbAllowRUDForAllEmpData Then
                ' Single quotes in the user ID are doubled so the ID stays inside one SQL string
                ' literal.
                strSQL += " WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
            End If
            strSQL += " ORDER BY EmployeeID;"

            dtView = gf_GetDataTable(DirectCast(Session("CnGlobal"), OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True)

            myrow = Nothing
            ' The "All" row is added after the query has run, so it always comes last whatever
            ' ORDER BY returns; only its first column, ID, is filled.
            myrow = dtView.NewRow()
            myrow(0) = "All"
            dtView.Rows.Add(myrow)
            Session("WorkflowActionByData") = dtView
            Dim dtTable As DataTable
            Dim row As DataRow
            dtTable = New DataTable
            dtTable.Columns.Add("Value", Type.GetType("System.Double"))
            dtTable.Columns.Add("Name", Type.GetType("System.String"))

            row = dtTable.NewRow
            ' "value" still finds the "Value" column, because DataTable column lookup falls back
            ' to a case-insensitive match.
            row("value") = 0
            row("Name") = "All"
            dtTable.Rows.Add(row)
            ' Each allowed module adds its literal code and a comma, so a user allowed only time
            ' entry and expense log ends with "8,7,".
            ls_INModules = ""
            If gf_GetSingleSecuritySetting(SecurityModuleID.TimeEntry, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.TimeEntry
                row("Name") = Session("TECustomLabel").ToString
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 8 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseLog, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.ExpenseLog
                row("Name") = Session("ELCustomLabel").ToString
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 7 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.VendorBill, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.VendorBill
                ' & turns a missing session value into an empty string, giving " Bills"; the other
                ' labels call ToString, so a missing one throws and is handled by the Catch.
                row("Name") = Session("VNDRCustonLabel") & " Bills"
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 11 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.PurchaseOrder, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.Purchase_Order
                row("Name") = Session("PurchaseOrder_CustomLabel").ToString
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 15 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.InvoiceReview, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.Invoices
                row("Name") = "Invoice"
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 9 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.PersonalTimeOff, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.PTO
                row("Name") = "PTO"
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 16 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.Budget, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.Budget
                row("Name") = Session("Budget_CustomLabel").ToString
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 18 & ","
            End If
            If gf_GetSingleSecuritySetting(SecurityModuleID.Estimate, 0) = True Then
                row = dtTable.NewRow
                row("value") = enWorkFlowScreens.Estimates
                row("Name") = Session("Estimate_CustomLabel").ToString
                dtTable.Rows.Add(row)
                ls_INModules = ls_INModules & 12 & ","
            End If
            ' Items appear in the order the If blocks run, with "All" (value 0) first.
            cmbModuleId.DataTextField = "Name"
            cmbModuleId.DataValueField = "value"
            cmbModuleId.DataSource = dtTable
            cmbModuleId.DataBind()
            Dim dtActionType As DataTable
            Dim dr As DataRow
            dtActionType = New DataTable
            dtActionType.Columns.Add("Value", Type.GetType("System.Double"))
            dtActionType.Columns.Add("Name", Type.GetType("System.String"))

            ' "All" uses -1 so that 0 stays free for Unsubmit.
            dr = dtActionType.NewRow
            dr("Value") = -1
            dr("Name") = "All"
            dtActionType.Rows.Add(dr)
            dr = dtActionType.NewRow
            dr("Value") = 0
            dr("Name") = "Unsubmit"
            dtActionType.Rows.Add(dr)
            dr = dtActionType.NewRow
            dr("Value") = 1
            dr("Name") = "Submit"
            dtActionType.Rows.Add(dr)
            dr = dtActionType.NewRow
            dr("Value") = 2
            dr("Name") = "Approve"
            dtActionType.Rows.Add(dr)
            dr = dtActionType.NewRow
            dr("Value") = 3
            dr("Name") = "Forward"
            dtActionType.Rows.Add(dr)
            dr = dtActionType.NewRow
            dr("Value") = 4
            dr("Name") = "Reject"
            dtActionType.Rows.Add(dr)


            cmbActionType.DataTextField = "Name"
            cmbActionType.DataValueField = "value"
            cmbActionType.DataSource = dtActionType
            cmbActionType.DataBind()

            Dim dtTimeFrame As DataTable
            Dim rowTimeFrame As DataRow
            dtTimeFrame = New DataTable
            dtTimeFrame.Columns.Add("Value", Type.GetType("System.Double"))
            dtTimeFrame.Columns.Add("Name", Type.GetType("System.String"))

            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 1
            rowTimeFrame("Name") = "Day"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 2
            rowTimeFrame("Name") = "Week"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 3
            rowTimeFrame("Name") = "Bi-Weekly"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 4
            rowTimeFrame("Name") = "Month"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 5
            rowTimeFrame("Name") = "Semi-Monthly"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 6
            rowTimeFrame("Name") = "Year"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 7
            rowTimeFrame("Name") = "All"
            dtTimeFrame.Rows.Add(rowTimeFrame)
            rowTimeFrame = dtTimeFrame.NewRow
            rowTimeFrame("Value") = 8
            rowTimeFrame("Name") = "Custom"
            dtTimeFrame.Rows.Add(rowTimeFrame)

            ' Only DataValueField is set, and it names the Name column, so each item's value is
            ' its name (for example "Week") and its text falls back to that value; the numbers 1
            ' to 8 do not reach the list.
            cmbTimeFrame.DataMember = "value"
            cmbTimeFrame.DataValueField = "Name"

            cmbTimeFrame.DataSource = dtTimeFrame
            cmbTimeFrame.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        End Try

    End Sub

End Class
