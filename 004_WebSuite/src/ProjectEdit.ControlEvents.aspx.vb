' Code-behind event handlers and helpers for the project edit page, reacting to client, status,
' contract-type, phase and navigation changes and printing the project's account report. Most
' helpers build SQL text from control values, doubling single quotes, and run it through
' gf_ExecuteQueryScalar or gf_ExecuteReader on the connection held in Session("cnGlobal"). Record
' navigation moves through the project IDs cached as a DataTable in Session("TempTableProjectID"),
' with the position kept in ViewState("rowIndex"). Several handlers end by calling
' fp_RefreshProjectTotals so the totals match the project or filter now shown.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Net.Mail
Imports System.Web.HttpContext

Imports Microsoft.Exchange.WebServices.Autodiscover
Imports Microsoft.Exchange.WebServices.Data
Imports System.Web.UI


Partial Public Class Project_ProjectEdit
    Inherits BasePage

    ''' <summary>
    ''' Fills the manager box from the client's default EmployeeID. When the code:phase pair already
    ''' exists as a project, the current manager is replaced only if the client has a default.
    ''' Otherwise the box takes the lookup result even when it is empty. Any exception is ignored
    ''' and the box keeps its value.
    ''' </summary>
    Public Sub fp_checkClientManager()
        Dim lsSQL As String = ""
        Try
            lsSQL = "SELECT EmployeeID FROM Client WHERE ClientID = '" & Replace(txtClientAjax.Text, "'", "''") & "';"
            Dim sEmp As String = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))

            Dim sProject As String = ""
            ' Project keys are the code and the phase joined by a colon, e.g. code "P100" and
            ' phase "01" give "P100:01".
            sProject = Me.txtCode.Text & ":" & Me.txtPhase.Text


            If ff_IsDuplicateProjectID(sProject, False) Then
                'Client have default manager, so override it with new selected.
                If Not sEmp = "" Then
                    txtMangr.Text = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                End If
            Else
                txtMangr.Text = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            End If
        Catch eEH As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Preselects the client's time fee schedule and expense fee schedule, each in its own lookup.
    ''' An empty result leaves that dropdown's current selection in place.
    ''' </summary>
    Private Sub fp_SetClientFeeSchedule()

        Dim sFSID As String
        'If Exist One Then Select First Fee Schedule Of Client
        sFSID = gf_ExecuteQueryScalar("SELECT FSID FROM Client WHERE ClientID = '" & Replace(Me.txtClientAjax.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
        If Not sFSID = "" Then
            Me.cmbFS2.SelectedValue = sFSID
        End If
        'FSExpID Fee Schedule For Expense
        sFSID = gf_ExecuteQueryScalar("SELECT FSExpID FROM CLient WHERE ClientID = '" & Replace(Me.txtClientAjax.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
        If Not sFSID = "" Then
            Me.cmbFSExp2.SelectedValue = sFSID
        End If
    End Sub

    ''' <summary>
    ''' Runs only when automatic project codes are enabled for the session. It reads the
    ''' LAST_PROJECTID setting and asks gf_AutoIncrement for the next value. An empty result leaves
    ''' txtCode as it is.
    ''' </summary>
    Private Sub Chk_Auto_Inc()
        Dim lsIncrementation As String
        If Session("chk_Auto_Inc_Proj_Code") = True Then
            'to get string increment
            gs_LastProjectID = gf_GetSettings(Session("cnGlobal"), "LAST_PROJECTID", "", False, Session("gs_UserID") & ("").ToUpper)
            lsIncrementation = gf_AutoIncrement(Session, gs_LastProjectID, "LAST_PROJECTID", False, "PROJ")
            If lsIncrementation <> ("") Then
                txtCode.Focus()

                ' Braces are stripped before the value is stored, so both the session copy and the
                ' text box hold the bare code.
                lsIncrementation = Replace(lsIncrementation, "{", "")
                lsIncrementation = Replace(lsIncrementation, "}", "")
                Session("IncrProjectCode") = lsIncrementation
                ' The session keeps the full value, but the box gets at most 54 characters, e.g. a
                ' 60-character code shows only its first 54.
                If lsIncrementation.Length > 54 Then
                    txtCode.Text = lsIncrementation.Substring(0, 54)
                Else
                    txtCode.Text = lsIncrementation
                End If

            End If
        End If
    End Sub

    Protected Sub lnkPrintAccount_Click(sender As Object, e As System.EventArgs) Handles lnkPrintAccount.Click
        fp_PrintAccount()
    End Sub
    ''' <summary>
    ''' Prints the "Project Account Tab" report from the session's reports folder. The project ID
    ''' and the From/To dates are passed as quoted formula values. The record selection is either
    ''' this project alone or, when cumulative data is shown, this project's sub-project list.
    ''' </summary>
    Private Sub fp_PrintAccount()
        'print crystal report
        Dim reportNameLabel As String
        Dim formula(2) As String
        Dim values(2) As String

        Dim xNumFrmlas As Int16
        Dim SQLText As String
        Dim dtReportData As DataTable
        Dim dsReportData As DataSet
        Dim reportCriteria As String

        Dim strReportFileName, strReportFilter As String
        Dim strReportNameNET As String

        xNumFrmlas = 0
        strReportFilter = ""
        strReportFileName = ""
        Try

            strReportFileName = Session("ReportsPath") & "\Project\Project Account Tab.rpt"
            strReportNameNET = System.IO.Path.GetFileNameWithoutExtension(strReportFileName)

            reportNameLabel = ""
            reportNameLabel = gf_CleanReportFilePathName(strReportNameNET)
            formula(0) = "BRINOMEX_Account_Tab_ProjectID"
            ' Formula values are wrapped in double quotes, with embedded double quotes doubled, so
            ' the report reads each one as a string literal.
            values(0) = """" & Replace(lblID.Text.Trim, """", """""") & """"

            formula(1) = "DateFrom"
            values(1) = """" & Replace(txtFromDate.Text, """", """""") & """"

            formula(2) = "DateTo"
            values(2) = """" & Replace(txtToDate.Text, """", """""") & """"


            If chkCumulativeData.Checked = True And chkCumulativeData.Visible = True Then
                Dim arrSubProjects() As String
                Dim sStoreProcParam As String
                Dim i As Integer

                ' fp_GetAllSubProjects returns the IDs in one string delimited by Chr(254). Each
                ' ID becomes an equality test, and the terms are joined with OR.
                sStoreProcParam = fp_GetAllSubProjects(Me.lblID.Text.Trim).ToString
                arrSubProjects = sStoreProcParam.Split(Chr(254))

                For i = 0 To (arrSubProjects.Length - 1) Step 1
                    reportCriteria = reportCriteria & "Project.ProjectID =" & "'" & Replace(arrSubProjects(i), "'", "''") & "'" & " OR "
                Next

                ' Drops the trailing " OR " left by the loop, e.g. IDs A and B give
                ' "Project.ProjectID ='A' OR Project.ProjectID ='B'".
                reportCriteria = reportCriteria.Remove(reportCriteria.LastIndexOf(" OR "))


                ' The constant Sel, ComboOrder, CustomValues and IsNumericValue columns are
                ' returned alongside each project ID. The resulting table goes to the report as
                ' its main dataset, which the {?PARAM1} IN selection below refers to.
                SQLText = "SELECT ProjectID AS [Project ID] "

                SQLText = SQLText & ",1 As Sel, 1 as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                SQLText = SQLText & " FROM Project WHERE "
                SQLText = SQLText & reportCriteria

                dsReportData = New DataSet
                dtReportData = gf_GetDataTable2(Session("cnGlobal"), SQLText)
                If Not dtReportData Is Nothing Then
                    ' An empty or missing result adds no table, so the dataset handed to the
                    ' report is then empty.
                    If dtReportData.Rows.Count > 0 Then
                        dsReportData.Tables.Add(dtReportData)
                    End If
                End If


                Dim ReportKey As String = "PV"
                Dim ReportSelectionFormula As String = "{Project.ProjectID} IN {?PARAM1}"
                Dim ReportType As Int16 = 3
                Dim arrAdvanceFilterParam As String = ""
                Dim blnRefresh As Boolean = True
                Dim arrAdvancedFiltersMain As String = ""
                Dim bIncludeNewPage As Boolean = False
                Dim dsReportDatasetMain As DataSet = dsReportData
                Dim GraphSelectionFormula As String = ""
                Dim bForCSV As Boolean = False
                Dim bCSVSingleTable As Boolean = False
                Dim strCommandText As String = ""
                Dim arrFormulaField As String = ""
                Dim ArrFormulaValue As String = Nothing
                Dim sFileName As String = ""
                gp_PrintReportNET(ReportKey, strReportFileName, ReportSelectionFormula, ReportType, formula, values, arrAdvanceFilterParam, blnRefresh, arrAdvancedFiltersMain, bIncludeNewPage, dsReportDatasetMain, GraphSelectionFormula, bForCSV, bCSVSingleTable, strCommandText, Nothing, arrFormulaField, sFileName)

            Else

                Dim ReportKey As String = "PV"
                ' Using the same ID as both lower and upper bound limits the report to exactly one
                ' project.
                Dim ReportSelectionFormula As String = "({Project.ProjectID} >= '" & Replace(lblID.Text.Trim, "'", "''") & "' AND {Project.ProjectID} <= '" & Replace(lblID.Text.Trim, "'", "''") & "')"
                Dim ReportType As Int16 = 3
                Dim arrAdvanceFilterParam As String = ""

                Dim blnRefresh As Boolean = True
                Dim arrAdvancedFiltersMain As String = ""
                Dim bIncludeNewPage As Boolean = False
                Dim dsReportDatasetMain As DataSet = Nothing
                Dim GraphSelectionFormula As String = ""
                Dim bForCSV As Boolean = False
                Dim bCSVSingleTable As Boolean = False
                Dim strCommandText As String = ""
                Dim arrFormulaField As String = ""
                Dim ArrFormulaValue As String = Nothing
                Dim sFileName As String = ""
                gp_PrintReportNET(ReportKey, strReportFileName, ReportSelectionFormula, ReportType, formula, values, arrAdvanceFilterParam, blnRefresh, arrAdvancedFiltersMain, bIncludeNewPage, dsReportDatasetMain, GraphSelectionFormula, bForCSV, bCSVSingleTable, strCommandText, Nothing, arrFormulaField, sFileName)

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub

    Protected Sub cmbStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.TextChanged
        Validate_cmbStatus()
    End Sub

    ''' <summary>
    ''' Checks the status just chosen. "Archived" is refused because only the archive utility sets
    ''' it. Completed, Hold, Inactive and Canceled trigger a lookup for unbilled time and expense
    ''' entries, and an alert is shown if any exist. The message uses the session's custom labels
    ''' for time entries, expense logs and projects.
    ''' </summary>
    Private Function Validate_cmbStatus() As Boolean
        Dim sMsg As String
        If cmbStatus.Text = "Active" Then
            Validate_cmbStatus = True
        ElseIf cmbStatus.Text = "Archived" Then
            sMsg = "Cannot change status to archive manually. This is automatically done by Archive utility."
            Validate_cmbStatus = False
        ElseIf cmbStatus.Text.Trim = "Completed" Or cmbStatus.Text.Trim = "Hold" Or cmbStatus.Text.Trim = "Inactive" Or cmbStatus.Text.Trim = "Canceled" Then
            'check TE & EL
            sMsg = "WebSuite has detected unbilled " & Session("TECustomLabel") & " entries or " & Session("ELCustomLabel") & ""
            sMsg = sMsg & " entries associated with this " & Session("gs_Project_CusLabels_0") & "."
            Validate_cmbStatus = cmdChageStatus(Me.lblID.Text)
            If Validate_cmbStatus = False Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','" & sMsg & "'); </script>")
            End If
            Validate_cmbStatus = True
        Else
            Validate_cmbStatus = True
        End If
        If Validate_cmbStatus = False Then
            cmbStatus.Focus()
        End If
    End Function


    ''' <summary>
    ''' Returns True only when the project has no time entry and no expense log whose bill status is
    ''' 'L' or NULL. Any matching row returns False at once. An exception falls out of the Try and
    ''' yields the Boolean default, False.
    ''' </summary>
    Private Function cmdChageStatus(ByVal sProjectID As String) As Boolean
        Dim sSQL As String
        Dim sRet As String

        Try
            sSQL = ""
            sSQL = "SELECT TimeEntry.ProjectID"
            sSQL = sSQL & " FROM TimeEntry"
            sSQL = sSQL & " WHERE TimeEntry.ProjectID = '" & Replace(sProjectID, "'", "''") & "' AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"
            sRet = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If Not sRet = "" Then
                Return False
            End If
            sSQL = ""
            sSQL = "SELECT ExpenseLog.ProjectID"
            sSQL = sSQL & " FROM ExpenseLog"
            sSQL = sSQL & " WHERE ExpenseLog.ProjectID = '" & Replace(sProjectID, "'", "''") & "' AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"
            sRet = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If Not sRet = "" Then
                Return False
            End If

            Return True
        Catch ex As Exception
        End Try
    End Function

    Protected Sub lnkAssign_Click(sender As Object, e As System.EventArgs) Handles lnkAssign.Click
        Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
    End Sub


    ''' <summary>
    ''' Collects a project and all its descendants through ParentProjectID. It works breadth-first:
    ''' aryIDs serves as a queue and iStart points at the next ID whose children are fetched. It
    ''' returns a comma-separated list of quoted IDs; for a root P with children C1 and C2, where C1
    ''' has child G, the result is 'P','C1','C2','G'.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String

        Dim sSQL As String = String.Empty
        Dim sRet As String
        Dim rdr As IDataReader = Nothing


        Dim sAccount As String
        sAccount = pSelectedAccID.Trim
        Dim sb As New System.Text.StringBuilder
        Dim iStart As Integer
        Dim aryIDs As ArrayList


        iStart = 1
        aryIDs = New ArrayList
        aryIDs.Add(sAccount)
        sb.Append("'" & sAccount & "',")
        Try
            ' The loop ends once every ID added so far, including the ones found inside the loop,
            ' has been queried for children.
            While aryIDs.Count >= iStart
                sSQL = ("SELECT ProjectID from Project WHERE ParentProjectID = '") & Replace(CStr(aryIDs(iStart - 1)), "'", "''") & "';"
                rdr = gf_ExecuteReader(sSQL, Session("cnGlobal"))
                Do While rdr.Read()
                    aryIDs.Add(rdr("ProjectID"))
                    sb.Append("'" & rdr("ProjectID") & "',")
                Loop
                iStart = iStart + 1
                gp_CloseReader(rdr)
            End While
            ' The root is always appended, so the builder is never empty here, and removing the
            ' last character drops the trailing comma.
            If sb.Length Then
                sb = sb.Remove(sb.Length - 1, 1)
            End If
            sRet = sb.ToString
            Return sRet
        Catch ex As Exception
            ' On a failure the IDs gathered so far are still returned, with the trailing comma
            ' trimmed.
            Return sb.ToString.TrimEnd(","c)
        Finally
            gp_CloseReader(rdr)
        End Try
    End Function
    Protected Sub chkCumulativeData_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkCumulativeData.CheckedChanged
        fp_RefreshProjectTotals()
    End Sub

    ''' <summary>
    ''' Entering an invoice file name also ticks the invoice-type checkbox. Clearing the name leaves
    ''' the checkbox as it was.
    ''' </summary>
    Protected Sub txtInvFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInvFile.TextChanged

        If Not Me.txtInvFile.Text = ("") Then
            Me.ddInvType.Checked = True
        End If

    End Sub

    Protected Sub txtProjPhase_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjPhase.TextChanged
        ' A project cannot be its own phase parent. The entry is cleared and the phase flag
        ' unticked, so no self-reference is saved.
        If Me.lblID.Text = Me.txtProjPhase.Text Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','You can not assign phase to itself, please select the right Project'); </script>")
            Me.txtProjPhase.Text = ("")
            Me.chkProjectIsPhase.Checked = False
            Me.txtProjPhase.Focus()
        End If
    End Sub

    'Verify other numeric,date,money field.
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Try
            Dim iIndex As Int16
            For iIndex = 0 To txtOther.Length - 1

                If txtOther(iIndex).Text <> ("") Then
                    Select Case othertype(iIndex).ToUpper
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(iIndex).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Please enter a valid Numeric Value.'); </script>")
                                txtOther(iIndex).Focus()
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(iIndex).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Please enter a valid Date.'); </script>")
                                txtOther(iIndex).Focus()
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Currency input is parsed with NumberStyles.Currency under the
                                ' current culture, then rewritten as a currency-formatted string.
                                ' For example, "$1,234.50" parses to 1234.5 where "$" and "," are
                                ' the culture's symbols. Unparseable text is cleared rather than
                                ' focused.
                                txtOther(iIndex).Text = Convert.ToString(Double.Parse(txtOther(iIndex).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(iIndex).Text = Format(txtOther(iIndex).Text.Trim, "Currency")
                            Catch eTC As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Project_CusLabels_0") & "','Please enter a valid Currency Value. '); </script>")
                                txtOther(iIndex).Text = ("")
                                Return False
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch eEH As Exception
            Throw eEH
        End Try
    End Function

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub
    ''' <summary>
    ''' Reloads the totals, then saves the chosen date range as the user's
    ''' LAST_FILTER_PROJECT_ACCOUNT setting and in the session.
    ''' </summary>
    Private Sub fp_Refresh()
        'Get The Data
        fp_RefreshProjectTotals()
        Me.txtpnl.Text = 3
        Dim DateRangeFilterDisplay As String = ""
        ' A custom range saves its dates too, e.g. "Custom|01/01/2020|03/31/2020". A named range
        ' saves only its text.
        If String.Equals(ddDateRange.SelectedItem.Text, "Custom") Then
            DateRangeFilterDisplay = ddDateRange.SelectedItem.Text + "|" + txtFromDate.Text + "|" + txtToDate.Text
        Else
            DateRangeFilterDisplay = ddDateRange.SelectedItem.Text
        End If
        gf_WriteSettings(Session("cnGlobal"), "LAST_FILTER_PROJECT_ACCOUNT", DateRangeFilterDisplay, True, Session("gs_UserID").ToString())
        Session("LAST_FILTER_PROJECT_ACCOUNT") = DateRangeFilterDisplay
    End Sub


    Protected Sub LnkEmpProjFilters_Click(sender As Object, e As System.EventArgs) Handles lnkEmpProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtMangr")
    End Sub

    Protected Sub lnkClientFilters_Click(sender As Object, e As System.EventArgs) Handles lnkClientFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Client", Me.Page, "txtClientAjax")
    End Sub

    ''' <summary>
    ''' The four recurring contract types disable the billing schedule; every other type enables it.
    ''' The fee and settlement fields are then shown or hidden by type. The Hourly/Recurring branch
    ''' changes only the settlement fields, and the two Cost + branches change only the fee fields,
    ''' so controls a branch does not touch keep their earlier visibility.
    ''' </summary>
    Protected Sub cmbContractType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbContractType.SelectedIndexChanged
        'Specify billing schedule is enabled or not
        'when user select the oher than hourly project billing schedule will be disabled and vice-verca  
        If cmbContractType.SelectedValue = "Recurring" Then

            imgBillingSchedule.Enabled = False
        ElseIf cmbContractType.SelectedValue = "Recurring With Cap" Then
            imgBillingSchedule.Enabled = False
        ElseIf cmbContractType.SelectedValue = "Recurring + Expense" Then
            imgBillingSchedule.Enabled = False
        ElseIf cmbContractType.SelectedValue = "Recurring + Hourly" Then
            imgBillingSchedule.Enabled = False
        Else
            imgBillingSchedule.Enabled = True
        End If
        If cmbContractType.SelectedValue.ToString.ToUpper = "COST + FIXED FEE" Then

            lblPercent.Visible = False
            txtFixedFeePercentage.Visible = False
            lblFixedFee.Visible = True
            txtFixedFee.Visible = True
        ElseIf cmbContractType.SelectedValue.ToString.ToUpper = "COST + PERCENTAGE" Then
            txtFixedFee.Visible = False
            lblPercent.Visible = True
            lblFixedFee.Visible = True
            txtFixedFeePercentage.Visible = True

            'AccountTab - show the Settlement Amount field
        ElseIf cmbContractType.SelectedValue.ToString.ToUpper = "HOURLY" Or cmbContractType.SelectedValue.ToString.ToUpper = "RECURRING" Then

            txtProjectSettelementAmt.Visible = False
            lblProjSettelement.Visible = False
        Else

            lblPercent.Visible = False
            lblFixedFee.Visible = False
            txtFixedFee.Visible = False
            txtFixedFeePercentage.Visible = False

            txtProjectSettelementAmt.Visible = True
            lblProjSettelement.Visible = True

        End If

        ' Marks in a hidden field that the contract type was changed on this page.
        hdnContractTypeChanged.Value = "True"
        txtContractAmt.Focus()

    End Sub

    ''' <summary>
    ''' Moves to the previous project in the cached list, whose column 0 holds the project ID. The
    ''' index is decremented first, so stepping before row 0 disables the link and puts the index
    ''' back at 0. Any error is ignored, and totals are refreshed either way.
    ''' </summary>
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click

        lnkNext.Enabled = True
        lnkNew.Enabled = True
        Me.ViewState("rowIndex") = Me.ViewState("rowIndex") - 1
        Try
            If Not Session("TempTableProjectID") Is Nothing Then
                If Me.ViewState("rowIndex") >= 0 Then
                    fp_ProcessControlData(True, True, CType(Session("TempTableProjectID"), DataTable).Rows(Me.ViewState("rowIndex"))(0).ToString)

                    If Me.ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    Me.ViewState("rowIndex") = 0
                End If
            End If
            Me.ViewState("RowIndexForSelection") = (CInt(Me.ViewState("RowIndexForSelection")) - 1)
        Catch ex As Exception
        End Try

        fp_RefreshProjectTotals()

    End Sub

    ''' <summary>
    ''' Moves to the next project in the cached list. In "New" mode it redirects to the page for
    ''' that project instead of loading it in place, and skips the totals refresh. At or past the
    ''' last row the Next link is disabled, and an index that overran the list is stepped back.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click

        lnkPrevious.Enabled = True
        lnkNew.Enabled = True

        Me.ViewState("rowIndex") = Me.ViewState("rowIndex") + 1

        Try
            If Not Session("TempTableProjectID") Is Nothing Then
                If Me.ViewState("rowIndex") < CType(Session("TempTableProjectID"), DataTable).Rows.Count Then
                    If Session("ProjectMode") = "New" Then
                        Response.Redirect("ProjectEdit.aspx?ProjectID=" & CType(Session("TempTableProjectID"), DataTable).Rows(Me.ViewState("rowIndex"))(0).ToString & "&ProjectLevel=1 ")
                        Exit Sub
                    Else
                        fp_ProcessControlData(True, True, CType(Session("TempTableProjectID"), DataTable).Rows(Me.ViewState("rowIndex"))(0).ToString)

                        If Me.ViewState("rowIndex") >= CType(CType(Session("TempTableProjectID"), DataTable).Rows.Count - 1, Integer) Then
                            lnkNext.Enabled = False
                        End If
                    End If

                Else
                    lnkNext.Enabled = False
                    Me.ViewState("rowIndex") = Me.ViewState("rowIndex") - 1
                End If
            End If
            Me.ViewState("RowIndexForSelection") = (CInt(Me.ViewState("RowIndexForSelection")) + 1)
        Catch ex As Exception
        End Try

        fp_RefreshProjectTotals()

    End Sub

    Protected Sub txtMangr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMangr.TextChanged
        cmbContractType.Focus()
    End Sub



    ''' <summary>
    ''' Refills the project group list with active groups other than 'ALL', filtered by a substring
    ''' of the typed text. On JET the LIKE filter is always applied; an empty box gives '%%', which
    ''' matches every group. Other providers drop the filter when the box is empty.
    ''' </summary>
    Private Sub proFillLstGroup()
        Dim rdr As IDataReader = Nothing
        Dim sSQL As String = ""

        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSQL = "SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID " & " Like '%" & Replace(txtProjGrp.Text.Trim, "'", "''") & "%') ORDER BY PGID;"
        Else
            If txtProjGrp.Text <> ("") Then
                sSQL = "SELECT PGID AS PG FROM ProjectGroup WHERE PGID <> 'ALL' AND isInactive <> -1 AND (PGID " & " LIKE '%" & Replace(txtProjGrp.Text.Trim, "'", "''") & "%') ORDER BY PGID;"
            Else
                sSQL = "SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 ORDER BY PGID;"
            End If
        End If

        Try
            rdr = gf_ExecuteReader(sSQL, Session("cnGlobal"))
            ' The list is cleared only after the query succeeds, so a failed query leaves the old
            ' items shown.
            lstGroups.Items.Clear()

            Do While rdr.Read
                Me.lstGroups.Items.Add(rdr("PG"))
            Loop
            gp_CloseReader(rdr)

        Catch eEH As Exception
            gp_ExceptionHandler(eEH)
        Finally
            gp_CloseReader(rdr)
        End Try
    End Sub

End Class
