#Region "Imports"
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl


Imports Microsoft.VisualBasic
Imports System.Xml.XPath
#End Region

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


#Region "Dimensions"
#End Region


#Region "Methods"

    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0)

        Dim iFilterCount As Integer

        Dim sFilterLabel As String
        Dim sEmpProjFilter As String
        Dim sItemIDFilter As String
        '***********************************************************
        'Handle invalid dates
        '***********************************************************
        If txtPeriodIncludeDate.Text.Trim = "" OrElse Not IsDate(txtPeriodIncludeDate.Text.Trim) Then
            txtPeriodIncludeDate.Text = gf_ConvertDateToString(Today.Day, Today.Month, Today.Year)
        End If
        'Need to save display settings now for view by
        '***********************************************************
        fp_SaveDisplaySettings()
        'set buffer state to zero
        txtBufferState.Value = "0"

        'set paging to the current page or set it on the first record
        '***********************************************************
        If PageNumber = 0 Then
            gridTE.CurrentPageIndex = 0
        Else
            gridTE.CurrentPageIndex = PageNumber
        End If
        gridTE.PageSize = CInt(ddRows.SelectedValue)
        'show only time entries for the selected project on request
        'IF Condition added so that the below code executes only in case of a redirect from Invoice Details
        If (Request.QueryString("ShowTimeEntryDetails") Is Nothing) AndAlso (Request.QueryString("ShowTimeEntryDetails") = String.Empty) Then
            If Me.Page.Request.UrlReferrer IsNot Nothing AndAlso Me.Page.Request.UrlReferrer.ToString().Contains("InvoiceDetails.aspx") Then
                If txtEmpProj.Text.Trim.Equals(String.Empty) Then
                    gridTE.Visible = False
                    txtMsg.Visible = True
                    'Hide Total Panel as well.
                    pnlTotal.Style("visibility") = "hidden"
                    pnlTotal.Style("display") = "none"
                    chkShowTotals.Checked = False
                    Exit Sub
                End If
            End If
        End If
        '******
        'Clean up txtEmpProj 
        '****
        sEmpProjFilter = txtEmpProj.Text
        If cmbViewBy.SelectedIndex = 0 OrElse cmbViewBy.SelectedIndex = 2 Then
            If sEmpProjFilter.Length > 0 Then
                If sEmpProjFilter.IndexOf("|. ") > -1 Then
                    sEmpProjFilter = sEmpProjFilter.Substring(0, sEmpProjFilter.IndexOf("|. "))
                End If
            End If
        End If
        sItemIDFilter = sEmpProjFilter
        Session("ItemID") = sItemIDFilter

        'apply filtering by end of month that changes for every user
        If cmbPeriod.SelectedValue <> "Custom" Then
            ' Bug#2016. When you select a Custom Date Range and then select a system generated range, the Pre-Defined Date Range dropdown works properly
            If (IsDate(txtPeriodIncludeDate.Text.Trim)) Then
                sFilterLabel = txtPeriodIncludeDate.Text.Trim
            Else
                sFilterLabel = gf_ConvertDateToString(DateAndTime.Now.Date.Day, DateAndTime.Now.Date.Month, DateAndTime.Now.Date.Year)
            End If
            sEmpProjFilter = GetDateFilter(cmbPeriod.SelectedItem.Text, CDate(sFilterLabel), False, "", "")
        Else
            sEmpProjFilter = GetDateFilter(cmbPeriod.SelectedItem.Text, System.DateTime.MinValue, False, "", "")
        End If
        Session("TCSV_Select") = ff_GetSelectQueryPart("REFRESH")

        If cmbViewBy.SelectedIndex = 0 Then ' Show Employee's Time Entries for All Projects
            Session("TCSV_Where") = " WHERE TimeEntry.EmployeeID = '" & Replace(sItemIDFilter, "'", "''") & "' AND " & sEmpProjFilter & " "

            'Change projects to visible and employees invisible
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = False
            'show project column in all cases
            mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = True

            fp_GetCurrentIDs()
            If Session("TCSV_ReFillDDs") = True Or Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then

                Dim sTempBillable() As String
                Dim sTempActivity As String = txtActivity.Text
                If sTempActivity IsNot Nothing Then
                    sTempBillable = Split(sTempActivity, " |. ")
                    If sTempBillable.Length > 2 Then
                        If sTempBillable(2).Trim.EndsWith("NB") Then
                            chkBillable.Checked = False
                        Else
                            chkBillable.Checked = True
                        End If
                    End If
                End If
                Session("TCSV_ReFillDDs") = False
            End If
        ElseIf cmbViewBy.SelectedIndex = 1 Then    ' Show All Employees's Time Entries for Selected Project
            If Request.QueryString("ShowTimeEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowTimeEntryDetails") <> String.Empty Then
                'Only show time entries for projects and dates passed in the query string.
                Dim sFromDate As String = ""
                Dim sToDate As String = ""
                Dim sInvoice As String = ""
                Dim sProject As String = ""
                'Get the project id from the query string and get the corresponding project dates.
                sProject = Server.UrlDecode(Request.QueryString("ShowTimeEntryDetails"))
                Session("ItemID") = sProject
                'retrieve the Invoice Date From and Date To from the query String.
                sFromDate = mdlGProc.MakeUSDATE(CDate(Request.QueryString("DateFrom")), False)
                sToDate = mdlGProc.MakeUSDATE(CDate(Request.QueryString("DateTo")), False)
                'Retrieve Invoice ID
                sInvoice = Request.QueryString("InvoiceNo")
                txtEmpProj.Text = sProject

                'change employees invisible and projects visible
                mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = False
                mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = True
                Session("TCSV_Select") = ff_GetSelectQueryPart("TIMEENTRYDETAILS")
                Session("TCSV_Where") = " WHERE TimeEntry.ProjectID = '" & Replace(sProject, "'", "''") & "'"

                'Implement Sql Where Date Clause based on the Dataprovider used.
                Select Case Session("gs_DataProvider").ToUpper
                    Case "SQL"
                        Session("TCSV_Where") += " AND TimeEntry.TEDate BETWEEN '" & sFromDate & "' AND "
                        Session("TCSV_Where") += "'" & sToDate & "'"
                    Case Else
                        Session("TCSV_Where") += " AND TimeEntry.TEDate BETWEEN #" & sFromDate & "# AND "
                        Session("TCSV_Where") += "#" & sToDate & "#"
                End Select

                Session("TCSV_Where") += " AND TransactionTable.TransactionInvNum='" & Replace(sInvoice, "'", "''") & "'"
                gridTE.Columns(17).Visible = True
            Else

                gridTE.Columns(17).Visible = False
                Session("TCSV_Where") = " WHERE TimeEntry.ProjectID = '" & Replace(sItemIDFilter, "'", "''") & "' AND " & sEmpProjFilter & " "
                'change employees invisible and projects visible
                Session("ViewBy") = Session("gs_Project_CusLabels_0")
                mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = False
                mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = True

                fp_GetCurrentIDs()
                If Session("TCSV_ReFillDDs") = True Or Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then

                    Dim sTempBillable() As String
                    Dim sTempActivity As String = txtActivity.Text
                    If sTempActivity IsNot Nothing Then
                        sTempBillable = Split(sTempActivity, " |. ")
                        If sTempBillable.Length > 2 Then
                            If sTempBillable(2).Trim.EndsWith("NB") Then
                                chkBillable.Checked = False
                            Else
                                chkBillable.Checked = True
                            End If
                        End If
                    End If
                    Session("TCSV_ReFillDDs") = False
                End If
            End If

        ElseIf cmbViewBy.SelectedIndex = 2 Then     ' Show All Employees's Time Entries for Selected Account
            'Use sItemIDFilter as the filtering text box displays the Employee or Account ID.

            Session("TCSV_Where") = " WHERE TimeEntry.EmployeeID = '" & Replace(sItemIDFilter, "'", "''") & "' AND " & sEmpProjFilter & " "

            'Change projects to visible and employees invisible
            Session("ViewBy") = Session("VNDRCustonLabel")
            mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = True
            mdlWebUI.GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = False

            fp_GetCurrentIDs()
            If Session("TCSV_ReFillDDs") = True Or Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then

                Dim sTempBillable() As String
                Dim sTempActivity As String = txtActivity.Text
                If sTempActivity IsNot Nothing Then
                    sTempBillable = Split(sTempActivity, " |. ")
                    If sTempBillable.Length > 2 Then
                        If sTempBillable(2).Trim.EndsWith("NB") Then
                            chkBillable.Checked = False
                        Else
                            chkBillable.Checked = True
                        End If
                    End If
                End If
                Session("TCSV_ReFillDDs") = False
            End If
        End If

        ViewState("CalculateVirtualCountSubmitWorkflow") = False

        If Session("ShowSubmitted") = True Then
            Session("TCSV_Select") = ff_GetSelectQueryPart("SUBMIT")
            Dim sWorkFlowSql As String = ff_GetTESubmittalWorkflow()
            Session("TCSV_Select") += sWorkFlowSql
            'Bug 2327 - Filter for "Filtered Statuses" is not showing correctly.
            If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" And Session("SelectSubmittedFilter") <> "Rejected" Then
                ' The complete filtering is done from the ApprovedBy property.
                Session("TCSV_Where") += Session("ApprovedBy") ' exact string, which is to be displayed in the filter dropdown. Remember, now the dropdown holds Pending, Approved, Submitted, Rejected statuses.
            End If
            If Session("ShowOnlyEmployee") <> "" AndAlso cmbViewBy.SelectedIndex <> 1 Then
                Session("TCSV_Where") += " AND (TimeEntry.EmployeeID = '" & Replace(Session("ShowOnlyEmployee"), "'", "''") & "') "
            End If
            ViewState("CalculateVirtualCountSubmitWorkflow") = True
            Session("ShowSubmitted") = False
            Session("ApprovedBy") = ""
            Session("ShowOnlyEmployee") = ""
            Session("SelectSubmittedFilter") = Nothing
        Else
            Session("TCSV_Where") = Session("TCSV_Where") & gf_ApplyApprovalFilters(ddApplyFilters)
            fp_BuildEmpMgrFilterString()
        End If

        If Session("gi_TEAllow_RUD_ProjMgrOnly") Then  ' if update timeesheets by project manager only
            Session("gs_ProjManagerFilter") = " AND (TimeEntry.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "' OR Project.EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "')"
        End If


        Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("gs_ProjManagerFilter") & Session("TCSV_OrderBy") & ";"
        Dim sSQL As String

        '4/22/11 Bug Fix 2099, When viewbysource is by Invoice We need to add invoicing joins to the SQL
        If Request.QueryString("ShowTimeEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowTimeEntryDetails") <> String.Empty Then ' remember that view by project is Show by invoice when called from invoiing
            sSQL = "SELECT COUNT(TimeEntry.TEID) FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            If Session("IsSQL2000") = True Then
                sSQL = "SELECT COUNT(*) FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            End If
        Else
            sSQL = "SELECT COUNT(TEID) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            If Session("IsSQL2000") = True Then
                sSQL = "SELECT COUNT(*) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            End If
        End If

        If ViewState("CalculateVirtualCountSubmitWorkflow") = True Then
            'Calculate Virtual Item count for filtering Submit Workflow. 
            'This is required because WorkFlow is stored in a different table which is not required to connect through joins in single query. Further it's complex
            Dim dtFilterData As DataTable = gf_GetDataTable2(Session("cnGlobal"), Session("TCSV_sSQL"), True)
            If dtFilterData IsNot Nothing AndAlso dtFilterData.Rows.Count > 0 Then
                iFilterCount = dtFilterData.Rows.Count
            End If
            ViewState("CalculateVirtualCountSubmitWorkflow") = False
        Else
            iFilterCount = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"), "Double")
        End If

        If iFilterCount = 0 Then
            iFilterCount = 1
        End If

        gridTE.VirtualItemCount = iFilterCount
        'show grid, and hide the message if there is a row in the data table
        If iFilterCount > 0 Then
            gridTE.Visible = True
            txtMsg.Visible = False
        Else 'there is not any record for this item for the specified date range
            gridTE.Visible = False
            txtMsg.Visible = True
            'Hide Total Panel as well.
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            chkShowTotals.Checked = False
        End If

        f_dt = Nothing
        f_dt = gf_GetDataTable(Session("cnGlobal"), Session("TCSV_sSQL"), PageNumber, CShort(ddRows.SelectedValue), Session("MaximumRecords"), True)
        BindGrid(gridTE, f_dt, PageNumber = 0)
        gp_BindSubmitImages(f_dt, gridTE, False)
        fp_Bind_VendorBillImage()

        fp_ShowHideHoursColumns()

        'Color Coding
        fp_ColorCoding()
        'Calculate totals
        On Error Resume Next
        If Session("DoNotShowTotalsSys") = False Then
            Dim sSQL1 = ""
            Dim lFilter As String = ""
            Dim lHours As String
            Dim ltHours As String
            If Request.QueryString("ShowTimeEntryDetails") IsNot Nothing AndAlso Request.QueryString("ShowTimeEntryDetails") <> String.Empty Then
                sSQL1 = "SELECT SUM(aHours) FROM TimeEntry  INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID " & Session("TCSV_Where") & Session("gs_EmpFilter") & " "
            Else
                sSQL1 = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & " "
            End If
            lFilter = ";"


            lHours = gf_ExecuteQueryScalar(sSQL1 & lFilter, Session("cnGlobal"))
            If lHours = "" Then lHours = "0"
            lblTotHrs.Visible = True
            lblTotHrs.Text = "Total Hours = " & FormatNumber(lHours, Session("No_Decimals"))

            lFilter = "AND (TEBill = -1);"
            ltHours = gf_ExecuteQueryScalar(sSQL1 & lFilter, Session("cnGlobal"))
            If ltHours = "" Then ltHours = "0"
            'changing the display of billable and non billable hours to percentage
            lblBillablePercentage.Visible = True
            lblBillableHours.Visible = True
            lblNonBillableHours.Visible = True
            If lHours = "0" Then ' Avoid division by zero
                lblBillablePercentage.Text = "Billable Percentage = 0%"
                lblBillableHours.Text = "Billable Hours = 0 "
            Else
                lblBillablePercentage.Text = "Billable Percentage = " & FormatNumber(100 * ltHours / lHours, Session("No_Decimals")) & "%"
                lblBillableHours.Text = "Billable Hours = " & ltHours
            End If

            lFilter = "AND (TEBill = 0);"
            ltHours = gf_ExecuteQueryScalar(sSQL1 + lFilter, Session("cnGlobal"))
            If ltHours = "0" Or ltHours = "" Then
                lblNonBillableHours.Text = "Non-Billable Hours = 0 "
            Else
                lblNonBillableHours.Text = "Non-Billable Hours = " & ltHours
            End If
        Else
            lblTotHrs.Visible = False
            lblBillablePercentage.Visible = False
            lblNonBillableHours.Visible = False
            lblBillableHours.Visible = False
            pnlTotal.Visible = False
        End If
        On Error GoTo 0
        setSecurity()

        'Hide cancel/copied button when clicked on refresh.
        fp_HideEditPanel(True)
        LnkPaste.Text = "Copy"
        ViewState("CopyEntriesClicked") = "False"
    End Sub
    Private Sub fp_ShowHideHoursColumns()
        If txtaHours.Attributes.CssStyle.Item("display") = "none" Then
            gridTE.Columns(9).Visible = False
        Else
            gridTE.Columns(9).Visible = True
        End If

        If txtTEHours.Attributes.CssStyle.Item("display") = "none" Then
            gridTE.Columns(10).Visible = False
        Else
            gridTE.Columns(10).Visible = True
        End If
    End Sub
#End Region

End Class
