Imports System.Drawing.Color
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
''' <summary>
''' Statements page. It gathers invoice-date, client, project, manager, group, balance, aging,
''' status and exclusion filters. PrvPrnReport turns them into a Crystal record-selection formula
''' and either previews one statement or hands the formula back. ff_MakeSQLforClientList converts
''' that formula into SQL listing the clients that fp_EmailStatements mails one statement each.
''' Picker choices live in Session("fDs_Filters"): tables _SelectItem1 to _SelectItem5 hold the
''' picker lists with a Sel column, and _SelectItem10/_SelectItem11 hold member IDs derived from
''' chosen client/project groups.
''' </summary>
Public Class Billing_Statements
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only when the ReportsPath setting is blank, to the application root plus "Reports".
    ''' Every other method reads the folder from Session("ReportsPath").
    ''' </summary>
    Private gs_ReportDir As String = ""

    Private fDs_Filters As New DataSet

    ''' <summary>
    ''' Raised while the date-shortcut handlers write computed dates into the From/To boxes, and
    ''' lowered right after.
    ''' </summary>
    Private fb_SkipDDChange As Boolean

    ''' <summary>
    ''' Page Load event.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") must equal the current ASP.NET session ID. In a fresh session it is
        ' Nothing, so the comparison fails, the expiry message is written and the response ends
        ' before any control is touched.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The reports folder is read from settings once per session and cached; later requests
        ' reuse Session("ReportsPath").
        If (Session("ReportsPath") Is Nothing) Then
            Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", CStr(System.Web.HttpContext.Current.Session("gs_SettingPath")))
        End If
        ' A blank setting falls back to the folder "Reports" under the application's physical
        ' root; AppDomainAppPath already ends with a separator, so the two are joined directly.
        If Session("ReportsPath") = "" Then ' ReportsPath can not be blank.
            Dim ls_DefaultPath As String
            ls_DefaultPath = System.Web.HttpRuntime.AppDomainAppPath()
            gs_ReportDir = ls_DefaultPath & "Reports"
            Session("ReportsPath") = gs_ReportDir
        End If


        ' First request only. Security runs first because it may end the response. Each change
        ' handler is then called with Nothing arguments so the Enabled states of dependent
        ' controls match the initial selections. Custom labels are applied last, once, because the
        ' replaced texts then persist across postbacks.
        If Not Page.IsPostBack Then
            fp_SetSecurity()
            fp_GetDisplaySettings()
            fp_ShowHideControls(btnBasic)
            InvoiceDateFilters_SelectedIndexChanged(Nothing, Nothing)
            StatementType_SelectedIndexChanged(Nothing, Nothing)
            Basic_AllClients_SelectedIndexChanged(Nothing, Nothing)
            Basic_AllProjects_SelectedIndexChanged(Nothing, Nothing)
            Basic_AllManagers_SelectedIndexChanged(Nothing, Nothing)
            Groups_AllClients_SelectedIndexChanged(Nothing, Nothing)
            Groups_AllProjects_SelectedIndexChanged(Nothing, Nothing)
            chkExclude_CheckedChanged(Nothing, Nothing)
            cmbDateShortCuts1_SelectedIndexChanged(Nothing, Nothing)
            fp_StatementTemplates()
            fp_SetCustomLabels()
            ' The popup's query string names cmbTemplates as its target box and limits the listing
            ' to .rpt files under Reports with relative paths; cmbTemplates_TextChanged then
            ' validates whatever path arrives.
            cmdBrowseReports.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../FolderList.aspx?frm=Statements&txtBox=cmbTemplates&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            ' The client gets the culture's short date pattern in lower case with a four-digit
            ' year shortened, e.g. "M/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
        Else
            ' Hidden field set to 1 on every postback so client script can tell a postback
            ' response from the first render.
            postback.Value = 1
        End If
    End Sub

    ''' <summary>
    ''' Shows the saved statement message (setting MESSAGE_RTF) as plain text through CRTF2Text. An
    ''' empty setting leaves the box as designed. lnkClose_Click writes the box back under the same
    ''' key.
    ''' </summary>
    Private Sub fp_GetDisplaySettings()
        Dim ls_DefaultValue As String
        ls_DefaultValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MESSAGE_RTF", "", False, "")
        If ls_DefaultValue <> "" Then
            txtMessageonStatement.Text = CRTF2Text(ls_DefaultValue)
        End If
    End Sub

    ''' <summary>
    ''' Emails one statement per client matched by the filters. pMailTo picks the recipient:
    ''' "Client" and "No Preview" look up ClientEmail, "Client Manager" looks up EmpEmail of the
    ''' client's employee, and "Other" does no lookup, so the recipient stays blank. Any exception
    ''' goes to gp_ExceptionHandler and ends the run.
    ''' </summary>
    Private Sub fp_EmailStatements(ByRef pMailTo As String)
        Dim ls_NoPreview As Boolean
        Dim ldt_Clients As DataTable
        Dim ls_SQL As String = ""
        Dim ls_EmailSQL As String = ""
        Dim ls_AddSQLCallFromButtons As String = ""
        Dim ls_MessageOnStatement As String = ""

        Dim ls_EmailTo As String = ""
        Dim ls_FileToEmail As String = ""
        Dim ls_CleanFileName As String
        Dim ls_HeadText As String = ""
        Dim li_sectionnum As Integer = 0
        Dim li_EmailCount As Integer
        Dim ls_Value As String = ""
        Dim ldt_DateFrom As Date
        Dim ldt_DateTo As Date

        Dim ls_Error As String
        Dim ls_TempMessage As String
        Dim lrow_Client As DataRow
        Dim ls_MainSQL As String
        'reports
        Dim arrparamFields(10) As String    'this is for reports
        Dim arrparamValues(10) As String    'this is for reports
        Dim ls_GroupSelection As String = ""

        Try
            ' Returns the client-list SQL. Through the ByRef arguments it also returns the Crystal
            ' formula used to restrict each emailed report, the balance group-selection formula,
            ' and the From/To dates (Nothing when unused).
            ls_SQL = ff_MakeSQLforClientList(ls_AddSQLCallFromButtons, ls_GroupSelection, ldt_DateFrom, ldt_DateTo)
            ' A formula with no "{" has no Crystal field left, for example when every picker
            ' clause became (1=1). It is dropped, so only the per-client clause restricts each
            ' report.
            If ls_AddSQLCallFromButtons <> "" Then
                If ls_AddSQLCallFromButtons.Contains("{") = False Then
                    ls_AddSQLCallFromButtons = ""
                End If
            End If

            ' Subject suffix. With no dates it reads up to today. With only a To date (the "up to"
            ' option) it reads up to the statement date box. With a range it reads From To. All
            ' dates go through MakeUSDATE.
            If ldt_DateFrom = Nothing AndAlso ldt_DateTo = Nothing Then
                ls_HeadText = " [Date Range: Upto " & MakeUSDATE(Today, False) & "]"
            ElseIf ldt_DateFrom = Nothing Then
                ls_HeadText = " [Date Range: Upto " & MakeUSDATE(cmbStatDate.Text.Trim, False) & "]"
            Else
                ls_HeadText = " [Date Range: " & MakeUSDATE(dateFrom1.Text.Trim, False) & " To " & MakeUSDATE(dateTo1.Text.Trim, False) & "]"
            End If

            ' Only "No Preview" sends without showing a window; every other mode previews each
            ' message.
            Select Case pMailTo.ToUpper
                Case "NO PREVIEW" : ls_NoPreview = True
                Case Else : ls_NoPreview = False
            End Select

            Select Case pMailTo.ToUpper
                ' @PARAM is replaced per client with the client ID, with single quotes doubled.
                Case "CLIENT", "NO PREVIEW" : ls_EmailSQL = "SELECT ClientEmail FROM Client WHERE ClientID='@PARAM';"
                Case "CLIENT MANAGER" : ls_EmailSQL = "SELECT EmpEmail FROM Employee INNER JOIN Client ON Employee.EmployeeID=Client.EmployeeID WHERE ClientID='@PARAM';"
            End Select

            ' Item 0 and item 1 use the built-in by-client and by-project files under Billing; the
            ' third option uses the custom template. With no template chosen, the first grid row's
            ' text is copied into cmbTemplates and ls_FileToEmail stays empty for this run.
            ' Otherwise the "Add" path set by the grid or by fp_AddStatementTemplate wins over the
            ' "Default" path.
            If (StatementType.Items(0).Selected = True) Then
                ls_FileToEmail = Session("ReportsPath") & "\Billing" & "\" & "Statement(by client).rpt"

            ElseIf (StatementType.Items(1).Selected = True) Then
                ls_FileToEmail = Session("ReportsPath") & "\Billing" & "\" & "Statement(by project).rpt"

            ElseIf (cmbTemplates.Text = "") Then

                cmbTemplates.Text = gridStatementTypes.Items(0).Cells(1).Text
            ElseIf (ViewState("ls_ReportFilePath_Add") = Nothing) Then

                ls_FileToEmail = CStr(ViewState("ls_ReportFilePath_Default"))
            Else

                ls_FileToEmail = CStr(ViewState("ls_ReportFilePath_Add"))
            End If
            ' ff_MakeSQLforClientList returns Nothing only after its exception handler ran, and VB
            ' compares Nothing equal to "", so nothing is sent in that case.
            If ls_SQL <> "" Then
                ldt_Clients = New DataTable
                ldt_Clients = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, True)
                If ldt_Clients.Rows.Count > 0 Then
                    For Each lrow_Client In ldt_Clients.Rows
                        ls_EmailTo = ""

                        ' li_EmailCount counts the clients whose message opens a window. Once it
                        ' reaches ten, the next client of any kind shows the limit alert and ends
                        ' the loop, so later clients receive nothing. Example: with "Client" mode
                        ' and 15 matching clients, 10 messages open and the 11th client triggers
                        ' the alert.
                        If (li_EmailCount <> 10) Then
                            If pMailTo.ToUpper <> "OTHER" Then
                                ls_EmailTo = gf_ExecuteQueryScalar(ls_EmailSQL.Replace("@PARAM", CStr(lrow_Client.Item(0) & "").Replace("'", "''")), CType(Session("cnGlobal"), OleDbConnection))
                            End If
                            ' Each report is limited to the current client. The client clause is
                            ' ANDed onto the remaining Crystal formula when one exists. Example:
                            ' formula "(ucase({Client.Status})='ACTIVE')" and client C7 give
                            ' "(ucase({Client.Status})='ACTIVE') AND {Client.ClientID}='C7'".
                            If ls_AddSQLCallFromButtons <> "" Then    ' see where clause
                                ls_MainSQL = ls_AddSQLCallFromButtons & " AND {Client.ClientID}='" & lrow_Client.Item(0) & "" & "'"
                            Else
                                ls_MainSQL = ls_AddSQLCallFromButtons & "{Client.ClientID}='" & lrow_Client.Item(0) & "" & "'"
                            End If 'where clause

                            ' The recipient, two tabs, then the subject form the single mail
                            ' string handed to gp_PrintReportNET. Example: "<address>" + Tab + Tab
                            ' + "Statement for C7 [Date Range: Upto …]". With "Other" the string
                            ' starts with the two tabs.
                            ls_Value = ls_EmailTo

                            ls_Value &= vbTab & vbTab
                            ls_Value = ls_Value & "Statement for " & lrow_Client.Item(0) & "" & ls_HeadText

                            ' The message is passed quoted, with CR LF pairs removed, and the
                            ' section number argument becomes 1. PrvPrnReport prepares it the same
                            ' way. The values are identical for every client.
                            If txtMessageonStatement.Text.Trim <> "" Then ' message on statement
                                arrparamFields(0) = "MESSAGE_ON_STATEMENT"
                                ls_TempMessage = txtMessageonStatement.Text.Trim
                                ls_TempMessage = """" + ls_TempMessage + """"
                                arrparamValues(0) = ls_TempMessage.Replace(vbCrLf, "")
                                li_sectionnum = 1
                            End If
                            ls_CleanFileName = ""
                            ' Cleaned name of the report file; unlike PrvPrnReport, it is not used
                            ' after this call.
                            ls_CleanFileName = gf_CleanReportFilePathName(ls_FileToEmail)
                            ls_Error = gp_PrintReportNET("EMAIL", ls_FileToEmail, ls_MainSQL, li_sectionnum, arrparamFields, arrparamValues, ls_Value, _
                                    True, "", False, Nothing, ls_GroupSelection, ls_NoPreview, False, "", Nothing, "", "", True)
                            ' A client is not counted only when it is sent silently to a known
                            ' address.
                            If Not (ls_NoPreview = True AndAlso ls_EmailTo <> "") Then
                                li_EmailCount += 1
                            End If
                        Else
                            Dim ls_EmailSWError As String = ""
                            ls_EmailSWError = "There is a limit of 10 email windows that can be opened concurrently in the application." & "\n"
                            ls_EmailSWError &= "To overcome this limitation, ensure that the option 'Send without preview' is checked and all " & Session("Client_CustomLabel") & "'s have an associated email address."
                            Alert.Show(ls_EmailSWError, "", False, "", "Alert Panel")
                            Exit For
                        End If
                    Next
                Else
                    ' The query ran but matched no client.
                    Alert.Show("No " & Session("Client_CustomLabel") & "(s) were found based on the selected filter(s)." & "\n" & _
                               "Please change the filters and try again.", "", False, "", "Alert Panel")
                End If
            End If


        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds SQL that lists the client IDs to email. PrvPrnReport supplies the Crystal formula.
    ''' Placeholders {?PARAM1} to {?PARAM5} become OR lists of checked IDs, braces are dropped,
    ''' square brackets become parentheses, Crystal date literals become provider date literals, and
    ''' the result is wrapped in a SELECT DISTINCT over TransactionTable joined to Project and
    ''' Client. pReportSelString returns the formula with each expanded placeholder clause replaced
    ''' by (1=1), for use as the per-report selection.
    ''' </summary>
    Private Function ff_MakeSQLforClientList(ByRef pReportSelString As String, ByRef pGroupSelec As String, ByRef pDateFrom As Date, ByRef pDateTo As Date) As String

        Dim ls_ReportSelString As String
        Dim ls_AddSQLCallFromButtons As String
        Dim ls_Aging As String = ""
        Dim Aging As Boolean = False
        Dim BalanceCheck As Boolean = False

        Dim ldt_FromDate As Date
        Dim ldt_ToDate As Date
        'flags for operator BETWEEN
        Dim lb_FirstDateFound As Boolean
        Dim lb_SecondDateFound As Boolean

        Dim ls_TempFilter As String
        Dim lrow_Values() As DataRow

        Dim ls_SQLFromDateALL As String
        Dim ls_SQLToDateALL As String
        Dim ls_FilterStr As String

        Dim lrow_ClientFilters As DataRow
        Dim lrow_ProjectFilters As DataRow
        Dim lrow_ManagerFilters As DataRow
        Dim lrow_GroupFilters As DataRow
        Dim lrow_ProjectGroupFilters As DataRow

        Try
            ' Filter-only call. PrvPrnReport validates the dates and returns the formula, the
            ' From/To dates and the balance group formula without printing anything.
            PrvPrnReport("", True, ls_ReportSelString, ldt_FromDate, ldt_ToDate, pGroupSelec)         ' get filter(s) string for reports
            pDateFrom = ldt_FromDate
            pDateTo = ldt_ToDate

            pReportSelString = ls_ReportSelString
            ' A zero threshold counts as no balance filter, so BalanceCheck stays False and no
            ' grouped query is built for it.
            If chkBalanceCheck.Checked = True Then
                If CDec(txtBalance.Text) <> 0 Then 'Test whether balance value is 0 so as not to reset it
                    BalanceCheck = True
                End If
            End If
            If ls_ReportSelString <> "" Then 'defined by user
                'Check Filter for Clients
                '==============================================================
                If ls_ReportSelString.Contains("IN {?PARAM1}") And Not Session("fDs_Filters") Is Nothing Then

                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1").Rows.Count > 0 Then
                        lrow_Values = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1").Select("SEL <> 0")
                        If lrow_Values.Length > 0 Then

                            For Each lrow_ClientFilters In lrow_Values
                                ls_TempFilter = ls_TempFilter & "TransactionTable.ClientID='" & gf_CleanString(lrow_ClientFilters.Item(0).ToString) & "' OR "
                            Next
                            ' Cuts the trailing " OR " left after the last item.
                            ls_TempFilter = ls_TempFilter.Remove(ls_TempFilter.LastIndexOf(" OR "))
                            ls_ReportSelString = ls_ReportSelString.Replace("{TransactionTable.ClientID} IN {?PARAM1}", ls_TempFilter)
                            ' The returned formula matches only the parenthesised form
                            ' PrvPrnReport writes, "({field} IN {?PARAMn})".
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ClientID} IN {?PARAM1})", "(1=1)")
                        End If
                    End If
                End If
                ' Projects, from picker table _SelectItem2.
                If ls_ReportSelString.Contains("IN {?PARAM2}") And Not Session("fDs_Filters") Is Nothing Then

                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2").Rows.Count > 0 Then
                        lrow_Values = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2").Select("SEL <> 0")
                        If lrow_Values.Length > 0 Then
                            ls_TempFilter = ""
                            For Each lrow_ProjectFilters In lrow_Values
                                ls_TempFilter = ls_TempFilter & "TransactionTable.ProjectID='" & gf_CleanString(lrow_ProjectFilters.Item(0).ToString) & "' OR "
                            Next
                            ls_TempFilter = ls_TempFilter.Remove(ls_TempFilter.LastIndexOf(" OR "))
                            ls_ReportSelString = ls_ReportSelString.Replace("{TransactionTable.ProjectID} IN {?PARAM2}", ls_TempFilter)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ProjectID} IN {?PARAM2})", "(1=1)")
                        End If
                    End If
                End If
                'Check Filter for Project Mangers
                '==============================================================
                If ls_ReportSelString.Contains("IN {?PARAM3}") And Not Session("fDs_Filters") Is Nothing Then

                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3").Rows.Count > 0 Then
                        lrow_Values = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3").Select("SEL <> 0")
                        If lrow_Values.Length > 0 Then
                            ls_TempFilter = ""
                            For Each lrow_ManagerFilters In lrow_Values
                                ls_TempFilter = ls_TempFilter & "Project.EmployeeID='" & gf_CleanString(lrow_ManagerFilters.Item(0).ToString) & "' OR "
                            Next
                            ls_TempFilter = ls_TempFilter.Remove(ls_TempFilter.LastIndexOf(" OR "))
                            ls_ReportSelString = ls_ReportSelString.Replace("{Project.EmployeeID} IN {?PARAM3}", ls_TempFilter)
                            pReportSelString = pReportSelString.Replace("({Project.EmployeeID} IN {?PARAM3})", "(1=1)")
                        End If
                    End If
                End If


                'Check Filter for Client Group Mangers
                '==============================================================
                If ls_ReportSelString.Contains("IN {?PARAM4}") And Not Session("fDs_Filters") Is Nothing Then

                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10").Rows.Count > 0 Then
                        lrow_Values = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10").Select("SEL <> 0")
                        If lrow_Values.Length > 0 Then
                            ls_TempFilter = ""
                            For Each lrow_GroupFilters In lrow_Values
                                ls_TempFilter = ls_TempFilter & "TransactionTable.ClientID='" & gf_CleanString(lrow_GroupFilters.Item(0).ToString) & "' OR "
                            Next
                            ls_TempFilter = ls_TempFilter.Remove(ls_TempFilter.LastIndexOf(" OR "))
                            ls_ReportSelString = ls_ReportSelString.Replace("{TransactionTable.ClientID} IN {?PARAM4}", ls_TempFilter)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ClientID} IN {?PARAM4})", "(1=1)")
                        End If
                    End If
                End If

                'Check Filter for Project Group Mangers
                '==============================================================
                If ls_ReportSelString.Contains("IN {?PARAM5}") And Not Session("fDs_Filters") Is Nothing Then

                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11").Rows.Count > 0 Then
                        lrow_Values = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11").Select("SEL <> 0")
                        If lrow_Values.Length > 0 Then
                            ls_TempFilter = ""
                            For Each lrow_ProjectGroupFilters In lrow_Values
                                ls_TempFilter = ls_TempFilter & "TransactionTable.ProjectID='" & gf_CleanString(lrow_ProjectGroupFilters.Item(0).ToString) & "' OR "
                            Next
                            ls_TempFilter = ls_TempFilter.Remove(ls_TempFilter.LastIndexOf(" OR "))
                            ls_ReportSelString = ls_ReportSelString.Replace("{TransactionTable.ProjectID} IN {?PARAM5}", ls_TempFilter)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ProjectID} IN {?PARAM5})", "(1=1)")
                        End If
                    End If
                End If

                ls_ReportSelString = ls_ReportSelString.Replace("{", "") 'because javascript environment does not reckong '{}' respectively.
                ls_ReportSelString = ls_ReportSelString.Replace("}", "")
                ls_ReportSelString = ls_ReportSelString.Replace("[", "(") 'because javascript environment does not reckong '[]' respectively.
                ls_ReportSelString = ls_ReportSelString.Replace("]", ")")
                ' fp_CrystalDate rebuilds the exact "(Date(yyyy,MM,dd) )" text that PrvPrnReport
                ' emitted, so it can be found and swapped. Jet gets a #…# literal and other
                ' providers a quoted literal, both formatted by MakeUSDATE.
                If ldt_FromDate <> Nothing Then
                    ls_SQLFromDateALL = fp_CrystalDate(ldt_FromDate)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_ReportSelString = ls_ReportSelString.Replace(ls_SQLFromDateALL, "#" & MakeUSDATE(ldt_FromDate.ToString, False) & "#")
                    Else
                        ls_ReportSelString = ls_ReportSelString.Replace(ls_SQLFromDateALL, "'" & MakeUSDATE(ldt_FromDate.ToString, False) & "'")
                    End If
                End If
                ' Same swap for the upper bound; with the "up to" option only this one is present.
                If ldt_ToDate <> Nothing Then
                    ls_SQLToDateALL = (fp_CrystalDate(ldt_ToDate))
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_ReportSelString = ls_ReportSelString.Replace(ls_SQLToDateALL, "#" & MakeUSDATE(ldt_ToDate.ToString, False) & "#")
                    Else
                        ls_ReportSelString = ls_ReportSelString.Replace(ls_SQLToDateALL, "'" & MakeUSDATE(ldt_ToDate.ToString, False) & "'")
                    End If
                End If

                ' For non-Jet providers, Crystal ucase( becomes upper(. The exclusion clause "IN
                ' (…) = False" becomes "NOT IN (…)", with "= False" removed and double quotes
                ' turned into single quotes. Example: (TransactionTable.ClientID IN ("A", "B")) =
                ' False becomes (TransactionTable.ClientID NOT IN ('A', 'B')). These last two
                ' replacements act on the whole string.
                If UCase(Session("gs_DataProvider")) <> "JET" Then
                    If ls_ReportSelString.ToUpper.Contains("UCASE(") Then
                        ls_ReportSelString = ls_ReportSelString.Replace("ucase(", "upper(")
                    End If
                    If ls_ReportSelString.Contains("TransactionTable.ClientID IN (") Then
                        ls_ReportSelString = ls_ReportSelString.Replace("TransactionTable.ClientID IN (", "TransactionTable.ClientID NOT IN (")
                        ls_ReportSelString = ls_ReportSelString.Replace("TransactionTable.ClientID IN (", "TransactionTable.ClientID NOT IN (")
                        ls_ReportSelString = ls_ReportSelString.Replace(" = False", "")
                        ls_ReportSelString = ls_ReportSelString.Replace("""", "'")
                    End If
                End If
                ' Without aging the filter becomes a WHERE clause. The plain distinct-client
                ' SELECT is added here only when no balance test applies, because the balance
                ' branch below wraps the string itself.
                If Not ls_ReportSelString.Contains("@Age >") Then
                    If ls_ReportSelString <> "" Then ls_ReportSelString = " WHERE " & ls_ReportSelString
                    If BalanceCheck = False Then
                        ls_ReportSelString = "SELECT DISTINCT TransactionTable.ClientID FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  " & ls_ReportSelString
                    End If
                Else
                    ' The Crystal @Age formula has no SQL column, so its clause is neutralised to
                    ' (1=1). It is replaced by a HAVING test per invoice: still owing and at least
                    ' the aging value in days old. Example: aging 30 turns "(@Age > 30 )" into
                    ' "(1=1)". The match needs the exact "(@Age > n )" text PrvPrnReport wrote,
                    ' with n formatted the same way.
                    If ls_ReportSelString.Contains("(@Age > " & CDec(txtAging.Text) & " )") Then ls_ReportSelString = ls_ReportSelString.Replace("(@Age > " & CDec(txtAging.Text) & " )", "(1=1)")
                    If ls_ReportSelString <> "" Then ls_ReportSelString = " WHERE " & ls_ReportSelString
                    ' Note: IF In case of aging, even if the user selects by grup, the group wont be added
                    ls_ReportSelString = "SELECT DISTINCT MAX(TransactionTable.ClientID) FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  " & ls_ReportSelString & " GROUP BY TransactionInvNum,TransactionTable.ClientID "

                    ' Grouping by invoice and client gives one row per invoice, and DISTINCT over
                    ' MAX(ClientID) collapses these to one row per client. Jet uses DATE() and
                    ' ISNULL(expr); other providers use GETDATE() and IS NULL on the applied sum.
                    If UCase(Session("gs_DataProvider")) = "JET" Then

                        ls_AddSQLCallFromButtons = "HAVING (ISNULL(sum(TransactionInvBillAmt)-sum(TransactionPayAmtApplied)) Or sum(TransactionInvBillAmt)-sum(TransactionPayAmtApplied)>0) And max(DATE()-Invoicedate)>=" & CDbl(txtAging.Text)
                    Else
                        ls_AddSQLCallFromButtons = "HAVING ((sum(TransactionInvBillAmt) > 0) AND (sum(TransactionPayAmtApplied) IS NULL)) Or (sum(TransactionInvBillAmt)-sum(TransactionPayAmtApplied)>0) And max(GETDATE()-Invoicedate)>=" & CDbl(txtAging.Text)
                    End If

                    Aging = True

                End If
            Else
                ' With no formula at all, every client that has transactions is listed.
                If BalanceCheck = False Then
                    'Following is spectacularly strange SQL string designed just for GROUPS, not for filters, so exact SQL string did not find
                    ls_ReportSelString = "SELECT DISTINCT TransactionTable.ClientID FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  "
                End If
            End If

            ' Balance threshold. With aging it is ANDed onto the HAVING already built. Otherwise
            ' the WHERE part (possibly empty) is wrapped in the grouped SELECT and a new HAVING
            ' starts. Example: threshold 100 appends "(SUM(TransactionTable.TransactionInvBillAmt)
            ' - SUM(TransactionTable.TransactionPayAmtApplied) > 100)", keeping clients with at
            ' least one invoice owing more than 100.
            If BalanceCheck = True Then
                If Aging = True Then
                    ls_AddSQLCallFromButtons = ls_AddSQLCallFromButtons & " AND "
                Else
                    ls_ReportSelString = "SELECT DISTINCT MAX(TransactionTable.ClientID) FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  " & ls_ReportSelString & " GROUP BY TransactionInvNum,TransactionTable.ClientID "
                    ls_AddSQLCallFromButtons = ls_AddSQLCallFromButtons & "HAVING"
                End If

                ls_AddSQLCallFromButtons = ls_AddSQLCallFromButtons & "(SUM(TransactionTable.TransactionInvBillAmt) - SUM(TransactionTable.TransactionPayAmtApplied) > " & CDbl(txtBalance.Text) & ")"
            End If

            ' Grouped queries end with GROUP BY, so appending the HAVING text completes them. In
            ' the plain case the suffix is Nothing and adds nothing.
            ff_MakeSQLforClientList = ls_ReportSelString & ls_AddSQLCallFromButtons
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a Crystal date literal in the same shape PrvPrnReport writes, so the text can be
    ''' searched for. Example: year Y, month 3, day 5 gives "(Date(Y,03,05) )". Month and day are
    ''' zero-padded. On an exception the untyped result stays Nothing.
    ''' </summary>
    Private Function fp_CrystalDate(ByVal pDate As Date)
        Try
            '///THIS FUNCTIONS PRODUCES ONLY USA DATE FORMAT
            fp_CrystalDate = "(Date(" & Format(pDate, "yyyy,MM,dd") & ") )"
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Runs on first load. The supervisor user, or disabled security, skips every check. Without
    ''' MainSecurity_BR the response ends with the permission message. Otherwise it sets
    ''' ViewState("giSTMT_SkipEmployeeControl"), which the project picker reads to decide whether to
    ''' list only projects linked to the user.
    ''' </summary>
    Private Sub fp_SetSecurity()

        If Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Or Session("gb_SecurityOn") = False Then
            Exit Sub
        End If

        ' Test for security permission
        If CBool(Session("MainSecurity_BR")) = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Test If login has access to all employees things


        Try
            'If the product has only type as Budgets in it then all employees will appear in the filter, so there is
            ' no situation in which 'just my records option should be allowed'
            'Also keeping things disabled those have only licenced for Basic product.
            If gs_ProdFlavor = "BAS" Or gs_ProdFlavor = "LITE" Then
                Me.ViewState("giSTMT_SkipEmployeeControl") = True
                Exit Sub
            End If
            ' now test the Employee only control/ 'just my records option'.. 
            If gf_GetSingleSecuritySetting(SecurityModuleID.StandardReports, 12) = True Then
                Me.ViewState("giSTMT_SkipEmployeeControl") = True
            Else
                Me.ViewState("giSTMT_SkipEmployeeControl") = False
            End If
        Catch ex As Exception
            Me.ViewState("giSTMT_SkipEmployeeControl") = True
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the words "Client" and "Project" in option, list and checkbox texts with the
    ''' session's custom labels; every occurrence in each text is replaced.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        StatementType.Items(0).Text = StatementType.Items(0).Text.Replace("Client", Session("Client_CustomLabel"))
        Basic_AllClients.Items(0).Text = Basic_AllClients.Items(0).Text.Replace("Client", Session("Client_CustomLabel"))
        ChkActiveClients.Text = ChkActiveClients.Text.Replace("Client", Session("Client_CustomLabel"))
        ChkInActiveClients.Text = ChkInActiveClients.Text.Replace("Client", Session("Client_CustomLabel"))

        StatementType.Items(1).Text = StatementType.Items(1).Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        Basic_AllProjects.Items(0).Text = Basic_AllProjects.Items(0).Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        ChkActiveProjects.Text = ChkActiveProjects.Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        ChkInActiveProjects.Text = ChkInActiveProjects.Text.Replace("Project", Session("gs_Project_CusLabels_0"))

        Groups_AllClients.Items(0).Text = Groups_AllClients.Items(0).Text.Replace("Client", Session("Client_CustomLabel"))
        Groups_AllProjects.Items(0).Text = Groups_AllProjects.Items(0).Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        chkExclude.Text = chkExclude.Text.Replace("Client", Session("Client_CustomLabel"))
    End Sub

    ''' <summary>
    ''' Builds the template grid. It starts with five built-in Billing reports (friendly name, file
    ''' name), then adds report paths stored in BQSTable under the listed ParamNames or any
    ''' REPORTS_CUSTOM_STATEMENT entry. The table is kept in view state so fp_AddStatementTemplate
    ''' and fp_CheckStatementReportCompatibility can extend and search it.
    ''' </summary>
    Private Sub fp_StatementTemplates()
        Dim ldr_templates As DataRow
        Dim vFlag As Boolean
        Dim ldt_templates As DataTable
        Dim li_i As Short

        Dim current As Integer
        Dim ls_StateReportPath As String = ""
        Dim ldr_tempStatements As DataTable = New DataTable
        ldr_tempStatements.Columns.Add("FriendlyName")
        ldr_tempStatements.Columns.Add("FileName")

        Dim ls_Count As String
        Dim li_j As Integer
        Dim ls_SQL As String
        Dim li_Count As Short

        Dim gridRows(4, 1) As String
        gridRows(0, 0) = "Project Statement - Outstanding Invoices"
        gridRows(0, 1) = "Statement(by project).rpt"
        gridRows(1, 0) = "Project Statement - Full Detail"
        gridRows(1, 1) = "Statement(by project) Complete.rpt"
        gridRows(2, 0) = "Outstanding Invoices by Project"
        gridRows(2, 1) = "Statement(by client).rpt"
        gridRows(3, 0) = "Client Statement by Project - Full Detail"
        gridRows(3, 1) = "Statement(by client) Complete.rpt"
        gridRows(4, 0) = "Client Statement - Full Detail"
        gridRows(4, 1) = "Statement(detail).rpt"

        For li_i = 0 To gridRows.GetUpperBound(0)
            ldr_templates = ldr_tempStatements.NewRow()
            ldr_templates(0) = gridRows(li_i, 0)
            ldr_templates(1) = gridRows(li_i, 1)
            ldr_tempStatements.Rows.Add(ldr_templates)
        Next

        ldt_templates = New DataTable
        ls_SQL = "SELECT ParamName,ParamValue FROM BQSTable WHERE "
        ls_SQL &= "ParamName='REPORTS_HOURLYST' OR "
        ls_SQL &= "ParamName='REPORTS_MANUALST' OR "
        ls_SQL &= "ParamName='REPORTS_MARKETINGST' OR "
        ls_SQL &= "ParamName='REPORTS_OVERHEADST' OR "
        ls_SQL &= "ParamName='REPORTS_PERCENTAGEST' OR "
        ls_SQL &= "ParamName='REPORTS_RECURRINGST' OR "
        ls_SQL &= "ParamName='REPORTS_RNTEST' OR "
        ls_SQL &= "ParamName='REPORTS_FIXEDST' OR "
        ls_SQL &= "ParamName='REPORTS_HNTEST' OR "
        ls_SQL &= "ParamName LIKE 'REPORTS_CUSTOM_STATEMENT%'"

        ldt_templates = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 0, 0, True)

        ' A stored path is skipped when its file name (text after the last backslash) equals a
        ' FileName already in the table. Otherwise a row is added showing the file name and
        ' keeping the full path. Example: a stored "…\Billing\Statement(detail).rpt" matches a
        ' built-in row and is skipped; "…\Mine.rpt" adds the row ("Mine.rpt", full path).
        For li_i = 0 To ldt_templates.Rows.Count - 1
            '///Code is written to verify that the file name do not repeat. Same file has different path
            For li_j = 0 To ldr_tempStatements.Rows.Count - 1
                vFlag = False
                If (ldt_templates.Rows(li_i)(1).ToString.Substring((ldt_templates.Rows(li_i)(1).ToString.LastIndexOf("\") + 1))) = ldr_tempStatements.Rows(li_j)(1) Then
                    vFlag = True
                    Exit For

                End If
            Next
            If vFlag = False Then
                ldr_templates = ldr_tempStatements.NewRow()
                ldr_templates(0) = ldt_templates.Rows(li_i)(1).ToString.Substring((ldt_templates.Rows(li_i)(1).ToString.LastIndexOf("\") + 1))
                ldr_templates(1) = ldt_templates.Rows(li_i)(1).ToString
                ldr_tempStatements.Rows.Add(ldr_templates)
            End If
        Next
        ' The default path is the Billing folder itself; gridStatementTypes_SelectedIndexChanged
        ' replaces it with a file path once a row is picked.
        ViewState("dtTemp_Statements") = ldr_tempStatements
        ls_StateReportPath = Session("ReportsPath") & "\Billing"
        ViewState("ls_ReportFilePath_Default") = ls_StateReportPath
        gridStatementTypes.DataSource = ldr_tempStatements
        gridStatementTypes.DataBind()
    End Sub

    ''' <summary>
    ''' Switches between the Basic filters (pickers 1 to 3: clients, projects, managers) and the
    ''' Groups filters (pickers 4 and 5) by the sender LinkButton's text; any text other than
    ''' "Basic" shows Groups. Hidden controls keep their selections, and PrvPrnReport reads both
    ''' sets whichever is visible. The picker panel is closed either way.
    ''' </summary>
    Public Sub fp_ShowHideControls(Optional ByVal sender As Object = "")
        If CType(sender, LinkButton).Text = "Basic" Then
            Groups_AllClients.Visible = False
            txtDiscrete4.Visible = False
            imgtxtDiscrete4.Visible = False
            Groups_AllProjects.Visible = False
            txtDiscrete5.Visible = False
            imgtxtDiscrete5.Visible = False

            Basic_AllClients.Visible = True
            txtDiscrete1.Visible = True
            imgtxtDiscrete1.Visible = True
            Basic_AllProjects.Visible = True
            txtDiscrete2.Visible = True
            imgtxtDiscrete2.Visible = True
            Basic_AllManagers.Visible = True
            txtDiscrete3.Visible = True
            imgtxtDiscrete3.Visible = True

            If PnlStatementType_PC.Visible = True Then
                PnlStatementType_PC.Visible = False
            End If
        Else
            Basic_AllClients.Visible = False
            txtDiscrete1.Visible = False
            imgtxtDiscrete1.Visible = False

            Basic_AllProjects.Visible = False
            txtDiscrete2.Visible = False
            imgtxtDiscrete2.Visible = False
            Basic_AllManagers.Visible = False
            txtDiscrete3.Visible = False
            imgtxtDiscrete3.Visible = False

            Groups_AllClients.Visible = True
            txtDiscrete4.Visible = True
            imgtxtDiscrete4.Visible = True

            Groups_AllProjects.Visible = True
            txtDiscrete5.Visible = True
            imgtxtDiscrete5.Visible = True
            If PnlStatementType_PC.Visible = True Then PnlStatementType_PC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the Crystal record-selection formula from the page filters. With pGetFilterOnly it
    ''' returns the formula (plus dates and balance formula) to ff_MakeSQLforClientList; otherwise
    ''' it previews the chosen statement. Picker filters are written as "IN {?PARAMn}" placeholders
    ''' whose values reach the report through a filtered copy of the session dataset. Validation
    ''' failures show an alert and exit with no output.
    ''' </summary>
    Private Sub PrvPrnReport(ByVal PrvPrn As String, Optional ByRef pGetFilterOnly As Boolean = False, Optional ByRef pSQLFilter As String = "", _
                             Optional ByRef pDateFrom As Date = #12:00:00 AM#, Optional ByRef pDateTo As Date = #12:00:00 AM#, Optional ByRef pGroupSel As String = "")
        Dim ADs_Filters As DataSet
        Dim ldt_FromDate As Date
        Dim ldt_ToDate As Date
        Dim ls_Group As String
        Dim ls_ReportSelString As String = ""
        Dim arrparamFields(10) As String
        Dim arrparamValues(10) As String
        Dim ls_ReportFileName As String = ""
        Dim ls_CleanFileName As String
        Dim iSectionNum As Short
        Dim ls_DateFields As String
        Dim ls_StringDate As String
        Dim ls_RemoveDate As String
        Dim ls_WHEREpass As String
        Dim ls_TempIDList As String = ""
        Dim Param_CustomLabel As String = "{?PARAM"

        Dim ls_Error As String = ""
        ' A template rejected by fp_CheckStatementReportCompatibility blocks preview and the
        ' filter-only call alike. The flag stays Nothing until a custom template has been checked.
        If ViewState("StatementReportCompatibility") IsNot Nothing Then
            If ViewState("StatementReportCompatibility") = False Then
                Exit Sub
            End If
        End If

        ' The third option needs a template before anything can run.
        If StatementType.SelectedValue = "optCustomStat" And cmbTemplates.Text = "" Then
            Alert.Show("Please select a report and then click Print", "", False, "", "Alert Panel")
            Exit Sub
        End If
        ls_Group = ""
        Dim dt_Hour As DateTime
        Dim ls_ClientList As String = ""

        ' Item 0 means no date filter. Item 1 keeps invoices up to the statement date. Otherwise
        ' From and To are both inclusive bounds. Dates are written as Crystal Date(yyyy,MM,dd)
        ' literals that ff_MakeSQLforClientList later finds again.
        If InvoiceDateFilters.Items(0).Selected = False Then
            If InvoiceDateFilters.Items(1).Selected = True Then
                If IsDate(cmbStatDate.Text) = False Then
                    Alert.Show("Please enter a valid date", "", False, "", "Alert Panel")
                    Exit Sub
                End If
                ls_StringDate = "Date(" & Format(CDate(cmbStatDate.Text.Trim), "yyyy,MM,dd") & ") "
                ls_ReportSelString = "({TransactionTable.InvoiceDate} <=(" & ls_StringDate & "))"
                ' The date returned to the caller is parsed back from the "yyyy,MM,dd" text, which
                ' drops any time part.
                If pGetFilterOnly Then pDateTo = CDate(Format(CDate(cmbStatDate.Text.Trim), "yyyy,MM,dd"))
            Else
                If IsDate(dateFrom1.Text) = False Then
                    Alert.Show("Please enter a valid From: date", "", False, "", "Alert Panel")
                    Exit Sub
                End If
                If IsDate(dateTo1.Text) = False Then
                    Alert.Show("Please enter a valid To: date", "", False, "", "Alert Panel")
                    Exit Sub
                End If
                ls_StringDate = "Date(" & Format(CDate(dateFrom1.Text), "yyyy,MM,dd") & ") "
                ls_DateFields = "Date(" & Format(CDate(dateTo1.Text), "yyyy,MM,dd") & ") "
                ls_ReportSelString = "({TransactionTable.InvoiceDate} >=(" & ls_StringDate & ") AND {TransactionTable.InvoiceDate} <=(" & ls_DateFields & "))"
                If pGetFilterOnly Then
                    pDateFrom = CDate(Format(CDate(dateFrom1.Text), "yyyy,MM,dd"))

                    pDateTo = CDate(Format(CDate(dateTo1.Text), "yyyy,MM,dd"))
                End If
            End If
        End If

        ' Each picker adds its placeholder only when item 1 is selected and its box no longer
        ' shows the "Select Items" text. That text disappears only after fp_FinalizeSelection
        ' recorded at least one checked row. Clauses are joined with AND.
        If Basic_AllClients.Items(1).Selected = True And txtDiscrete1.Text <> "Select Items" Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString &= " AND ({TransactionTable.ClientID} IN " & Param_CustomLabel & "1})"
            Else
                ls_ReportSelString &= "({TransactionTable.ClientID} IN " & Param_CustomLabel & "1})"
            End If
        End If

        If Basic_AllProjects.Items(1).Selected = True And txtDiscrete2.Text <> "Select Items" Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString &= " AND ({TransactionTable.ProjectID} IN " & Param_CustomLabel & "2})"
            Else
                ls_ReportSelString &= "({TransactionTable.ProjectID} IN " & Param_CustomLabel & "2})"
            End If
        End If

        If Basic_AllManagers.Items(1).Selected = True And txtDiscrete3.Text <> "Select Items" Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString &= " AND ({Project.EmployeeID} IN " & Param_CustomLabel & "3})"
            Else
                ls_ReportSelString &= "({Project.EmployeeID} IN " & Param_CustomLabel & "3})"
            End If
        End If

        Dim li_Bal As Decimal
        Dim ls_BalColl As String = ""
        ' The balance test is a Crystal group-selection formula summed per invoice number. It goes
        ' back through pGroupSel and to the printer separately from the record formula. A dot is
        ' first replaced by the locale decimal separator. Empty text, a lone separator or "0.00"
        ' become "0" + separator + "00", and zero adds no test. Example: "150" yields
        ' "(sum({@InvBillAmtMinusRetainage},{TransactionTable.TransactionInvNum}) - sum(…) >
        ' 150)".
        If chkBalanceCheck.Checked Then 'User wants to do group by balance selection
            txtBalance.Text = txtBalance.Text.Replace(".", gs_DecimalSeperator)  'case when number format invariant format is last name first
            If txtBalance.Text = gs_DecimalSeperator Or txtBalance.Text = "0.00" Or txtBalance.Text = "" Then
                txtBalance.Text = "0" & gs_DecimalSeperator & "00"
            End If
            If CDec(txtBalance.Text) <> 0 Then
                If ls_BalColl <> "" Then
                    ls_BalColl = ls_BalColl & " AND (sum({@InvBillAmtMinusRetainage},{TransactionTable.TransactionInvNum}) - sum({TransactionTable.TransactionPayAmtApplied},{TransactionTable.TransactionInvNum}) > " & CDbl(txtBalance.Text) & ")"
                Else
                    ls_BalColl = ls_BalColl & "(sum({@InvBillAmtMinusRetainage},{TransactionTable.TransactionInvNum}) - sum({TransactionTable.TransactionPayAmtApplied},{TransactionTable.TransactionInvNum}) > " & CDbl(txtBalance.Text) & ")"
                End If
            End If
            ' Assigned only when the balance box is checked; otherwise the caller's value is left
            ' as it was.
            pGroupSel = ls_BalColl
        End If
        ' Empty aging text becomes 30. The value goes through CInt and is written as "({@Age} > n
        ' )", the shape ff_MakeSQLforClientList searches for.
        If chkAging.Checked Then
            If txtAging.Text = gs_DecimalSeperator Or txtAging.Text = "" Then
                txtAging.Text = "30"
            End If
            If ls_ReportSelString <> "" Then
                ls_ReportSelString &= " AND ({@Age} > " & CInt(txtAging.Text) & " )"
            Else
                ls_ReportSelString &= "({@Age} > " & CInt(txtAging.Text) & " )"
            End If
        End If

        ' The status checkboxes are kept pairwise exclusive by their CheckedChanged handlers.
        ' Comparisons use the upper-cased status.
        If ChkInActiveClients.Checked = True Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString += " AND (ucase({Client.Status})='INACTIVE')"
            Else
                ls_ReportSelString += "(ucase({Client.Status})='INACTIVE')"
            End If
        End If
        If ChkActiveClients.Checked = True Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString += " AND (ucase({Client.Status})='ACTIVE')"
            Else
                ls_ReportSelString += "(ucase({Client.Status})='ACTIVE')"
            End If
        End If
        If ChkInActiveProjects.Checked = True Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString += " AND (ucase({Project.ProjectStatus})='INACTIVE')"
            Else
                ls_ReportSelString += "(ucase({Project.ProjectStatus})='INACTIVE')"
            End If
        End If
        If ChkActiveProjects.Checked = True Then
            If ls_ReportSelString <> "" Then
                ls_ReportSelString += " AND (ucase({Project.ProjectStatus})='ACTIVE')"
            Else
                ls_ReportSelString += "(ucase({Project.ProjectStatus})='ACTIVE')"
            End If
        End If

        ' Chooses the file the same way fp_EmailStatements does, but the built-ins are given
        ' relative to the reports folder ("\Billing\…"), while custom choices use the full paths
        ' held in view state.
        If (StatementType.Items(0).Selected = True) Then
            ls_ReportFileName = "\Billing\Statement(by client).rpt"

        ElseIf (StatementType.Items(1).Selected = True) Then
            ls_ReportFileName = "\Billing\Statement(by project).rpt"

        ElseIf (cmbTemplates.Text = "") Then

            ' Only fills the template box; ls_ReportFileName stays empty for this run.
            cmbTemplates.Text = gridStatementTypes.Items(0).Cells(1).Text
        ElseIf (ViewState("ls_ReportFilePath_Add") = Nothing) Then

            ls_ReportFileName = CStr(ViewState("ls_ReportFilePath_Default"))
        Else

            ls_ReportFileName = CStr(ViewState("ls_ReportFilePath_Add"))
        End If
        ' Group pickers first expand the checked groups into member IDs (_SelectItem10 or
        ' _SelectItem11) and then add their PARAM4/PARAM5 placeholder.
        If Groups_AllClients.Items(1).Selected = True Or Groups_AllProjects.Items(1).Selected = True Then
            If Groups_AllClients.Items(1).Selected = True And txtDiscrete4.Text <> "Select Items" Then
                fp_MakeGroupDiscreteDataTable("4")
                If ls_ReportSelString <> "" Then
                    ls_ReportSelString &= " AND ({TransactionTable.ClientID} IN " & Param_CustomLabel & "4})"
                Else
                    ls_ReportSelString &= "({TransactionTable.ClientID} IN " & Param_CustomLabel & "4})"
                End If
            End If

            If Groups_AllProjects.Items(1).Selected = True And txtDiscrete5.Text <> "Select Items" Then
                fp_MakeGroupDiscreteDataTable("5")
                If ls_ReportSelString <> "" Then
                    ls_ReportSelString &= " AND ({TransactionTable.ProjectID} IN " & Param_CustomLabel & "5})"
                Else
                    ls_ReportSelString &= "({TransactionTable.ProjectID} IN " & Param_CustomLabel & "5})"
                End If
            End If

        End If

        ' Clients invoiced inside the exclusion range are left out. The list is a Crystal array in
        ' double quotes: clients A and B give "({TransactionTable.ClientID} IN ["A", "B"]) = False
        ' ". When no client was invoiced in the range, no clause is added.
        If chkExclude.Checked = True Then
            Dim ls_SQLClients As String
            Dim ldr_SelClients As DataTable
            ls_SQLClients = ""
            ls_ClientList = ""
            ' An empty From box is filled, together with To, from the exclusion shortcut list
            ' before querying.
            If dateFrom_EX.Text = "" Then
                gp_selStaticDate(cmbDateShortCuts1.SelectedItem.Text, dt_Hour, ldt_ToDate)
                dateFrom_EX.Text = dt_Hour
                dateTo_EX.Text = ldt_ToDate
            End If
            ls_SQLClients = "SELECT DISTINCT ClientID FROM TransactionTable WHERE "
            ' The "SQL" provider gets quoted dates; anything else gets Access #…# dates.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ls_SQLClients = ls_SQLClients & "(InvoiceDate BETWEEN '" & MakeUSDATE(dateFrom_EX.Text, False) & "' AND '" & MakeUSDATE(dateTo_EX.Text, False) & "');"
            Else ' For ACCESS
                ls_SQLClients = ls_SQLClients & "(InvoiceDate BETWEEN #" & MakeUSDATE(dateFrom_EX.Text, False) & "# AND #" & MakeUSDATE(dateTo_EX.Text, False) & "#);"
            End If
            ldr_SelClients = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQLClients, 0, 0, 0, True)
            If Not ldr_SelClients Is Nothing Then
                If ldr_SelClients.Rows.Count > 0 Then
                    For li_i As Integer = 0 To ldr_SelClients.Rows.Count - 1
                        If ls_ClientList = "" Then
                            ls_ClientList = """" & ldr_SelClients.Rows(li_i)(0) & """"
                        Else
                            ls_ClientList += ", """ & ldr_SelClients.Rows(li_i)(0) & """"
                        End If
                    Next
                End If
            End If
            If ls_ClientList <> "" Then
                If ls_ReportSelString <> "" Then
                    ls_ReportSelString &= "AND ({TransactionTable.ClientID} IN [" & ls_ClientList & "]) = False "
                Else
                    ls_ReportSelString = "({TransactionTable.ClientID} IN [" & ls_ClientList & "]) = False "
                End If
            End If
        End If

        ' Works on a copy, so the session tables keep their unchecked rows for the picker grid.
        ' Each picker table in the copy is replaced by its checked rows only. When a member table
        ' (_SelectItem10/_SelectItem11) exists, its group table (_SelectItem4/_SelectItem5) is
        ' dropped, so the report receives member IDs rather than group IDs. With no session
        ' dataset, ADs_Filters stays Nothing.
        If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
            ADs_Filters = CType(Session("fDs_Filters"), DataSet).Copy
            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                Dim ldv_Filter As DataView = ADs_Filters.Tables("_SelectItem1").DefaultView
                ldv_Filter.RowFilter = "Sel <> 0"

                ADs_Filters.Tables.Remove("_SelectItem1")
                ADs_Filters.Tables.Add(ldv_Filter.ToTable("_SelectItem1"))
            End If
            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                Dim ldv_Filter As DataView = ADs_Filters.Tables("_SelectItem2").DefaultView
                ldv_Filter.RowFilter = "Sel <> 0"
                ADs_Filters.Tables.Remove("_SelectItem2")
                ADs_Filters.Tables.Add(ldv_Filter.ToTable("_SelectItem2"))
            End If
            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                Dim ldv_Filter As DataView = ADs_Filters.Tables("_SelectItem3").DefaultView
                ldv_Filter.RowFilter = "Sel <> 0"
                ADs_Filters.Tables.Remove("_SelectItem3")
                ADs_Filters.Tables.Add(ldv_Filter.ToTable("_SelectItem3"))
            End If
            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                Dim ldv_Filter As DataView = ADs_Filters.Tables("_SelectItem10").DefaultView
                ldv_Filter.RowFilter = "Sel <> 0"
                ADs_Filters.Tables.Remove("_SelectItem10")
                ADs_Filters.Tables.Add(ldv_Filter.ToTable("_SelectItem10"))

                If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                    ADs_Filters.Tables.Remove("_SelectItem4")
                End If
            End If
            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                Dim ldv_Filter As DataView = ADs_Filters.Tables("_SelectItem11").DefaultView
                ldv_Filter.RowFilter = "Sel <> 0"
                ADs_Filters.Tables.Remove("_SelectItem11")
                ADs_Filters.Tables.Add(ldv_Filter.ToTable("_SelectItem11"))

                If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                    ADs_Filters.Tables.Remove("_SelectItem5")
                End If
            End If

        End If
        ' Filter-only callers get the formula here and nothing is printed. Side effects already
        ' made still stand: the normalised balance and aging boxes, the group member tables and
        ' the filled exclusion dates.
        If pGetFilterOnly = True Then
            pSQLFilter = ls_ReportSelString
            Exit Sub
        End If
        Try
            If txtMessageonStatement.Text.Trim <> "" Then ' message on statement
                iSectionNum = 1
                arrparamFields(0) = "MESSAGE_ON_STATEMENT"
                Dim ls_TempMessage As String = txtMessageonStatement.Text.Trim
                ls_TempMessage = """" + ls_TempMessage + """"
                arrparamValues(0) = ls_TempMessage.Replace(vbCrLf, "")
            End If
            ls_CleanFileName = ""
            ls_CleanFileName = gf_CleanReportFilePathName(ls_ReportFileName)
            ' "PV" requests a preview, and the return value is error text. "False" is treated as a
            ' silent failure. Any other text is shown JavaScript-encoded. An empty return opens
            ' the output as a PDF under the cleaned file name.
            ls_Error = gp_PrintReportNET("PV", ls_ReportFileName, ls_ReportSelString, iSectionNum, arrparamFields, arrparamValues, _
                                            "", True, "", False, ADs_Filters, ls_BalColl, False, _
                                            False, "", Nothing, "", "", False)
            If ls_Error <> "" Then
                If ls_Error <> "False" Then
                    Alert.Show(HttpUtility.JavaScriptStringEncode(ls_Error), "alert", False, "MID", "Alert Panel")
                End If
            Else
                gf_OpenReportInvoiceAsPDF(ls_CleanFileName, Me.Page, "", "PDF")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when cmbTemplates changes. It resolves the typed path under the reports folder, refuses
    ''' paths outside it and checks the report's tables. On success it adds a grid row and stores
    ''' the path as REPORTS_CUSTOM_STATEMENTn in BQSTable. Any exception is swallowed, leaving
    ''' whatever view state was already set.
    ''' </summary>
    Public Sub fp_AddStatementTemplate()
        Dim ldr_templates As DataRow
        Dim vFlag As Boolean
        Dim ls_ReportNewPath As String
        Dim ldt_templates As DataTable
        Dim ls_Sql As String = ""
        Dim ls_Count As String = ""
        Try
            ls_ReportNewPath = ""

            ldt_templates = New DataTable
            ls_ReportNewPath = Session("ReportsPath") & "\" & cmbTemplates.Text
            ' Rejection clears the template box and marks the choice incompatible, which makes
            ' PrvPrnReport exit without output.
            If Not ff_IsInsideFolder(CStr(Session("ReportsPath")), ls_ReportNewPath) Then
                Alert.Show("This report file is not compatible with the Statements Screen.Please choose another template.", "alert", False, "MID", "Alert Panel")
                cmbTemplates.Text = ""
                ViewState("StatementReportCompatibility") = False
                Exit Sub
            End If
            ' The path becomes the current "Add" template before the compatibility check runs.
            ViewState("ls_ReportFilePath_Add") = ls_ReportNewPath
            vFlag = fp_CheckStatementReportCompatibility(ls_ReportNewPath)
            If vFlag Then
                ldt_templates = CType(ViewState("dtTemp_Statements"), DataTable)
                ldr_templates = ldt_templates.NewRow()
                ' The new row holds the bare file name in both columns, which the duplicate check
                ' in fp_CheckStatementReportCompatibility compares by file name.
                ldr_templates(0) = System.IO.Path.GetFileName(ls_ReportNewPath)
                ldr_templates(1) = System.IO.Path.GetFileName(ls_ReportNewPath)
                ldt_templates.Rows.Add(ldr_templates)
                ' n is one more than the number of custom entries stored. Example: two stored
                ' entries give REPORTS_CUSTOM_STATEMENT3. An empty scalar gives 1.
                ls_Sql = "SELECT Count(*) FROM BQSTable WHERE ParamName LIKE 'REPORTS_CUSTOM_STATEMENT%';"
                ls_Count = gf_ExecuteQueryScalar(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
                If ls_Count <> "" Then
                    ls_Count = CInt(ls_Count) + 1
                Else
                    ls_Count = 1
                End If

                ' The full path is stored with single quotes doubled; fp_StatementTemplates reads
                ' it back on the next first load.
                ls_Sql = "INSERT INTO BQSTable (ParamName,ParamValue) VALUES('REPORTS_CUSTOM_STATEMENT" & ls_Count & "','" & ls_ReportNewPath.Replace("'", "''") & "');"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_Sql)
                gridStatementTypes.DataSource = ldt_templates
                gridStatementTypes.DataBind()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' True when pPath resolves inside pBaseFolder. Both paths go through GetFullPath, so ".."
    ''' segments are resolved, and the base ends in exactly one separator, so a sibling folder
    ''' sharing the prefix does not match. Example: base "X:\Reports" becomes "X:\Reports\".
    ''' "X:\Reports\Billing\a.rpt" gives True, while "X:\ReportsOld\a.rpt" and "X:\Reports\..\a.rpt"
    ''' give False. Case is ignored. GetFullPath throws on malformed paths, and
    ''' fp_AddStatementTemplate swallows that.
    ''' </summary>
    Private Function ff_IsInsideFolder(ByVal pBaseFolder As String, ByVal pPath As String) As Boolean
        Dim ls_Base As String = System.IO.Path.GetFullPath(pBaseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        Dim ls_Full As String = System.IO.Path.GetFullPath(pPath)
        Return ls_Full.StartsWith(ls_Base, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Loads the report with the Crystal engine. The report is accepted only if its database tables
    ''' include Project, Client, Payment and TransactionTable by exact name. The verdict is also
    ''' stored in ViewState("StatementReportCompatibility"). An accepted file whose name is already
    ''' in the template table returns False but leaves the flag True. Load errors return False. The
    ''' document is closed and disposed in Finally.
    ''' </summary>
    Private Function fp_CheckStatementReportCompatibility(ByRef pReportFile As String) As Boolean
        Dim rptDocument As ReportDocument
        Try

            Dim li_i As Integer
            rptDocument = New ReportDocument
            rptDocument.Load(pReportFile)
            Dim flProjectTable As Boolean
            Dim flClientTable As Boolean
            Dim flPaymentTable As Boolean
            Dim flInvoiceTable As Boolean
            Dim ldt_statements As DataTable
            For li_i = 0 To rptDocument.Database.Tables.Count - 1
                If rptDocument.Database.Tables(li_i).Name = "Project" Then
                    flProjectTable = True
                End If
                If rptDocument.Database.Tables(li_i).Name = "Client" Then
                    flClientTable = True
                End If
                If rptDocument.Database.Tables(li_i).Name = "Payment" Then
                    flPaymentTable = True
                End If
                If rptDocument.Database.Tables(li_i).Name = "TransactionTable" Then
                    flInvoiceTable = True
                End If
            Next
            If (flProjectTable = False Or flClientTable = False Or flPaymentTable = False Or flInvoiceTable = False) Then
                Alert.Show("This report file is not compatible with the Statements Screen.Please choose another template.", "alert", False, "MID", "Alert Panel")
                fp_CheckStatementReportCompatibility = False
                cmbTemplates.Text = ""
                ViewState("StatementReportCompatibility") = False
            Else
                fp_CheckStatementReportCompatibility = True
                ViewState("StatementReportCompatibility") = True
            End If

            If fp_CheckStatementReportCompatibility Then
                ldt_statements = New DataTable
                ldt_statements = CType(ViewState("dtTemp_Statements"), DataTable)
                For li_i = 0 To ldt_statements.Rows.Count - 1
                    ' Compares file names only, so the same report in another folder counts as a
                    ' duplicate.
                    If System.IO.Path.GetFileName(ldt_statements.Rows(li_i)(1).ToString) = System.IO.Path.GetFileName(pReportFile) Then
                        Alert.Show("This report file is already added to the Statements Screen\n.Please choose another template.", "alert", False, "MID", "Alert Panel")
                        Return False
                    End If
                Next
            End If
        Catch ex As Exception
            Return False
        Finally
            If rptDocument IsNot Nothing Then
                rptDocument.Close()
                rptDocument.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs when a picker panel is closed. It copies each grid row's checkbox (control 1 of the
    ''' first cell) into the session table's Sel column by row index, so the grid must still be
    ''' bound in the table's row order. Rows that fail are skipped. The box then shows "n Items
    ''' Selected" (e.g. "3 Items Selected"), or "Select Items" with the table removed when nothing
    ''' is checked.
    ''' </summary>
    Public Sub fp_FinalizeSelection(Sender)
        Dim ImageButtonID As String = CType(Sender, ImageButton).ClientID
        Dim i As Integer
        Dim Selected As Boolean
        Select Case ImageButtonID
            Case "imgtxtDiscrete1"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        Selected = CType(gridStatements_PC.Items(i).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1").Rows(i).Item("Sel") = Selected
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                        Dim rows() As DataRow = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1").Select("Sel <> 0")
                        If rows.Length > 0 Then
                            txtDiscrete1.Text = rows.Length & " Items Selected"
                        Else
                            txtDiscrete1.Text = "Select Items"
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                End If
            Case "imgtxtDiscrete2"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        Selected = CType(gridStatements_PC.Items(i).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2").Rows(i).Item("Sel") = Selected
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                        Dim rows() As DataRow = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2").Select("Sel <> 0")
                        If rows.Length > 0 Then
                            txtDiscrete2.Text = rows.Length & " Items Selected"
                        Else
                            txtDiscrete2.Text = "Select Items"
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                End If
            Case "imgtxtDiscrete3"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        Selected = CType(gridStatements_PC.Items(i).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3").Rows(i).Item("Sel") = Selected
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                        Dim rows() As DataRow = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3").Select("Sel <> 0")
                        If rows.Length > 0 Then
                            txtDiscrete3.Text = rows.Length & " Items Selected"
                        Else
                            txtDiscrete3.Text = "Select Items"
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If
                End If
            Case "imgtxtDiscrete4"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        Selected = CType(gridStatements_PC.Items(i).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4").Rows(i).Item("Sel") = Selected
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                        Dim rows() As DataRow = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4").Select("Sel <> 0")
                        If rows.Length > 0 Then
                            txtDiscrete4.Text = rows.Length & " Items Selected"
                        Else
                            txtDiscrete4.Text = "Select Items"
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem4")
                            ' For groups, clearing the selection also drops the derived member
                            ' table, so a stale member list cannot reach the report or the email
                            ' query.
                            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                                CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem10")
                            End If
                        End If
                    End If
                End If
            Case "imgtxtDiscrete5"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        Selected = CType(gridStatements_PC.Items(i).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5").Rows(i).Item("Sel") = Selected
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                        Dim rows() As DataRow = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5").Select("Sel <> 0")
                        If rows.Length > 0 Then
                            txtDiscrete5.Text = rows.Length & " Items Selected"
                        Else
                            txtDiscrete5.Text = "Select Items"
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem5")
                            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                                CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem11")
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' This function just controls left offset of grid depending on the button pressed to make the
    ''' grid visible for the combo selected
    ''' </summary>
    Public Sub fp_HandleGridPosition(ByVal Sender)
        ' Sender is late-bound and must expose ClientID. Left offsets: 42px for pickers 1 and 4,
        ' 300px for 2 and 5, 320px for 3.
        Dim ls_SenderID As String = Sender.ClientID.ToString
        Select Case ls_SenderID
            Case "imgtxtDiscrete1", "imgtxtDiscrete4"
                PnlStatementType_PC.Style.Add("left", "42px")
            Case "imgtxtDiscrete2", "imgtxtDiscrete5"
                PnlStatementType_PC.Style.Add("left", "300px")
            Case "imgtxtDiscrete3"
                PnlStatementType_PC.Style.Add("left", "320px")
        End Select
    End Sub

    ''' <summary>
    ''' Expands the checked groups of picker 4 (client groups) or picker 5 (project groups) into
    ''' member IDs from ClientGroupDetail or ProjectGroupDetail. The IDs are marked selected (SEL
    ''' -1) and tagged with the picker number, then stored in the session as _SelectItem10 or
    ''' _SelectItem11, replacing any earlier table. Does nothing while the picker box shows "Select
    ''' Items". Exceptions are swallowed.
    ''' </summary>
    Private Sub fp_MakeGroupDiscreteDataTable(ByRef pFilterNum As String)

        Try

            Dim ADs_Filters As DataSet
            Dim ldv_Temp As DataView
            Dim li_Count As Integer
            Dim ls_SQl As String = ""
            Dim ls_KeyCollect As String = ""
            Dim ls_ComboOrder As String = ""
            Dim ls_AllTextBoxControl As String = ""
            Dim ldt_Table As DataTable = Nothing
            Dim ls_SessionTable As String = ""
            Dim ls_FilterName As String = ""
            Dim row As DataRow


            Select Case pFilterNum
                Case "4"
                    ls_ComboOrder = "_SelectItem4"
                    ls_SessionTable = "_SelectItem10"
                    ls_FilterName = Session("Client_CustomLabel") & " Group"
                    ls_AllTextBoxControl = txtDiscrete4.Text
                Case "5"
                    ls_ComboOrder = "_SelectItem5"
                    ls_SessionTable = "_SelectItem11"
                    ls_FilterName = Session("gs_Project_CusLabels_0") & " Group"
                    ls_AllTextBoxControl = txtDiscrete5.Text
            End Select

            If ls_AllTextBoxControl = "Select Items" Then
                Exit Sub
            End If

            ADs_Filters = New DataSet
            ADs_Filters = CType(Session("fDs_Filters"), DataSet).Copy

            ldv_Temp = ADs_Filters.Tables(ls_ComboOrder).DefaultView
            ldv_Temp.RowFilter = "Sel <> 0"

            ' The branch is chosen by comparing the label text built above with each custom label
            ' plus " Group".
            Select Case ls_FilterName
                Case Session("gs_Project_CusLabels_0") & " Group"
                    ' Group keys are OR-joined with single quotes doubled: groups G1 and G2 give
                    ' "PGID ='G1' OR PGID ='G2' ".
                    ls_SQl = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ProjectGroupDetail WHERE "
                    For li_Count = 0 To ldv_Temp.Count - 1
                        If li_Count <> 0 Then
                            ls_KeyCollect += "OR PGID ='" & CStr(ldv_Temp(li_Count)(0) & "").Replace("'", "''") & "' "
                        Else
                            ls_KeyCollect += "PGID ='" & CStr(ldv_Temp(li_Count)(0) & "").Replace("'", "''") & "' "
                        End If
                    Next
                    ls_SQl = ls_SQl & ls_KeyCollect
                    ldt_Table = GetDataTable(ls_SQl)
                    ldt_Table.TableName = ls_SessionTable
                    ' The session dataset is created if missing before the member table is added.
                    If CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        Session("fDs_Filters") = New DataSet
                    End If
                    If CType(Session("fDs_Filters"), DataSet).Tables(ls_SessionTable) IsNot Nothing Then
                        CType(Session("fDs_Filters"), DataSet).Tables.Remove(ls_SessionTable)
                        CType(Session("fDs_Filters"), DataSet).Tables.Add(ldt_Table)
                    Else
                        CType(Session("fDs_Filters"), DataSet).Tables.Add(ldt_Table)
                    End If

                Case Session("Client_CustomLabel") & " Group"
                    ls_SQl = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ClientGroupDetail WHERE "
                    For li_Count = 0 To ldv_Temp.Count - 1
                        If li_Count <> 0 Then
                            ls_KeyCollect += "OR CGID ='" & CStr(ldv_Temp(li_Count)(0) & "").Replace("'", "''") & "' "
                        Else
                            ls_KeyCollect += "CGID ='" & CStr(ldv_Temp(li_Count)(0) & "").Replace("'", "''") & "' "
                        End If
                    Next
                    ls_SQl = ls_SQl & ls_KeyCollect
                    ldt_Table = GetDataTable(ls_SQl)
                    ldt_Table.TableName = ls_SessionTable
                    If CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        Session("fDs_Filters") = New DataSet
                    End If
                    If CType(Session("fDs_Filters"), DataSet).Tables(ls_SessionTable) IsNot Nothing Then
                        CType(Session("fDs_Filters"), DataSet).Tables.Remove(ls_SessionTable)
                        CType(Session("fDs_Filters"), DataSet).Tables.Add(ldt_Table)
                    Else
                        CType(Session("fDs_Filters"), DataSet).Tables.Add(ldt_Table)
                    End If
            End Select
            ' A selection with no members gets one row with an empty ID. The later filter then
            ' becomes an equality test on an empty ID instead of disappearing. The row goes into
            ' the same table object already placed in the session.
            If ldt_Table IsNot Nothing Then
                If ldt_Table.Rows.Count = 0 Then
                    row = ldt_Table.NewRow()
                    row(0) = ""
                    row(1) = -1
                    row(2) = pFilterNum
                    row(3) = 0
                    row(4) = 0
                    ldt_Table.Rows.Add(row)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the query through gf_ExecuteReader into a new table, closing the reader in Finally. On
    ''' an error the handler runs and the function returns Nothing.
    ''' </summary>
    Private Function GetDataTable(ByVal pSQL As String) As DataTable
        Dim dr As IDataReader = Nothing
        Dim pDT As DataTable = Nothing
        Try
            dr = gf_ExecuteReader(pSQL, CType(Session("cnGlobal"), OleDbConnection))
            pDT = New DataTable()
            pDT.Load(dr)
            Return pDT
        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            gp_CloseReader(dr)
        End Try
    End Function


    ''' <summary>
    ''' Appends one bound column per table column except the Sel checkbox column. ComboOrder,
    ''' CustomValues and IsNumericValue are added hidden. Used when a picker is reopened from a
    ''' table already in the session.
    ''' </summary>
    Public Sub fp_MakeGridColumns(ByVal dt As DataTable)

        For li_i As Integer = 0 To dt.Columns.Count - 1
            If dt.Columns(li_i).Caption = "Sel" Then
                'Skip
            Else
                Dim gridColumn As System.Web.UI.WebControls.BoundColumn = New System.Web.UI.WebControls.BoundColumn
                gridColumn.HeaderText = dt.Columns(li_i).Caption
                gridColumn.DataField = dt.Columns(li_i).ColumnName
                If dt.Columns(li_i).ColumnName = "ComboOrder" Or dt.Columns(li_i).ColumnName = "CustomValues" Or dt.Columns(li_i).ColumnName = "IsNumericValue" Then
                    gridColumn.Visible = False
                Else
                    gridColumn.Visible = True
                End If
                gridStatements_PC.Columns.Add(gridColumn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills a new table through an OleDb adapter. BeginLoadData/EndLoadData suspend notifications,
    ''' index upkeep and constraints during the fill. An error returns Nothing. The adapter is
    ''' disposed in Finally.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable

        Dim ldra_DataRest As OleDbDataAdapter
        Try
            Dim ldt_DataTable As New DataTable
            ldra_DataRest = New OleDbDataAdapter(pSQL, pConn)
            ldt_DataTable.BeginLoadData()
            ldra_DataRest.Fill(ldt_DataTable)
            ldt_DataTable.EndLoadData()
            Return ldt_DataTable
        Catch ex As Exception
        Finally
            ldra_DataRest.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Clears a picker's stored selection. Pickers 1 to 3 remove their own table; 4 and 5 also
    ''' remove their derived member table.
    ''' </summary>
    Private Sub fp_ResetDataTable(ByVal pComboOrder As String)

        Try
            Select Case pComboOrder
                Case "1"
                    If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                Case "2"
                    If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                Case "3"
                    If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If
                Case "4"
                    If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        End If
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem10")
                        End If
                    End If
                Case "5"
                    If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem5")
                        End If
                    End If
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                        CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem11")
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub btnBasic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBasic.Click
        fp_ShowHideControls(sender)
    End Sub

    Protected Sub btnGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGroups.Click
        fp_ShowHideControls(sender)
    End Sub

    ''' <summary>
    ''' Item 0 (no date filter) disables every date input. Item 1 enables only the statement date.
    ''' Item 2 enables the shortcut list and From/To. Both popup panels close on every change, as in
    ''' the other filter handlers.
    ''' </summary>
    Protected Sub InvoiceDateFilters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InvoiceDateFilters.SelectedIndexChanged
        Select Case InvoiceDateFilters.SelectedIndex
            Case 0
                cmbDateShortCuts.Enabled = Not InvoiceDateFilters.Items(0).Selected
                lblFROM.Enabled = Not InvoiceDateFilters.Items(0).Selected
                dateFrom1.Enabled = Not InvoiceDateFilters.Items(0).Selected
                lblTO.Enabled = Not InvoiceDateFilters.Items(0).Selected
                dateTo1.Enabled = Not InvoiceDateFilters.Items(0).Selected
                cmbStatDate.Enabled = Not InvoiceDateFilters.Items(0).Selected
            Case 1
                cmbDateShortCuts.Enabled = Not InvoiceDateFilters.Items(1).Selected
                lblFROM.Enabled = Not InvoiceDateFilters.Items(1).Selected
                dateFrom1.Enabled = Not InvoiceDateFilters.Items(1).Selected
                lblTO.Enabled = Not InvoiceDateFilters.Items(1).Selected
                dateTo1.Enabled = Not InvoiceDateFilters.Items(1).Selected
                cmbStatDate.Enabled = InvoiceDateFilters.Items(1).Selected
            Case 2
                cmbDateShortCuts.Enabled = InvoiceDateFilters.Items(2).Selected
                lblFROM.Enabled = InvoiceDateFilters.Items(2).Selected
                dateFrom1.Enabled = InvoiceDateFilters.Items(2).Selected
                lblTO.Enabled = InvoiceDateFilters.Items(2).Selected
                dateTo1.Enabled = InvoiceDateFilters.Items(2).Selected
                cmbStatDate.Enabled = Not InvoiceDateFilters.Items(2).Selected
        End Select
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' "Custom" keeps the typed dates; any other shortcut fills From/To through gp_selStaticDate.
    ''' </summary>
    Protected Sub cmbDateShortCuts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDateShortCuts.SelectedIndexChanged
        If cmbDateShortCuts.SelectedItem.Text = "Custom" Then Exit Sub
        Dim dtpFrom As Date
        Dim dtpTo As Date
        fb_SkipDDChange = True
        gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, dtpFrom, dtpTo)
        dateFrom1.Text = dtpFrom
        dateTo1.Text = dtpTo
        fb_SkipDDChange = False
    End Sub

    ''' <summary>
    ''' Toggles the template list panel.
    ''' </summary>
    Protected Sub imgbtnStatementTypes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnStatementTypes.Click
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False

        Else
            PnlStatementType.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Only the third option (custom template) enables the template box, its list button and report
    ''' browsing.
    ''' </summary>
    Protected Sub StatementType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatementType.SelectedIndexChanged
        cmbTemplates.Enabled = StatementType.Items(2).Selected
        imgbtnStatementTypes.Enabled = StatementType.Items(2).Selected

        cmdBrowseReports.Visible = StatementType.Items(2).Selected
        fp_EnableDisableControls()
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Picking a row copies its second cell into the template box and builds a Billing path from
    ''' the third cell. The path is saved as both the Default and the Add path, so print and email
    ''' use it. The click also toggles the list panel.
    ''' </summary>
    Protected Sub gridStatementTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridStatementTypes.SelectedIndexChanged
        cmbTemplates.Text = gridStatementTypes.SelectedItem.Cells(1).Text
        hdn_Reportname.Value = gridStatementTypes.SelectedItem.Cells(2).Text
        ViewState("ls_ReportFilePath_Default") = Session("ReportsPath") & "\Billing" & "\" & hdn_Reportname.Value

        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False

        Else
            PnlStatementType.Visible = True

        End If
        ViewState("ls_ReportFilePath_Add") = Session("ReportsPath") & "\Billing" & "\" & hdn_Reportname.Value
    End Sub
    ''' <summary>
    ''' The two-item list stays complementary: item 1 is selected exactly when item 0 is not.
    ''' Choosing item 0 disables the picker, discards its saved selection and restores the "Select
    ''' Items" text that PrvPrnReport tests. The three Basic and two Groups handlers below repeat
    ''' this for their own picker.
    ''' </summary>
    Protected Sub Basic_AllClients_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Basic_AllClients.SelectedIndexChanged
        Basic_AllClients.Items(1).Selected = Not (Basic_AllClients.Items(0).Selected)
        txtDiscrete1.Enabled = Not (Basic_AllClients.Items(0).Selected)
        imgtxtDiscrete1.Enabled = Not (Basic_AllClients.Items(0).Selected)
        If Basic_AllClients.Items(0).Selected = True Then
            fp_ResetDataTable("1")
            txtDiscrete1.Text = "Select Items"
        End If
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If

    End Sub
    Protected Sub Basic_AllProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Basic_AllProjects.SelectedIndexChanged
        Basic_AllProjects.Items(1).Selected = Not (Basic_AllProjects.Items(0).Selected)
        txtDiscrete2.Enabled = Not (Basic_AllProjects.Items(0).Selected)
        imgtxtDiscrete2.Enabled = Not (Basic_AllProjects.Items(0).Selected)
        If Basic_AllProjects.Items(0).Selected = True Then
            fp_ResetDataTable("2")
            txtDiscrete2.Text = "Select Items"
        End If
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub
    Protected Sub Basic_AllManagers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Basic_AllManagers.SelectedIndexChanged
        Basic_AllManagers.Items(1).Selected = Not (Basic_AllManagers.Items(0).Selected)
        txtDiscrete3.Enabled = Not (Basic_AllManagers.Items(0).Selected)
        imgtxtDiscrete3.Enabled = Not (Basic_AllManagers.Items(0).Selected)
        If Basic_AllManagers.Items(0).Selected = True Then
            fp_ResetDataTable("3")
            txtDiscrete3.Text = "Select Items"
        End If
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub
    Protected Sub Groups_AllClients_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Groups_AllClients.SelectedIndexChanged
        Groups_AllClients.Items(1).Selected = Not (Groups_AllClients.Items(0).Selected)
        txtDiscrete4.Enabled = Not (Groups_AllClients.Items(0).Selected)
        imgtxtDiscrete4.Enabled = Not (Groups_AllClients.Items(0).Selected)
        If Groups_AllClients.Items(0).Selected = True Then
            fp_ResetDataTable("4")
            txtDiscrete4.Text = "Select Items"
        End If
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub
    Protected Sub Groups_AllProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Groups_AllProjects.SelectedIndexChanged
        Groups_AllProjects.Items(1).Selected = Not (Groups_AllProjects.Items(0).Selected)
        txtDiscrete5.Enabled = Not (Groups_AllProjects.Items(0).Selected)
        imgtxtDiscrete5.Enabled = Not (Groups_AllProjects.Items(0).Selected)
        If Groups_AllProjects.Items(0).Selected = True Then
            fp_ResetDataTable("5")
            txtDiscrete5.Text = "Select Items"
        End If
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for all five picker buttons. If the panel is open and this button matches the
    ''' last opened picker, the click closes it and saves the checks through fp_FinalizeSelection.
    ''' Otherwise the panel opens for this picker. A table already in the session is rebound as it
    ''' is, keeping earlier checks; if none exists, the list is queried with Sel 0 for every row,
    ''' added to the session dataset as _SelectItemN and bound. Errors are swallowed.
    ''' </summary>
    Protected Sub imgtxtDiscrete1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgtxtDiscrete1.Click, imgtxtDiscrete2.Click, imgtxtDiscrete3.Click, imgtxtDiscrete4.Click, imgtxtDiscrete5.Click

        Dim pFlagToNullify As Boolean     'This flag is used to decide whether current panel must be nullifed or not
        Dim CurrentCombo As String = ""
        Dim ComboOrder As String = ""
        Dim i As Integer
        Dim CurrentImageButton As ImageButton
        Dim strSQL As String = ""
        CurrentImageButton = CType(sender, ImageButton)
        If Not Session("CurrentCombo") Is Nothing Then
            ' Session("CurrentCombo") holds the last opened picker number. Example: the panel is
            ' open for picker 2 and imgtxtDiscrete3 is clicked; its ID does not end with "2", so
            ' the panel is rebuilt for picker 3 instead of closing.
            pFlagToNullify = Not sender.ID.ToString.EndsWith(Session("CurrentCombo").ToString)
        End If
        If PnlStatementType_PC.Visible = True And pFlagToNullify = False Then
            PnlStatementType_PC.Visible = False

            fp_FinalizeSelection(sender)
        Else

            PnlStatementType_PC.Visible = True
            fp_HandleGridPosition(CurrentImageButton)
            Try
                Select Case CurrentImageButton.ClientID
                    Case "imgtxtDiscrete1"
                        imgSender.Value = "imgtxtDiscrete1"
                        ComboOrder = 1
                        strSQL = "SELECT ClientID AS [" & Session("Client_CustomLabel") & " ID], ClientCompany AS Company"
                        strSQL = strSQL & ",0 As Sel, " & ComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        strSQL = strSQL & "FROM Client ORDER BY ClientID;"
                        CurrentCombo = "_SelectItem1"
                        Session("CurrentCombo") = 1
                        If Not Session("fDs_Filters") Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then

                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1"))
                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1")
                                gridStatements_PC.DataBind()
                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete2"
                        imgSender.Value = "imgtxtDiscrete2"
                        ComboOrder = 2
                        ' Restricted users see only projects linked to them in EmployeeControl
                        ' with ControlType 1. This query has no ORDER BY.
                        If CBool(Me.ViewState("giSTMT_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                            strSQL = "SELECT ProjectID AS [" & Session("gs_Project_CusLabels_0") & " ID], ProjectName AS Name"
                            strSQL = strSQL & ",0 As Sel, " & ComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                            strSQL = strSQL & "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                            strSQL += " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=1) "
                        Else
                            strSQL = "SELECT ProjectID AS [" & Session("gs_Project_CusLabels_0") & " ID], ProjectName AS Name"
                            strSQL = strSQL & ",0 As Sel, " & ComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                            strSQL = strSQL & "FROM Project ORDER BY ProjectID;"
                        End If
                        CurrentCombo = "_SelectItem2"
                        Session("CurrentCombo") = 2
                        If Not Session("fDs_Filters") Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2"))
                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2")
                                gridStatements_PC.DataBind()
                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete3"
                        imgSender.Value = "imgtxtDiscrete3"
                        ComboOrder = 3
                        strSQL = "SELECT EmployeeID AS [" & Session("gs_Employee_CusLabels_0") & " ID], EmpLName AS [Last Name]"
                        strSQL = strSQL & ",0 As Sel, " & ComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        strSQL = strSQL & "FROM Employee ORDER BY EmployeeID;"
                        CurrentCombo = "_SelectItem3"
                        Session("CurrentCombo") = 3
                        If Not Session("fDs_Filters") Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3"))
                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3")
                                gridStatements_PC.DataBind()
                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete4"
                        imgSender.Value = "imgtxtDiscrete4"
                        ComboOrder = 4
                        strSQL = "SELECT CGID AS ID,CGNAME AS Name,"
                        strSQL = strSQL & "0 As Sel, " & ComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        strSQL = strSQL & "FROM ClientGroup ORDER BY CGID"
                        CurrentCombo = "_SelectItem4"
                        Session("CurrentCombo") = 4
                        If Not Session("fDs_Filters") Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4"))
                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4")
                                gridStatements_PC.DataBind()
                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete5"
                        imgSender.Value = "imgtxtDiscrete5"
                        ComboOrder = 5
                        strSQL = "SELECT PGID AS ID,PGNAME AS Name,"
                        strSQL = strSQL & "0 As Sel, " & ComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        strSQL = strSQL & "FROM ProjectGroup ORDER BY PGID"
                        CurrentCombo = "_SelectItem5"
                        Session("CurrentCombo") = 5
                        If (Session("fDs_Filters") IsNot Nothing AndAlso CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing) Then
                            fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5"))
                            gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5")
                            gridStatements_PC.DataBind()
                            Exit Sub
                        End If
                End Select
                Dim dt As DataTable
                ' Reached only when the session has no table for this picker, because each branch
                ' above returns after rebinding an existing one.
                dt = gf_GetDataTable_NoDataSet(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                dt.TableName = CurrentCombo
                If (Session("fDs_Filters") Is Nothing) Then
                    Session("fDs_Filters") = New DataSet
                End If
                CType(Session("fDs_Filters"), DataSet).Tables.Add(dt)
                For i = 0 To dt.Columns.Count - 1
                    If dt.Columns(i).Caption = "Sel" Then
                        'Skip
                    Else
                        Dim gridColumn As System.Web.UI.WebControls.BoundColumn = New System.Web.UI.WebControls.BoundColumn
                        gridColumn.HeaderText = dt.Columns(i).Caption
                        gridColumn.DataField = dt.Columns(i).ColumnName
                        If dt.Columns(i).ColumnName = "ComboOrder" Or dt.Columns(i).ColumnName = "CustomValues" Or dt.Columns(i).ColumnName = "IsNumericValue" Then
                            gridColumn.Visible = False
                        Else
                            gridColumn.Visible = True
                        End If
                        gridStatements_PC.Columns.Add(gridColumn)
                    End If
                Next
                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables(CurrentCombo)
                gridStatements_PC.DataBind()

            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The four status checkboxes form two exclusive pairs; checking one clears its partner.
    ''' </summary>
    Protected Sub ChkActiveClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkActiveClients.CheckedChanged
        If ChkActiveClients.Checked = True Then
            ChkInActiveClients.Checked = False
        End If
    End Sub
    Protected Sub ChkInActiveClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkInActiveClients.CheckedChanged
        If ChkInActiveClients.Checked = True Then
            ChkActiveClients.Checked = False
        End If
    End Sub
    Protected Sub ChkActiveProjects_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkActiveProjects.CheckedChanged
        If ChkActiveProjects.Checked = True Then
            ChkInActiveProjects.Checked = False
        End If
    End Sub
    Protected Sub ChkInActiveProjects_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkInActiveProjects.CheckedChanged
        If ChkInActiveProjects.Checked = True Then
            ChkActiveProjects.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' fp_AddStatementTemplate runs first because it may clear cmbTemplates, which
    ''' fp_EnableDisableControls then tests.
    ''' </summary>
    Protected Sub cmbTemplates_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.TextChanged
        fp_AddStatementTemplate()
        fp_EnableDisableControls()
    End Sub

    ''' <summary>
    ''' With the custom option chosen and no template, every picker button is disabled. Otherwise
    ''' all five are enabled, regardless of the states the All-list handlers set.
    ''' </summary>
    Private Sub fp_EnableDisableControls()
        If StatementType.SelectedValue = "optCustomStat" And cmbTemplates.Text = "" Then
            imgtxtDiscrete1.Enabled = False
            imgtxtDiscrete2.Enabled = False
            imgtxtDiscrete3.Enabled = False
            imgtxtDiscrete4.Enabled = False
            imgtxtDiscrete5.Enabled = False
        Else
            imgtxtDiscrete1.Enabled = True
            imgtxtDiscrete2.Enabled = True
            imgtxtDiscrete3.Enabled = True
            imgtxtDiscrete4.Enabled = True
            imgtxtDiscrete5.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on every request, so the numeric-only key filters and the help link are attached each
    ''' time the page renders.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        txtAging.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtBalance.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/statements.htm',false);")

    End Sub

    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        PrvPrnReport("PV")
    End Sub

    ''' <summary>
    ''' Works like cmbDateShortCuts_SelectedIndexChanged for the exclusion range, but tests the
    ''' list's Text (its selected value) for "Custom".
    ''' </summary>
    Protected Sub cmbDateShortCuts1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDateShortCuts1.SelectedIndexChanged
        If cmbDateShortCuts1.Text = "Custom" Then Exit Sub
        Dim dtpFrom As Date
        Dim dtpTo As Date
        fb_SkipDDChange = True
        gp_selStaticDate(cmbDateShortCuts1.SelectedItem.Text, dtpFrom, dtpTo)
        dateFrom_EX.Text = dtpFrom
        dateTo_EX.Text = dtpTo
        fb_SkipDDChange = False
    End Sub

    ''' <summary>
    ''' The exclusion range inputs are usable only while exclusion is checked.
    ''' </summary>
    Protected Sub chkExclude_CheckedChanged(sender As Object, e As EventArgs) Handles chkExclude.CheckedChanged
        cmbDateShortCuts1.Enabled = chkExclude.Checked
        lblFROM_EX.Enabled = chkExclude.Checked
        dateFrom_EX.Enabled = chkExclude.Checked
        lblTO_EX.Enabled = chkExclude.Checked
        dateTo_EX.Enabled = chkExclude.Checked
        If PnlStatementType.Visible = True Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible = True Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The four email links map to the recipient modes of fp_EmailStatements.
    ''' </summary>
    Protected Sub lnkClient_Click(sender As Object, e As EventArgs) Handles lnkClient.Click
        fp_EmailStatements("Client")
    End Sub

    Protected Sub lnkClientManager_Click(sender As Object, e As EventArgs) Handles lnkClientManager.Click
        fp_EmailStatements("Client Manager")
    End Sub

    Protected Sub lnkSWPreview_Click(sender As Object, e As EventArgs) Handles lnkSWPreview.Click
        fp_EmailStatements("No Preview")
    End Sub

    Protected Sub lnkOther_Click(sender As Object, e As EventArgs) Handles lnkOther.Click
        fp_EmailStatements("Other")
    End Sub

    ''' <summary>
    ''' Saves a non-empty message, after gf_CleanString, under MESSAGE_RTF, where
    ''' fp_GetDisplaySettings reads it, then runs the client function LogoutNavigator. An empty box
    ''' leaves the saved message unchanged.
    ''' </summary>
    Private Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        If txtMessageonStatement.Text.Trim <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MESSAGE_RTF", gf_CleanString(txtMessageonStatement.Text), False, "")
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
End Class
