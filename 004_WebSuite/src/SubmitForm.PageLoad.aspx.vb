' On the first request only, this load handler sets up the submit dialog. It shows an optional
' disclaimer taken from global settings, and it works out which screen called the page from
' session flags or query-string values. For that caller it enables approve and reject according to
' the matching permission and fills cmbEmp through ff_Build_ddTables with that caller's project
' and employee IDs. It then picks the default submit target, either from a pending session value
' or from the employee's SubmitTo column, and fills the submit-type list.
' Session("UseCustomSubmitalValidation") is reset at the start and may be set by the
' simple-timesheet branch; later steps read it.
#Region "Imports"
Imports System
Imports System.Web
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Web.UI.WebControls
Imports WebSuite.mdlUIUtilities
Imports WebSuite.mdlMiscFunctions
Imports BQTimeLock2015Netx64
Imports WebSuite.DatePicker
#End Region

Partial Class SubmitForm
    Inherits System.Web.UI.Page

#Region "Events"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Setup runs only on the first load, and postbacks skip the whole body.
        If Page.IsPostBack = False Then

            pnlDisclaimer.Visible = False
            ' The flag is reset on every first load so that a value from an earlier visit does not
            ' carry over. It becomes True only when non-blank disclaimer text is actually shown.
            Session("ShowDisclaimer") = False
            txtDisclaimer.Text = ""
            pnlMemo.Style.Add("top", "250px")
            pnlMain.Style.Add("height", "350px")
            ' Only these callers are checked for a disclaimer. Or does not short-circuit, so every
            ' one of these session entries is read.
            If Session("AJAX") = True Or Session("SIMPLETE") = True Or Session("SIMPLEEL") = True Or Session("FROM_TCSV2") = True Or Session("FROM_EL1") = True Or Session("FROM_TCSV1") = True Or Session("FROM_EL3") = True Or Session("TEReviewer") = True Then
                Dim pDisclaimer As Boolean, pText As String
                ' The setting defaults to "0" and is converted implicitly to Boolean.
                pDisclaimer = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SECURITY_CHKSHOWDISCLAIMER", "0", False, "")
                If pDisclaimer = True Then
                    pText = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SECURITY_TXTDISCLAIMER", "", False, "")
                    ' If the setting is on but the text is blank, the panel stays hidden and the
                    ' compact layout is kept.
                    If Trim(pText) <> "" Then
                        txtDisclaimer.Text = pText
                        pnlDisclaimer.Visible = True
                        ' The memo panel moves down from 250px to 349px and the main panel grows
                        ' from 350px to 450px, making room for the disclaimer.
                        pnlMemo.Style.Add("top", "349px")
                        pnlMain.Style.Add("height", "450px")
                        Session("ShowDisclaimer") = True
                    End If

                End If


            End If

            ' Only the simple-timesheet branch below can set this back to True.
            Session("UseCustomSubmitalValidation") = False
            ' cmbEmp stays disabled unless the default target resolves to case 0 or empty further
            ' down.
            cmbEmp.Enabled = False

#Region "Time"

            ' The first matching caller wins. For example, FROM_TCSV1=True, FROM_EL1=False and
            ' FROM_TCWV1=False lands here even if AJAX is also True.
            If (Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True) Or (Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False) Then
                If Session("giAllowToApproveTEs") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If

                _ReqPage = enumEmployeeListPage.TimesheetListEntry

                cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                If Session("giELAllowPost") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If

                ' The expense-list caller is the one branch that sets ExpenseListEntry.
                _ReqPage = enumEmployeeListPage.ExpenseListEntry

                ' This branch uses the expense-list project and employee IDs instead of the TCSV
                ' ones.
                cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("EL_CurrentProjectID"), Session("EL_CurrentEmployeeID"), True)

            ElseIf Session("AJAX") = True Or Session("SIMPLETE") = True Then
                ' A missing key keeps the standard layout. A present key goes through CBool, so
                ' its value must be a valid Boolean string.
                If Session("SIMPLETE") = True AndAlso Not ConfigurationManager.AppSettings("UseCustomSubmitalValidation") Is Nothing Then
                    If CBool(ConfigurationManager.AppSettings("UseCustomSubmitalValidation")) Then
                        Session("UseCustomSubmitalValidation") = True
                        divSubmitTo.Style.Add("display", "none")
                        divCustom.Style.Add("display", "block")
                        Dim dtLists As New Data.DataTable
                        ' The query lists the descriptions of the custom list named StateList, and
                        ' the same column serves as both value and text.
                        Dim strSQLString As String = "SELECT CustomddListDetail.Description as CustomListID "
                        strSQLString += " FROM CustomddList INNER JOIN CustomddListDetail ON CustomddList.ListID = CustomddListDetail.ListID "
                        strSQLString += " WHERE CustomddList.ListName='StateList' ORDER BY CustomddListDetail.Description;"
                        dtLists = mdlGDataAccess.gf_GetDataTable(Session("cnGlobal"), strSQLString, 0, 10, 0, True)
                        If Not dtLists Is Nothing Then
                            If dtLists.Rows.Count > 0 Then
                                cmbCustomValidationDropDown.DataSource = dtLists
                                cmbCustomValidationDropDown.DataValueField = "CustomListID"
                                cmbCustomValidationDropDown.DataTextField = "CustomListID"
                                cmbCustomValidationDropDown.DataBind()
                                ' The "-----" placeholder is appended after the last state and
                                ' selected, so no real state is chosen at first. When the query
                                ' returns no rows, no placeholder is added.
                                cmbCustomValidationDropDown.Items.Insert(cmbCustomValidationDropDown.Items.Count, "-----")
                                cmbCustomValidationDropDown.SelectedValue = "-----"
                            End If
                        End If

                        rbProjManager.Checked = True
                    Else
                        divSubmitTo.Style.Add("display", "block")
                        divCustom.Style.Add("display", "none")
                    End If
                Else
                    divSubmitTo.Style.Add("display", "block")
                    divCustom.Style.Add("display", "none")
                End If

                If Session("giAllowToApproveTEs") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If

                _ReqPage = enumEmployeeListPage.TimesheetListEntry

                cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

            ElseIf Session("AJAX") = True Or Session("SIMPLEEL") = True Then
                If Session("giELAllowPost") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If

                _ReqPage = enumEmployeeListPage.TimesheetListEntry

                ' This branch uses the ELST project and employee IDs.
                cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("ELST_CurrentProjectID"), Session("ELST_CurrentEmployeeID"), True)

            ElseIf Request.QueryString("PSubmit") <> Nothing Then
                ' The value is trimmed and upper-cased before comparison, so " frmReveiwer"
                ' matches; the spelling is compared exactly as written.
                If Request.QueryString("PSubmit").Trim().ToUpper = "FRMREVEIWER" Then
                    ' And is used here, so approve and reject are disabled only when both the
                    ' timesheet and the expense permissions are off.
                    If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then
                        rbApprove.Enabled = False
                        rbReject.Enabled = False
                    Else
                        rbApprove.Enabled = True
                        rbReject.Enabled = True
                    End If

                    _ReqPage = enumEmployeeListPage.TimesheetListEntry

                    cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                ElseIf Request.QueryString("PSubmit").Trim().ToUpper = "FRMVENDORBILL" Then
                    ' The vendor-bill caller always gets approve and reject, with no permission
                    ' check.
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                    _ReqPage = enumEmployeeListPage.TimesheetListEntry
                    cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                End If

            ElseIf Request.QueryString("pCalledFrmPO") <> Nothing Then
                If Request.QueryString("pCalledFrmPO").Trim().ToUpper = "PO" Then

                    ' The purchase-order branch sets only rbApprove; rbReject is left as it is.
                    If Session("giPurchaseOrder_AllowApprove") = False Then
                        rbApprove.Enabled = False
                    Else
                        rbApprove.Enabled = True
                    End If

                    _ReqPage = enumEmployeeListPage.TimesheetListEntry

                    cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

                End If
            ElseIf Request.QueryString("pCalledFrmVB") <> Nothing Then
                If Request.QueryString("pCalledFrmVB").Trim().ToUpper = "VB" Then

                    If Session("giVB_AllowApprove") = False Then
                        rbApprove.Enabled = False
                    Else
                        rbApprove.Enabled = True
                    End If

                    _ReqPage = enumEmployeeListPage.TimesheetListEntry

                    cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

                End If

            ElseIf Request.QueryString("pIR") <> Nothing Then
                ' Unlike the other query-string checks, this comparison is case-sensitive because
                ' there is no ToUpper.
                If Request.QueryString("pIR").Trim = "InvoiceReview" Then
                    If Session("AllowApprove_IR") = False Then
                        rbApprove.Enabled = False
                    Else
                        rbApprove.Enabled = True
                    End If

                    _ReqPage = enumEmployeeListPage.TimesheetListEntry

                    cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

                End If
            ElseIf Session("FROM_Workflow") = True Then
                ' The panel setup for workflow callers is delegated to
                ' fp_handleSumbitPanelWorkFlow.
                fp_handleSumbitPanelWorkFlow()
                _ReqPage = enumEmployeeListPage.TimesheetListEntry

                cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

            End If

#End Region
            ' The ID column supplies both value and text. SUPERVISOR is then appended after all
            ' bound rows as an extra choice.
            cmbEmp.DataValueField = "ID"
            cmbEmp.DataTextField = "ID"
            cmbEmp.DataBind()
            cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")


            Dim pWho As String
            If Session("UseCustomSubmitalValidation") = True Then

                rbProjManager.Checked = True

            Else
                ' A pending SubmitTowhome is used once and cleared, so it affects only this load.
                ' The SUPERVISOR user always takes this path, even when the pending value is
                ' empty.
                If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
                    pWho = Session("SubmitTowhome")
                    Session("SubmitTowhome") = ""
                Else
                    ' Single quotes in the user ID are doubled before it is placed in the SQL
                    ' text, so AB'C becomes AB''C.
                    pWho = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'", Session("cnGlobal"))

                End If

                ' 0 or empty selects the named-employee option and is the only case that enables
                ' cmbEmp. 1 selects client manager, 2 project manager and 3 employee manager. Any
                ' other value checks no button here.
                Select Case pWho

                    Case 0, ""
                        rbSubmitTo.Checked = True
                        cmbEmp.Enabled = True
                    Case 1
                        rbClientmanager.Checked = True
                    Case 2
                        rbProjManager.Checked = True
                    Case 3
                        rbEmpManager.Checked = True

                End Select

            End If


            ' The handler is called directly with Nothing for sender and arguments to apply its
            ' initial state, so it must accept Nothing for both.
            Call chk_ShowVendors_CheckedChanged(Nothing, Nothing)

            addattributes()

            ' Upper bound 2 gives three entries, indices 0 to 2. The first entry is the default
            ' selection for non-workflow callers.
            Dim strSubmitType(2) As String
            strSubmitType(0) = "Billing and Payroll"
            strSubmitType(1) = "Billing"
            strSubmitType(2) = "Payroll"
            cmbSubmitType.DataSource = Nothing
            cmbSubmitType.DataSource = strSubmitType
            cmbSubmitType.DataBind()


            If Session("FROM_Workflow") = True Then
                ' pWorkFlowType must exactly match one of the three texts above to be selectable.
                cmbSubmitType.SelectedValue = Request.Params("pWorkFlowType")
            Else
                cmbSubmitType.SelectedIndex = 0
            End If

            ' Budget and estimate callers cannot submit to the client or project manager. Approve
            ' then follows security setting 10 of whichever module applies, overriding any earlier
            ' branch.
            If Session("FROM_BUDGET") = True Or Session("FROM_ESTIMATE") = True Then
                rbClientmanager.Enabled = False
                rbProjManager.Enabled = False
                If Session("FROM_BUDGET") = True Then
                    rbApprove.Enabled = mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Budget, 10)
                Else
                    rbApprove.Enabled = mdlGProc.gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Estimate, 10)
                End If
            End If

            ' The session's short date-time pattern is embedded in the client script call, so the
            ' timestamp inserted into txtMemo uses that pattern.
            memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "');")

            ' Custom labels are applied last, after every control has its final state.
            Call fp_setCustomLabels()

        End If
    End Sub

#End Region


End Class
