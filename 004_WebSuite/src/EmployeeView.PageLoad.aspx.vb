' Drives the first display and each postback of the employee detail page. Page_Load first checks
' that the session is valid and the user holds employee permission, ending the response if either
' check fails. On the first request it loads security, custom labels, dropdowns, the reminder grid
' and totals, then opens the employee named in the query string or starts a new one. On every
' request it then sets add-or-edit state, decimal places, security-dropdown access and the return
' URLs that other pages read. ViewState("EmpOPMode") carries the add or edit mode across requests,
' so it can be put back into Session after the session is renewed.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Employee_EmployeeView
    Inherits BasePage
#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Steps run in order: the session check, the permission check, then the per-request setup.
    ''' Each check uses Response.End, so no later step runs once one of them fails.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current SessionID means a new session. The mode saved
        ' in ViewState on the last request is put back, and renewal is flagged so security and
        ' labels are reloaded further down.
        If Session("ID") <> Session.SessionID Then
            Session("EmpMode") = ViewState("EmpOPMode")
            ViewState("SessionRenew") = "True"
        End If

        gp_HandleSessionTimeout(ViewState)

        ' The same test is repeated after gp_HandleSessionTimeout. If the IDs still differ, the
        ' timeout message is written and processing stops here.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Users without employee module rights get only the permission message. Response.End keeps
        ' the rest of the page from rendering.
        If Session("MainSecurity_EMPLOYEE") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            '   Security Authentication
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        txtDecPlaces.Value = CStr(Session("No_Decimals"))

        gp_AddGlobalClientVar(Me.Page)

        PanelToShow.Style.Add("visibility", "hidden")
        ' An enabled employee ID box means add mode, because the end of this method disables it in
        ' Edit mode. Save therefore follows the add-new right here and the update right otherwise.
        If txtEmpID.Enabled = True Then
            lnkSave.Enabled = Session("AllowAddNew_Emp")
        Else
            lnkSave.Enabled = Session("AllowUpdate_Emp")
        End If
        '------------------------------------------------------------------------------------
        ' If we needed to refresh the session information because the session expired, then 
        ' we need to recall all the session controlled data.
        '------------------------------------------------------------------------------------
        If CStr(ViewState("SessionRenew")) = "True" Then
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementEmployeeSecurity()
            fp_GetEmployeeCustomLabel()
            ViewState("SessionRenew") = "False"
        End If

        If Not Page.IsPostBack Then
            '-------------------------------------------------------------
            ' Web Security Maintenance
            '-------------------------------------------------------------
            Call fp_FillEmpSecurity()

            ' The pattern is lowercased and its four-digit year shortened. For example, "M/d/yyyy"
            ' becomes "m/d/yy" for client-side date checks. The same two lines run again at the
            ' end, so the value is set on every request.
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            Session("EmpMode") = ""
            ' The employee and vendor security values are loaded before
            ' fp_ImplementEmployeeSecurity, which applies them to the page.
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementEmployeeSecurity()
            ' In HOST mode the web-user and login controls are hidden with both display and
            ' visibility styles.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                chkWebUser.Style.Add("display", "none")
                chkEmpBQUser.Style.Add("display", "none")
                txtLogin.Style.Add("display", "none")
                txtLogin.Style.Add("visibility", "hidden")
                Label16.Style.Add("display", "none")
            End If
            Session("fs_EmpLastSortOrder") = "ASC"
            '-------------------------------------------------------------
            ' Client customized labels 
            '-------------------------------------------------------------
            fp_GetEmployeeCustomLabel()
            fp_SetDefaultCulture()
            fp_GetEmployeeSettings()
            fp_chkMask()
            fp_chkMaskMob()
            fp_FillDropdownLists()
            ' Order matters here. fp_FillReminderForDD binds the grid with nothing selected.
            ' fp_BuildRemindersFor_DataTable then rebinds it with the saved selections when an
            ' employee ID was passed.
            fp_FillReminderForDD()
            fp_BuildRemindersFor_DataTable()
            '------------------------------------------------------------------------------
            '   Try to retieve a passed Employee ID into the criteria fields;
            '   if the Request.Params("EmployeeID") value is null,then a new employee is 
            '   being requested.
            '------------------------------------------------------------------------------

            Call gp_fillAccountsCombo(ddAccountsPayable, False, "", False, False)

            '--Fill Currency Transfer combo--------------
            fp_FillEmpCurrencyDD()

            '-----------------------------------------------------------------
            If Request.Params("EmployeeID") <> Nothing Then

                ' The list position is kept only when all three parameters arrive. Integer.Parse
                ' throws if either index is not numeric.
                If Request.Params("pRowindex") <> Nothing _
                    AndAlso Request.Params("RowIndexForSelection") <> Nothing AndAlso Request.Params("CurrentPageNo") <> Nothing Then
                    ViewState("rowIndex") = Integer.Parse(CStr(Request.Params("pRowindex")))
                    ViewState("RowIndexForSelection") = Integer.Parse(CStr(Request.Params("RowIndexForSelection")))
                    ViewState("CurrentPageNo") = CStr(Request.Params("CurrentPageNo"))
                End If
                ' The trimmed ID is stored in Session because the ReturnURL built at the end of
                ' this method reads it from there.
                Session("txtEmpID") = Request.Params("EmployeeID").Trim()

                fp_ProcessSessionVariables(True, True, Request.Params("EmployeeID").ToString.Trim())
                ' The saved row index is embedded in the Assign link, so ProjectControl receives
                ' the list position through the query string.
                lnkAssign.Attributes.Add("onclick", "Javascript:window.location='../Project/ProjectControl.aspx?pSViewBY=pEC&pReturnFrom=pEmployee&pRowindex=" & ViewState("rowIndex") & "';return false;")
                txtEmpCR.Attributes.Add("onblur", "javascript:getFeeScheduleDetail();")
                hdnEmpViewFocus.Value = 3

            Else
                ' With no EmployeeID the page starts a new record. New is disabled because a new
                ' record is already open, and Assign loses its click handler.
                fp_ClickNew()
                txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR');")
                lnkNew.Enabled = False
                lnkAssign.Attributes.Remove("onclick")
            End If

            Call fp_HideShowControls()
            Call fp_ControlAttributes()
            Call fp_RefreshEmployeeTotals()

            Dim strAttachCnt, strEmpTaskCnt As String
            ' The attachment and task counts are shown as link tooltips, keyed by the trimmed
            ' employee ID.
            strAttachCnt = gf_GetLinkFilesCount(FileAttachmentEntryType.Employee, txtEmpID.Text.Trim, 0)
            lnkAttachFiles.ToolTip = strAttachCnt

            strEmpTaskCnt = gf_GetTodoListsCount(0, txtEmpID.Text.Trim, 0)
            lnkViewTasks.ToolTip = strEmpTaskCnt


            ' The filter checkbox follows the user's FILTER_SWITCH_EMP setting, with "0" as the
            ' default.
            chkFilters.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FILTER_SWITCH_EMP", "0", True, Session("gs_UserID").ToString)


        Else
            '  If Not Page load
            '------------------------------------------------------------------
            ' If a clone request is being processed, then initialize the
            ' cloned employee's ID to a blank string
            '------------------------------------------------------------------
            If Session("NewECloneID") <> "" Then
                Session("NewECloneID") = "" '-- that variable is used only with Cloned Employee case
            End If
        End If
        ' Edit mode locks the employee ID and gates Save on the update right. Any other mode
        ' leaves the ID open for entry.
        txtEmpID.Enabled = False
        If Session("EmpMode") = "Edit" Then
            lnkSave.Enabled = Session("AllowUpdate_Emp")
            fp_GetCount_Attachments()
        Else
            txtEmpID.Enabled = True
        End If

        Dim shMDP As Short
        ' The module setting defaults to "2" and is converted to Short. A stored zero falls back
        ' to 2, so "0" gives 2 while "4" gives 4.
        shMDP = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")

        If shMDP <> 0 Then
            Session("Decimal_Places") = shMDP
        Else
            Session("Decimal_Places") = 2
        End If

        fp_FillList()

        ' SUPERVISOR skips these checks and keeps the controls' current state. Other users can
        ' edit security only with main security rights plus both the update and insert rights on
        ' the security module.
        If Session("gs_UserID").ToString <> "SUPERVISOR" Then
            If Session("MainSecurity_SECURITY") = False Then
                ddEmpSecurity.Enabled = False
                imgEditSecurity.Enabled = False
            Else
                If Not gf_GetSingleSecuritySetting(SecurityModuleID.Security, SecurityMode.Update) OrElse Not gf_GetSingleSecuritySetting(SecurityModuleID.Security, SecurityMode.Insert) Then
                    ddEmpSecurity.Enabled = False
                    imgEditSecurity.Enabled = False
                Else
                    ddEmpSecurity.Enabled = True
                    imgEditSecurity.Enabled = True
                End If
            End If
        End If
        ' These session keys tell the project and assignment pages which label to show and where
        ' to return. ReturnURL includes the current employee ID.
        Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
        Session("Viewby") = Session("gs_Employee_CusLabels_0")
        Session("ReturnURL") = "Employee\EmployeeView.aspx?EmployeeID= " & Session("txtEmpID") & " "
        Session("ReturnURLPC") = "Employee\EmployeeView.aspx"
        ' Saving the mode here is what allows the top of Page_Load to restore it when the session
        ' is lost.
        ViewState("EmpOPMode") = Session("EmpMode")
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

    ''' <summary>
    ''' Refreshes the attachment and task count tooltips. Page_Load calls it on each Edit-mode
    ''' request so the counts stay current after postbacks.
    ''' </summary>
    Private Sub fp_GetCount_Attachments()
        Dim strAttachCnt, strEmpTaskCnt As String
        strAttachCnt = gf_GetLinkFilesCount(FileAttachmentEntryType.Employee, txtEmpID.Text.Trim, 0)
        lnkAttachFiles.ToolTip = strAttachCnt

        strEmpTaskCnt = gf_GetTodoListsCount(0, txtEmpID.Text.Trim, 0)
        lnkViewTasks.ToolTip = strEmpTaskCnt
    End Sub
    ''' <summary>
    ''' Builds two in-memory tables and binds them to the role and frequency dropdowns. Each item's
    ''' value is its array position, so roles run 0 to 3 and frequencies 0 to 5, from Daily to
    ''' Yearly.
    ''' </summary>
    Private Sub fp_FillDropdownLists()
        Dim dtTable As New DataTable
        Dim intCounter As Int16
        Dim drRow As DataRow
        Dim strEmpRoleArray(3) As String

        strEmpRoleArray(0) = "Default"
        strEmpRoleArray(1) = "Principal/Management"
        strEmpRoleArray(2) = "Billing"
        strEmpRoleArray(3) = "Time and Expense"

        dtTable.TableName = "EmpRole"
        dtTable.Columns.Add("EmpRole")
        dtTable.Columns("EmpRole").AllowDBNull = True
        dtTable.Columns.Add("EmpRoleIndex")
        dtTable.Columns("EmpRoleIndex").AllowDBNull = False

        ' Int16 is enough for the counter, which only reaches 3 here and 5 in the frequency loop.
        For intCounter = 0 To 3
            drRow = dtTable.NewRow()
            drRow("EmpRoleIndex") = intCounter
            drRow("EmpRole") = strEmpRoleArray(intCounter)
            dtTable.Rows.Add(drRow)
        Next
        ddEmpRole.DataSource = dtTable
        ddEmpRole.DataBind()
        ddEmpRole.DataTextField = "EmpRole"
        ddEmpRole.DataValueField = "EmpRoleIndex"
        dtTable = Nothing
        '----------------------------------------------------------
        ' Starts fill Frequency combo.
        '----------------------------------------------------------

        Dim strEmpFreqArray(5) As String
        strEmpFreqArray(0) = "Daily"
        strEmpFreqArray(1) = "Weekly"
        strEmpFreqArray(2) = "Bi-Weekly"
        strEmpFreqArray(3) = "Semi-Monthly"
        strEmpFreqArray(4) = "Monthly"
        strEmpFreqArray(5) = "Yearly"

        dtTable = New DataTable
        dtTable.TableName = "EmpFrequencyTable"
        dtTable.Columns.Add("Frequency")
        dtTable.Columns("Frequency").AllowDBNull = True
        dtTable.Columns.Add("No")
        dtTable.Columns("No").AllowDBNull = False

        For intCounter = 0 To 5
            drRow = dtTable.NewRow()
            drRow("No") = intCounter
            drRow("Frequency") = strEmpFreqArray(intCounter)
            dtTable.Rows.Add(drRow)
        Next

        ddCTFreq.DataSource = dtTable
        ddCTFreq.DataBind()
        ddCTFreq.DataTextField = "Frequency"
        ddCTFreq.DataValueField = "No"
        dtTable = Nothing
    End Sub
    ''' <summary>
    ''' Runs only when an EmployeeID parameter is present. It reads that employee's ReminderFor
    ''' text, then lists active employees and active non-vendor groups. Each row's cSEL is -1 when
    ''' its ID, wrapped in the literal marker characters, occurs in that text, and 0 otherwise.
    ''' </summary>
    Private Sub fp_BuildRemindersFor_DataTable()
        Dim rdrData As IDataReader
        Dim dtEmployee As New DataTable
        Dim strSQL As String = ""
        Try

            rdrData = Nothing

            If Request.Params("EmployeeID") Is Nothing = False Then

                '-------------------------------------------------
                ' Get Employee and Group
                '-------------------------------------------------
                strSQL = "SELECT ReminderFor FROM Employee WHERE EmployeeID='" & Request.Params("EmployeeID").Trim().Replace("'", "''") & "';"

                Try
                    rdrData = gf_ExecuteReader(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                    ' strSQL is cleared before reading. If no employee row matches, it stays empty
                    ' and the method exits at the check after the reader closes.
                    strSQL = ""

                    ' Each row read rebuilds strSQL from its own ReminderFor, so the query from
                    ' the last row read is the one that runs.
                    Do While rdrData.Read()
                        ' Jet SQL has no CASE or CHARINDEX, so that branch uses IIF and INSTR.
                        ' INSTR takes the text to search first, while CHARINDEX takes the text to
                        ' find first. The other branch serves the remaining providers.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ' Appending "" turns a null ReminderFor into an empty string, so no
                            ' row gets selected rather than the concatenation failing.
                            strSQL = "(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle, IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen, IIF(INSTR('" & Replace(rdrData("ReminderFor") & "", "'", "''") & "','þ' + EmployeeID +'þ') > 0,-1,0) AS cSEL, 0 AS IsGroup " &
                                                    "FROM Employee " &
                                    "WHERE (Status = 'Active' OR Status Is NULL ) " &
                                    "ORDER BY EmployeeID) "
                            strSQL = strSQL & "UNION "
                            strSQL = strSQL + "(SELECT EGID,EGNAME,'','',NULL,IIF(INSTR('" & Replace(rdrData("ReminderFor") & "", "'", "''") & " ','þû' + EGID + 'þ') > 0,-1,0) AS cSEL, 1 AS IsGroup " &
                            "FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0) " &
                            "ORDER BY EGID) "
                            ' IsGroup is 0 for employees and 1 for groups, so employees are listed
                            ' before groups.
                            strSQL = strSQL & "ORDER BY IsGroup;"
                        Else
                            strSQL = "(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor' End as EmpVen, " &
                                                            "CASE WHEN CHARINDEX('þ' + EmployeeID + 'þ','" & Replace(rdrData("ReminderFor") & "", "'", "''") & "') > 0 THEN -1 ELSE 0 END AS cSEL,0 AS IsGroup " &
                                            "FROM Employee " &
                                            "WHERE (Status = 'Active' OR Status Is NULL )) "
                            strSQL = strSQL & "UNION "
                            strSQL = strSQL + "(SELECT EGID,EGNAME,'','',NULL, " &
                            "CASE WHEN CHARINDEX('þû' + EGID + 'þ','" & Replace(rdrData("ReminderFor") & "", "'", "''") & "') > 0 THEN -1 ELSE 0 END AS cSEL,1 AS IsGroup " &
                            "FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0)) "
                            strSQL = strSQL & "ORDER BY IsGroup;"
                        End If
                    Loop
                Catch ex As Exception
                    ' A failed read clears the query, so nothing is bound and the grid keeps the
                    ' unselected list from fp_FillReminderForDD.
                    strSQL = ""
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    gp_CloseReader(rdrData)
                End Try

                If strSQL = "" Then Exit Sub

                dtEmployee = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True)

                gridEmployee.DataSource = dtEmployee
                gridEmployee.DataBind()

                ' Counts the rows marked selected. For example, one employee and one group found
                ' in ReminderFor gives "2 <label>/Groups(s) Selected". The hidden count is written
                ' only when at least one row is selected.
                If dtEmployee.Select("cSEL <> 0").Length = 0 Then
                    txtRemindersFor.Text = "Not Set"
                Else
                    txtRemindersFor.Text = dtEmployee.Select("cSEL <> 0").Length & " " & Session("gs_Employee_CusLabels_0") & "/Groups(s) Selected"
                    CountHiddenField.Value = dtEmployee.Select("cSEL <> 0").Length
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Binds the reminder grid to all active employees and all active non-vendor groups, with every
    ''' cSEL set to 0. Employees come first through the IsGroup sort. The grid is bound only when
    ''' the union returns rows.
    ''' </summary>
    Private Sub fp_FillReminderForDD()
        Dim strSQL As String = ""
        Dim dataAdapter As OleDbDataAdapter = Nothing
        Dim dataSet As DataSet = New DataSet
        Try

            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL = "SELECT EmployeeID,EmpLName,EmpFName, " &
                                "EmpTitle,IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen,0 AS IsGroup, 0 AS cSEL " &
                                "FROM Employee " &
                                "WHERE (Status = 'Active' OR Status Is NULL) "
                strSQL = strSQL & "  UNION"
                strSQL = strSQL & "(SELECT EGID,EGNAME,'','',NULL,1 AS IsGroup,0 AS cSEL FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0))"
                strSQL = strSQL & " ORDER BY IsGroup;"
            Else
                strSQL = "SELECT EmployeeID,EmpLName,EmpFName, " &
                         "EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor'  End as EmpVen, 0 AS IsGroup,0 AS cSEL FROM Employee WHERE (Status = 'Active' OR Status Is NULL) "
                strSQL = strSQL & "  UNION"
                strSQL = strSQL & "(SELECT EGID,EGNAME,'','',NULL,1 AS IsGroup,0 AS cSEL FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0))"
                strSQL = strSQL & " ORDER BY IsGroup;"
            End If

            ' The DataSet is created new in this method, so the "EmployeeMgr" table does not exist
            ' yet and Fill creates it.
            dataAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            If dataSet.Tables("EmployeeMgr") Is Nothing = False Then
                dataSet.Tables("EmployeeMgr").Rows.Clear()
            End If
            dataAdapter.Fill(dataSet, "EmployeeMgr")
            If dataSet.Tables("EmployeeMgr").Rows.Count > 0 Then
                gridEmployee.DataSource = dataSet.Tables("EmployeeMgr")
                gridEmployee.DataBind()

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            dataAdapter.Dispose()
            dataSet.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sets each hours, amounts, profit, leave and comp-time label to zero in the currency style of
    ''' the current culture. Page_Load calls this before fp_RefreshEmployeeTotals.
    ''' </summary>
    Private Sub fp_SetDefaultCulture()
        lblBillableHrs.Text = Format("0", "Currency")
        lblNonBillableHrs.Text = Format("0", "Currency")
        lblTotalHrs.Text = Format("0", "Currency")
        lblUtilPercent.Text = Format("0", "Currency")
        lblBilledHrs.Text = Format("0", "Currency")
        lblBilledAmt.Text = Format("0", "Currency")
        lblRealizationRate.Text = Format("0", "Currency")
        lblRealizationPercent.Text = Format("0", "Currency")
        lblGrossBillableValue.Text = Format("0", "Currency")
        lblNetBillable.Text = Format("0", "Currency")
        lblWUD.Text = Format("0", "Currency")
        lblNetBillablePercent.Text = Format("0", "Currency")
        lblNetBillablePercent.Text = Format("0", "Currency")
        lblBillableAmt.Text = Format("0", "Currency")
        lblBillableAmt_Cost.Text = Format("0", "Currency")
        lblBillableAmt_Profit.Text = Format("0", "Currency")
        lblBillableAmt_Profit_Percent.Text = Format("0", "Currency")
        lblBillableAmt_Profit_Percent.Text = Format("0", "Currency")

        lblBilledAmt_1.Text = Format("0", "Currency")
        lblBilledAmt1_Cost.Text = Format("0", "Currency")
        lblBilledAmt1_Profit.Text = Format("0", "Currency")
        lblBilledAmt1_Profit_Percent.Text = Format("0", "Currency")
        lblBilledAmt1_Profit_Percent.Text = Format("0", "Currency")

        ' The vacation, holiday, sick, total and comp-time labels use the same zero placeholder as
        ' the billing figures.
        lblAllowedHrs_VAC.Text = Format("0", "Currency")
        lblUsedHrs_VAC.Text = Format("0", "Currency")
        lblPerHrsRem_VAC.Text = Format("0", "Currency")
        lblAllowedHrs_HOL.Text = Format("0", "Currency")
        lblUsedHrs_HOL.Text = Format("0", "Currency")
        lblPerHrsRem_HOL.Text = Format("0", "Currency")
        lblAllowedHrs_SICK.Text = Format("0", "Currency")
        lblUsedHrs_SICK.Text = Format("0", "Currency")
        lblPerHrsRem_SICK.Text = Format("0", "Currency")
        lblAllowedHrs_TOTAL.Text = Format("0", "Currency")
        lblUsedHrs_TOTAL.Text = Format("0", "Currency")
        lblPerHrsRem_TOTAL.Text = Format("0", "Currency")
        lblCompEarnedHrs.Text = Format("0", "Currency")
        lblCompUsedHrs.Text = Format("0", "Currency")
        lblCompRemHrs.Text = Format("0", "Currency")

    End Sub

End Class
