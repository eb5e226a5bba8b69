' Sets up the dashboard page on its first request. It first ends the response when the stored
' session ID does not match the current session or the user lacks dashboard permission. It then
' reads the user's saved settings to check or uncheck the four widget panels, copies the saved
' layout state into a hidden field, and picks a default report and year for each checked panel.
' The order matters: fp_GetDashboardSettings sets the checkboxes that fp_GetDashboardFilters
' reads. The Home.aspx referrer branch can uncheck Billing and Management before filters run, so
' those panels get no defaults. Every setting is read through gf_GetSettings with the session's
' connection and user ID.
Imports System.Web
Imports System.Web.UI

Partial Public Class Dashboard
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Eighteen flags, indexes 0 to 17, passed to fp_GetDashBoardSecurity together with
    ''' fb_ShowCharts.
    ''' </summary>
    Private fb_AllowReport(17) As Boolean
    ''' <summary>
    ''' Starts as True, and its value after fp_GetDashBoardSecurity decides what goes into
    ''' hdnDashboardSecurity.
    ''' </summary>
    Private fb_ShowCharts As Boolean = True

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored ID and the current SessionID is treated as an expired
        ' session. Response.End stops the page, so none of the setup below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Setup runs only on the first request. On postbacks the checkboxes and hidden fields keep
        ' their values through view state.
        If Not IsPostBack Then
            ' A permission value that compares equal to False ends the response with the
            ' permission message before any settings are read.
            If HttpContext.Current.Session("MainSecurity_Dashboard") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            fp_GetDashboardSettings()
            fp_GetDashboardState(hdnDashboardState)
            fp_GetDashBoardSecurity(fb_AllowReport, fb_ShowCharts)
            ' HiddenField.Value is a string, so the flag is stored as the text "True" or "False".
            If fb_ShowCharts = True Then ''Changes for not to render the chart which are restricted
                hdnDashboardSecurity.Value = True
            Else
                hdnDashboardSecurity.Value = False
            End If
            ' This branch needs both a non-empty ID parameter and a referrer URL containing
            ' Home.aspx. It then hides the bottom panel, widens the content area and unchecks
            ' Billing and Management.
            If Not Request("ID") = "" Then
                Dim strLast = Request.UrlReferrer
                ' UrlReferrer is Nothing when the request has no Referer header, so it is tested
                ' before use.
                If strLast IsNot Nothing AndAlso strLast.OriginalString.Contains("Home.aspx") Then
                    chkBilling.Checked = False
                    chkManagement.Checked = False
                    MaincontentDashBoard.Style.Remove("min-height")
                    MaincontentDashBoard.Style.Add("min-width", "920px")
                    pnlBottom.Style.Add("display", "none")
                End If
            End If
            fp_GetDashboardFilters()
        End If

    End Sub

    ''' <summary>
    ''' Each checked panel gets its report from the first of three sources that applies: the saved
    ''' "report|year" setting, a built-in default report, or the first entry of that panel's report
    ''' list. For example, a saved "Monthly Aging|2022" sets the report to "Monthly Aging" and the
    ''' year to "2022". A saved value without "|" throws at index 1; the Catch hands the error to
    ''' gp_ExceptionHandler, and the panels after it are left unset.
    ''' </summary>
    Private Sub fp_GetDashboardFilters()
        Dim ls_Value As String = String.Empty
        Dim ls_reportlist As String()
        ls_reportlist = Nothing
        Try
            If chkCompany.Checked = True Then
                ls_Value = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "DashboardFiltersCompany", "", True, HttpContext.Current.Session("gs_UserID"))
                If Not ls_Value = String.Empty Then
                    ' If the saved report is not allowed, the panel keeps its markup defaults and
                    ' no fallback is tried.
                    If Not fp_GetAllowedChartReportName(ls_Value.Split("|")(0)) = "" Then
                        defaultReportNameCompany.Value = ls_Value.Split("|")(0)
                        defaultYearCompany.Value = ls_Value.Split("|")(1)
                    End If
                Else
                    If Not fp_GetAllowedChartReportName("Monthly Aging") = "" Then
                        defaultReportNameCompany.Value = "Monthly Aging"
                        ' The year is the previous calendar year, so a request made in 2024 stores
                        ' "2023".
                        defaultYearCompany.Value = System.DateTime.Now.AddYears(-1).Year.ToString()
                    Else
                        ls_reportlist = gf_getReportFiltersForCompany()
                        ' The fallback applies only when the list has at least one entry and its
                        ' first entry is not empty.
                        If ls_reportlist.Length > 0 Then
                            If Not ls_reportlist(0) = String.Empty Then
                                defaultReportNameCompany.Value = ls_reportlist(0)
                                defaultYearCompany.Value = System.DateTime.Now.AddYears(-1).Year.ToString()
                            End If
                        End If
                    End If
                End If
            End If


            If chkManagement.Checked = True Then
                ls_Value = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "DashboardFiltersManagement", "", True, HttpContext.Current.Session("gs_UserID"))
                If Not ls_Value = String.Empty Then
                    If Not fp_GetAllowedChartReportName(ls_Value.Split("|")(0)) = "" Then
                        defaultReportNameBM.Value = ls_Value.Split("|")(0)
                        defaultYearBM.Value = ls_Value.Split("|")(1)
                    End If
                Else
                    ' The report name comes from the session's custom label. A label of "Client"
                    ' gives "Top Ten Clients". The year is the current year, unlike the Company
                    ' panel.
                    If Not fp_GetAllowedChartReportName("Top Ten " & Session("Client_CustomLabel") & "s") = "" Then
                        defaultReportNameBM.Value = "Top Ten " & Session("Client_CustomLabel") & "s"
                        defaultYearBM.Value = Today.Year
                    Else
                        ls_reportlist = gf_getReportFiltersForBM()
                        If ls_reportlist.Length > 0 Then
                            If Not ls_reportlist(0) = String.Empty Then
                                defaultReportNameBM.Value = ls_reportlist(0)
                                defaultYearBM.Value = System.DateTime.Now.AddYears(-1).Year.ToString()
                            End If
                        End If
                    End If
                End If
            End If

            If chkBilling.Checked = True Then
                ls_Value = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "DashboardFiltersBilling", "", True, HttpContext.Current.Session("gs_UserID"))
                If Not ls_Value = String.Empty Then
                    If Not fp_GetAllowedChartReportName(ls_Value.Split("|")(0)) = "" Then
                        defaultReportNameBilling.Value = ls_Value.Split("|")(0)
                        defaultYearbilling.Value = ls_Value.Split("|")(1)
                    End If
                Else
                    ' The built-in Billing default uses the current year. The list fallback below
                    ' uses the previous year.
                    If Not fp_GetAllowedChartReportName("Monthly Cash Flow") = "" Then
                        defaultReportNameBilling.Value = "Monthly Cash Flow"
                        defaultYearbilling.Value = Today.Year
                    Else
                        ls_reportlist = gf_getReportFiltersForBilling()
                        If ls_reportlist.Length > 0 Then
                            If Not ls_reportlist(0) = String.Empty Then
                                defaultReportNameBilling.Value = ls_reportlist(0)
                                defaultYearbilling.Value = System.DateTime.Now.AddYears(-1).Year.ToString()
                            End If
                        End If
                    End If
                End If
            End If

            If chkTE.Checked = True Then
                ls_Value = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "DashboardFiltersTE", "", True, HttpContext.Current.Session("gs_UserID"))
                If Not ls_Value = String.Empty Then
                    If Not fp_GetAllowedChartReportName(ls_Value.Split("|")(0)) = "" Then
                        defaultReportNameTE.Value = ls_Value.Split("|")(0)
                        defaultYearTE.Value = ls_Value.Split("|")(1)
                    End If
                Else
                    ' The "Billable Hours" default sets no year, so defaultYearTE keeps whatever
                    ' value it already has.
                    If Not fp_GetAllowedChartReportName("Billable Hours") = "" Then
                        defaultReportNameTE.Value = "Billable Hours"
                    Else
                        ls_reportlist = gf_getReportFiltersForTimeExpense()
                        If ls_reportlist.Length > 0 Then
                            If Not ls_reportlist(0) = String.Empty Then
                                defaultReportNameTE.Value = ls_reportlist(0)
                                defaultYearTE.Value = System.DateTime.Now.AddYears(-1).Year.ToString()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' WidgetsToShow holds pipe-separated name and flag pairs. For example, "Company|1|Billing|0"
    ''' checks Company, unchecks Billing and leaves Management and Time and Expense as they were. An
    ''' empty setting checks all four panels.
    ''' </summary>
    Private Sub fp_GetDashboardSettings()
        Dim ls_Widgets As String
        Dim as_Widgets As String()
        Try
            ls_Widgets = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WidgetsToShow", "", True, HttpContext.Current.Session("gs_UserID"))
            If Not ls_Widgets = "" Then
                as_Widgets = ls_Widgets.Split("|")
                ' The loop visits every element, flags included, but "1" and "0" match no case. A
                ' panel name in the last position would read past the end of the array, and the
                ' Catch would handle that error.
                For li_Widget = 0 To as_Widgets.Length - 1
                    ' The element is upper-cased before matching, so panel names match regardless
                    ' of case.
                    Select Case as_Widgets(li_Widget).ToUpper
                        Case "COMPANY"
                            If as_Widgets(li_Widget + 1) = "1" Then
                                chkCompany.Checked = True
                            Else
                                chkCompany.Checked = False
                            End If
                        Case "MANAGEMENT"
                            If as_Widgets(li_Widget + 1) = "1" Then
                                chkManagement.Checked = True
                            Else
                                chkManagement.Checked = False
                            End If
                        Case "BILLING"
                            If as_Widgets(li_Widget + 1) = "1" Then
                                chkBilling.Checked = True
                            Else
                                chkBilling.Checked = False
                            End If
                        Case "TIME AND EXPENSE"
                            If as_Widgets(li_Widget + 1) = "1" Then
                                chkTE.Checked = True
                            Else
                                chkTE.Checked = False
                            End If
                    End Select
                Next
            Else
                chkCompany.Checked = True
                chkManagement.Checked = True
                chkBilling.Checked = True
                chkTE.Checked = True
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the trimmed saved layout state into the given hidden field. If reading the setting
    ''' fails, the field keeps its previous value.
    ''' </summary>
    Private Sub fp_GetDashboardState(ByRef phdnState As WebControls.HiddenField)
        Dim ls_Value As String = String.Empty
        Try
            ls_Value = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "DashboardState", "", True, HttpContext.Current.Session("gs_UserID"))
            phdnState.Value = ls_Value.Trim()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ls_Value = Nothing
        End Try
    End Sub
End Class
