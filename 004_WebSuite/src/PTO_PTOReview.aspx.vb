''' <summary>
''' Serves a review screen for PTO requests. It reads the user's PTO permissions into ViewState
''' flags, turns a period choice, status checkboxes and an employee or group range into one WHERE
''' body, and shows the matching PTORequests rows in a custom-paged DataGrid. On first load the
''' order matters: permissions come first, then the ddViewBy items, the lookup table, the saved
''' checkboxes and the date boxes, and only then the grid bind, which refuses to run without dates.
''' Approve, reject, unapprove and delete act on every checked row and then rebind, while save and
''' the memo display work on the single selected row. Shared state lives in ViewState (permission
''' flags, employee filter, sort) and in Session (lookup table, saved WHERE, list of rejected
''' employees).
''' </summary>
Public Class PTO_PTOReview
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored Session("ID") differs from the current SessionID, as after the session
        ' was recreated, the page writes the expiry message and Response.End stops the request so
        ' no data is loaded.
        If Session("ID") <> Session.SessionID Then
            mdlGProc.gp_DisplaySessionTimeOutMessage("")
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If

        '*************  This page will not be rendered if the initial permissions are Full Control NO Access  - Begin  *************
        If Session("MainSecurity_PTO") = False Then
            ' A False MainSecurity_PTO flag blocks the whole page: only the permission message is
            ' written, and Response.End stops the request before any detailed permission is read.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request, postbacks included, unlike the initialisation block below.
        mdlWebUI.gp_AddGlobalClientVar(Me.Page)

        ' First load only: later postbacks rely on the control states kept between requests, so
        ' these calls must not rerun and overwrite the user's current choices.
        If Not Page.IsPostBack Then
            ' Must run first, because it writes the giPTO_* ViewState flags that
            ' fp_ImplementSecurities, fp_FillDD, fp_BindGrid and the grid's row handlers all read.
            fp_getUserSecurityPTO()

            fp_ImplementSecurities()

            ' ddViewBy needs its five entries bound before fp_FillDD reads its SelectedIndex to
            ' choose the lookup query.
            fp_FillCombos()
            fp_FillDD()
            ' Restores the saved status checkboxes before the first bind, so the grid opens with
            ' the user's last filter.
            fp_GetLastUserInfo()
            ' Fills txtDateFrom and txtDateTo from the period dropdown; fp_BindGrid exits with an
            ' alert unless both boxes hold dates, so this call must come before it.
            fp_FillDatedd()

            ' Default bind: page 0, 15 rows, newest DateRequested first.
            fp_BindGrid()
            gp_MessageAlert(10, Me.Page, False)

            ' A PTOID in the query string rebinds the grid to just that request and opens it as if
            ' the user had picked it.
            If Not IsNothing(Request.QueryString("PTOID")) AndAlso Request.QueryString("PTOID") <> "" Then
                ' The third parameter normally holds the ORDER BY clause; here it carries an extra
                ' AND PTOID condition appended after the WHERE body, so this bind has no ORDER BY.
                ' The PTOID passes through gf_AppendSQLInsertString with the "GUID" type for the
                ' session's data provider.
                fp_BindGrid(0, 15, " AND PTOID=" & gf_AppendSQLInsertString(Request.QueryString("PTOID").ToString, "GUID", Session("gs_DataProvider")))
                gridPTOReview.SelectedIndex = 0
                ' Called directly with Nothing arguments, which the handler does not use, to load
                ' the memos and the workflow link for row 0.
                gridPTOReview_SelectedIndexChanged(Nothing, Nothing)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads the per-user PTO_REVIEW_Setting value and restores the four filter checkboxes. The
    ''' value is a comma list written by fp_SaveDisplaySettings in the order approved, unapproved,
    ''' submitted, rejected. Each entry is a CInt of a Boolean, so "-1,0,0,-1" checks Approved and
    ''' Rejected because CBool("-1") is True.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim ls_sqlString As String
        Dim ls_SettingName As String

        Dim larrSettings() As String
        Dim ls_UserID As String

        ls_UserID = UCase(Session("gs_UserID"))

        ls_SettingName = "PTO_REVIEW_Setting"
        ls_sqlString = gf_GetSettings(Session("cnGlobal"), ls_SettingName, "0", True, ls_UserID)

        ' With the default "0", Split yields one element (UBound 0), so the test below fails and
        ' the checkboxes keep their markup state.
        larrSettings = Split(ls_sqlString, ",")

        If UBound(larrSettings) > 1 Then
            chkApprovedOnly.Checked = CBool(larrSettings(0))
            chkUnApprovedOnly.Checked = CBool(larrSettings(1))
            chkSubmittedOnly.Checked = CBool(larrSettings(2))
            chkRejectedOnly.Checked = CBool(larrSettings(3))
        End If
    End Sub

    ''' <summary>
    ''' Serialises the four status checkboxes as CInt values joined by commas, in the same order
    ''' fp_GetLastUserInfo reads them. CInt(True) is -1, so checking only Submitted gives
    ''' "0,0,-1,0". Any exception is swallowed, so closing the page still proceeds.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim ls_SettingString As String
        Dim ls_UserID As String

        ' The user ID is upper-cased here and in fp_GetLastUserInfo, so the setting is written and
        ' read under the same user key.
        ls_UserID = (Session("gs_UserID")).ToUpper

        Try

            ls_SettingString = CInt(chkApprovedOnly.Checked)
            ls_SettingString = ls_SettingString & "," & CInt(chkUnApprovedOnly.Checked)
            ls_SettingString = ls_SettingString & "," & CInt(chkSubmittedOnly.Checked)
            ls_SettingString = ls_SettingString & "," & CInt(chkRejectedOnly.Checked)

            gf_WriteSettings(Session("cnGlobal"), "PTO_REVIEW_Setting", ls_SettingString, True, ls_UserID)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the five View By choices from the session custom labels. fp_FillDD, ff_GetEmpQuery
    ''' and fp_PrintReport branch on SelectedIndex 0 to 4, so the array order is part of their
    ''' contract: 0 both kinds, 1 first label only (IsSub=0), 2 second label only (IsSub=-1), 3
    ''' first-label groups, 4 second-label groups.
    ''' </summary>
    Private Sub fp_FillCombos()
        Dim larr_list(4) As String
        larr_list(0) = "All " & Session("gs_Employee_CusLabels_0") & " and " & Session("VNDRCustonLabel") & ""
        larr_list(1) = Session("gs_Employee_CusLabels_0") & " Only"
        larr_list(2) = Session("VNDRCustonLabel") & " Only"
        larr_list(3) = Session("gs_Employee_CusLabels_0") & " Groups"
        larr_list(4) = Session("VNDRCustonLabel") & " Groups"

        ddViewBy.DataSource = larr_list
        ddViewBy.DataBind()
    End Sub

    ''' <summary>
    ''' Adds the client handlers after every event handler of the request has run, so the
    ''' workflow-link check sees the final SelectedIndex.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Turns the ddPTOPeriod choice into a From/To pair and writes it to the date boxes, which stay
    ''' disabled except for CUSTOM. Month-based cases find the first day by subtracting (day of
    ''' month - 1) days, then take one month later minus one day as the last day.
    ''' </summary>
    Private Sub fp_FillDatedd()
        txtDateTo.Enabled = False
        txtDateFrom.Enabled = False

        Dim ld_From As DateTime
        Dim ld_To As DateTime
        Dim li_Period As Integer

        Select Case ddPTOPeriod.SelectedValue.ToString.ToUpper
            ' ALL writes a fixed wide range directly. The final block below skips ALL because
            ' ld_From and ld_To stay unset in this case.
            Case "ALL"
                txtDateFrom.Text = CDate("1/1/1970").Date
                txtDateTo.Text = CDate("1/1/2099").Date
            Case "THIS MONTH"
                ld_From = CDate(Now.ToString)
                ld_To = CDate(Now.ToString)
                ' Day of month minus one; the week arguments have no effect for DateInterval.Day.
                ' On the 15th, li_Period is 14, so From steps back to the 1st, and To becomes the
                ' 1st of next month minus a day, the month's last day whether the month has 28, 30
                ' or 31 days.
                li_Period = Val(DatePart(DateInterval.Day, ld_From, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1

                ld_From = DateAdd(DateInterval.Day, -1 * li_Period, ld_From)
                ld_To = DateAdd(DateInterval.Month, 1, ld_From)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)
            Case "LAST MONTH"

                ' Applies the same first-to-last-day arithmetic to a date one month back, giving
                ' the whole previous calendar month.
                ld_From = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                ld_To = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                li_Period = Val(DatePart(DateInterval.Day, ld_From, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1

                ld_From = DateAdd(DateInterval.Day, -1 * li_Period, ld_From)
                ld_To = DateAdd(DateInterval.Month, 1, ld_From)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)
            Case "AS OF LAST MONTH"

                ' From is the fixed 1/1/1970 start. To ends on the last day of the previous month,
                ' using the same day-of-month arithmetic on a date one month back.
                ld_From = CDate(gf_ConvertDateToString("1", "1", "1970"))
                ld_To = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                li_Period = Val(DatePart(DateInterval.Day, ld_To, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1

                ld_To = DateAdd(DateInterval.Day, -1 * li_Period, ld_To)
                ld_To = DateAdd(DateInterval.Month, 1, ld_To)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)
            Case "THIS YEAR TO DATE"

                ' Subtracting DayOfYear - 1 days lands on 1 January of the current year; at
                ' DayOfYear 40 it steps back 39 days.
                ld_From = DateAdd(DateInterval.Day, (Today.DayOfYear - 1) * -1, Today)
                ld_To = CDate(Now.ToShortDateString)
            Case "THIS YEAR"
                ld_From = DateAdd(DateInterval.Day, (Today.DayOfYear - 1) * -1, Today)
                ' Twelve months after 1 January, minus one day, gives 31 December.
                ld_To = DateAdd(DateInterval.Month, 12, ld_From)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)
            Case "THIS FISCAL YEAR TO DATE"
                ' The fiscal-year start comes from Session("gs_CoFYBeginDate") and must parse as a
                ' date. In the full-year case below, the year ends 12 months later minus a day.
                ld_From = CDate(Session("gs_CoFYBeginDate"))
                ld_To = CDate(Now.ToShortDateString)
            Case "THIS FISCAL YEAR"
                ld_From = CDate(Session("gs_CoFYBeginDate"))
                ld_To = DateAdd(DateInterval.Month, 12, ld_From)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)
            ' Computes last month's first and last day as in LAST MONTH, then moves only From back
            ' one more month. On any day of the current month the range therefore covers the two
            ' whole previous months.
            Case "LAST 2 MONTHS"
                ld_From = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                ld_To = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                li_Period = Val(DatePart(DateInterval.Day, ld_From, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1

                ld_From = DateAdd(DateInterval.Day, -1 * li_Period, ld_From)
                ld_To = DateAdd(DateInterval.Month, 1, ld_From)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)
                ld_From = CDate(DateAdd(DateInterval.Month, -1, ld_From).ToString)
            Case "LAST 3 MONTHS"
                ld_From = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                ld_To = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                li_Period = Val(DatePart(DateInterval.Day, ld_From, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1

                ld_From = DateAdd(DateInterval.Day, -1 * li_Period, ld_From)
                ld_To = DateAdd(DateInterval.Month, 1, ld_From)
                ld_To = DateAdd(DateInterval.Day, -1, ld_To)

                ' Moving From back two months widens the range to three whole previous months,
                ' while To stays on last month's final day.
                ld_From = CDate(DateAdd(DateInterval.Month, -2, ld_From).ToString)
            ' CUSTOM enables the boxes and re-reads their text. CDate here needs both boxes to
            ' hold dates, and each value is rebuilt from day, month and year through
            ' gf_ConvertDateToString.
            Case "CUSTOM"
                txtDateTo.Enabled = True
                txtDateFrom.Enabled = True

                ld_From = CDate(gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year))
                ld_To = CDate(gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year))
        End Select

        ' .Date drops the time of day carried over from Now, so the boxes receive date-only
        ' values.
        If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom.Text = ld_From.Date
            txtDateTo.Text = ld_To.Date
        End If
    End Sub

    ''' <summary>
    ''' Attaches client script to the range boxes, memo areas and command links. The keyup handlers
    ''' call GetItems with 'PTOReviewTableAjax', the same Session key under which fp_FillDD stores
    ''' the lookup table, so the two names must stay in step.
    ''' </summary>
    Private Sub fp_AddControlAttributes()

        'Javascript Codes
        'Adding java script functionality to Combo Field txfFrom 
        txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOReviewTableAjax',true)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom')")

        'Adding java script functionality to Combo Field txfTo
        txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOReviewTableAjax',true)")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo')")

        ' Reject posts back only when PTORejectMessageConfirm returns a true value.
        lnkReject.Attributes.Add("onclick", "Javascript:return PTORejectMessageConfirm();")

        'Adding java script functionality to Memo Field txtAreaPTORequest
        txtAreaPTORequest.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTORequest.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        'Adding java script functionality to Memo Field txtAreaPTOApproval
        txtAreaPTOApproval.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTOApproval.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' Delete is cancelled on the client when the cmdDelete element is disabled or when the
        ' user declines the confirm box.
        lnkDelete.Attributes.Add("onclick", "Javascript:if(document.getElementById('cmdDelete').disabled==true){return false;} else{ return confirm('Are you sure you want to delete the PTO Request(s)?');}")

        ' With no selected row, the workflow link only shows WorkFlowAlert and returns false,
        ' which suppresses the postback. gridPTOReview_SelectedIndexChanged installs the
        ' window-opening handler once a row is selected.
        If gridPTOReview.SelectedIndex = -1 Then
            lnkWorkFlow.Attributes.Remove("onclick")
            lnkWorkFlow.Attributes.Add("onclick", "WorkFlowAlert(); return false;")
        End If
    End Sub

    ''' <summary>
    ''' Stores an employee filter in ViewState gs_EmpFilter based on the permission flags and builds
    ''' the lookup query for the current View By mode. It also wires the full-list buttons with
    ''' matching parameters and puts the result in Session("PTOReviewTableAjax"). Errors are
    ''' swallowed, leaving the earlier Session table in place.
    ''' </summary>
    Private Sub fp_FillDD()
        '****************************************************************
        'Purpose:   Initialize Combo controls from their respective tables.
        '****************************************************************

        Dim ldt_List As DataTable = Nothing
        Dim lsql_String As String = ""

        ' Three tiers apply. Without all-employee access, managers see themselves plus the
        ' employees whose EmpManager is them, and other users see only themselves. With
        ' all-employee access, the list is limited by the From/To range through ff_GetEmpQuery,
        ' plus the SUPERVISOR ID.
        If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
            If Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True Then
                ' only certain employees
                Me.ViewState("gs_EmpFilter") = "AND ((EmployeeID = '" & Session("gs_UserID") & "') OR EmployeeID in (" _
                    & " SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID") & "')) "
            Else
                Me.ViewState("gs_EmpFilter") = "AND (EmployeeID = '" & Session("gs_UserID") & "') "
            End If
        Else
            Me.ViewState("gs_EmpFilter") = "AND (EmployeeID IN (" & ff_GetEmpQuery() & ") OR EmployeeID='SUPERVISOR') "
        End If

        Try
            Dim li_Index As Integer
            Dim li_IsSub As Integer

            ' Fill From and To based on the View By dropdown
            Select Case ddViewBy.SelectedIndex
                Case 0
                    ' SQL Server uses + and coalesce, and any other provider gets the &
                    ' concatenation form without a null guard. Each row yields the ID as ProjectID
                    ' and "ID |. name" as ID, with the same two column names in every case.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsql_String = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsql_String = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lsql_String = lsql_String & " FROM Employee WHERE Status = 'Active' "
                    lsql_String = lsql_String & Me.ViewState("gs_EmpFilter") & ";"
                    ' li_Index and li_IsSub are passed to GetFullList as txtBx and ReqObj below,
                    ' and each View By case sets its own pair.
                    li_Index = 2
                    li_IsSub = 1
                Case 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsql_String = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsql_String = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lsql_String = lsql_String & " FROM Employee WHERE Status = 'Active' AND IsSub=0 "
                    lsql_String = lsql_String & Me.ViewState("gs_EmpFilter") & ";"
                    li_Index = 1
                    li_IsSub = 0
                Case 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsql_String = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsql_String = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lsql_String = lsql_String & " FROM Employee WHERE Status = 'Active' AND IsSub=-1 "
                    lsql_String = lsql_String & Me.ViewState("gs_EmpFilter") & ";"
                    li_Index = 1
                    li_IsSub = 2
                ' Group modes list active EmployeeGroup rows split by IsVendorGroup and, unlike
                ' the employee modes, do not apply gs_EmpFilter.
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsql_String = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        lsql_String = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If
                    lsql_String = lsql_String & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"
                    li_Index = 6
                    li_IsSub = 0
                Case 4
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsql_String = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        lsql_String = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If

                    lsql_String = lsql_String & " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"
                    li_Index = 26
                    li_IsSub = 0
            End Select

            ' Both full-list buttons pass the same mode pair and the two permission flags; they
            ' differ only in the target textbox name.
            imgListFrom.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & CStr(li_Index) & "&ReqObj=" & CStr(li_IsSub) & _
                            "&reqtextbxName=txtFrom" & "&flts=True" & "&TERUDNUrTEs=" & Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") & _
                            "&EmpMNGR=" & Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','divFullList','txtFrom');")
            imgListTo.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & CStr(li_Index) & "&ReqObj=" & CStr(li_IsSub) & _
                            "&reqtextbxName=txtTo" & "&flts=True" & "&TERUDNUrTEs=" & Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") & _
                            "&EmpMNGR=" & Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','divFullList','txtTo');")

            ldt_List = gf_GetDataTable(Session("CnGlobal"), lsql_String, 1, 10, Session("MaximumRecords"), True)
            ' Kept in Session under the name the keyup handlers pass to GetItems.
            ' ddViewBy_SelectedIndexChanged refreshes it whenever the mode changes.
            Session("PTOReviewTableAjax") = ldt_List

        Catch ex As Exception

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The range values belong to the old mode (employee IDs versus group IDs), so they are cleared
    ''' before the lookup is rebuilt.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        txtFrom.Text = ""
        txtTo.Text = ""
        fp_FillDD()
        txtFrom.Focus()
    End Sub

    ''' <summary>
    ''' Builds one WHERE body from the date range, status checkboxes, permission tier and any posted
    ''' search, counts the matching rows for custom paging, then binds one page. The body starts
    ''' after "(DateRequested BETWEEN " and closes that parenthesis itself, so it is valid only with
    ''' that prefix, as in the Session copy, the count and the select. pSortField is appended last
    ''' and usually holds the ORDER BY.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Int16 = 0, Optional ByVal pPageSize As Int16 = 15, Optional ByVal pSortField As String = " ORDER BY DateRequested DESC;")

        Dim ls_Query As String
        Dim ldt_list As New DataTable
        Dim ls_From As String
        Dim ls_To As String
        Dim ls_WhereString As String = ""

        ' A date box that holds no date (a custom period typed by hand) is refused before CDate.
        If Not IsDate(txtDateFrom.Text) OrElse Not IsDate(txtDateTo.Text) Then
            ' Returns before touching the grid, so the grid keeps the rows from the previous bind.
            Alert.Show("Please enter a valid date", "", False, "", Page.Title)
            Exit Sub
        End If
        ' Both boxes are reparsed into the string form that MakeUSDATE receives below.
        ls_From = gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year)
        ls_To = gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year)

        Dim ls_ApprovalStatusString As String = ""

        Try
            ls_WhereString = ""

            ' Jet date literals use # delimiters and other providers use quoted strings. The
            ' trailing ") " closes the BETWEEN group opened by the prefix.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ls_WhereString = "#" & MakeUSDATE(CDate(ls_From), False) & "# AND #" & MakeUSDATE(CDate(ls_To), False) & "#) "
            Else
                ls_WhereString = "'" & MakeUSDATE(CDate(ls_From), False) & "' AND '" & MakeUSDATE(CDate(ls_To), False) & "') "
            End If

            ' Checked statuses are ORed together. The codes match the grid tooltips: 1 Submitted,
            ' 2 Approved, 3 Forward, 4 Rejected. Approved plus Rejected gives (ApprovalStatus=2 OR
            ' ApprovalStatus = 4). Unapproved (<> 2) already includes 1, 3 and 4, so adding
            ' Submitted or Rejected to it narrows nothing.
            If chkApprovedOnly.Checked = True Then
                ls_ApprovalStatusString = "ApprovalStatus=2"
            End If
            If chkUnApprovedOnly.Checked = True Then
                ls_ApprovalStatusString = ls_ApprovalStatusString & If(ls_ApprovalStatusString.Trim = "", "ApprovalStatus <> 2", " OR ApprovalStatus <> 2")
            End If
            If chkSubmittedOnly.Checked = True Then
                ls_ApprovalStatusString = ls_ApprovalStatusString & If(ls_ApprovalStatusString.Trim = "", "(ApprovalStatus = 1 OR ApprovalStatus = 3)", " OR (ApprovalStatus = 1 OR ApprovalStatus = 3)")
            End If
            If chkRejectedOnly.Checked = True Then
                ls_ApprovalStatusString = ls_ApprovalStatusString & If(ls_ApprovalStatusString.Trim = "", "ApprovalStatus = 4", " OR ApprovalStatus = 4")
            End If
            ' When no box is checked, the fallback matches every non-null status, so only the date
            ' and permission filters apply.
            If ls_ApprovalStatusString.Trim = "" Then
                ls_ApprovalStatusString = "(ApprovalStatus IS NOT NULL) OR (ApprovalStatus > 0)"
            End If

            ls_WhereString = ls_WhereString & " AND (" & ls_ApprovalStatusString & ")"

            ' Uses the same three permission tiers as gs_EmpFilter in fp_FillDD, written against
            ' PTORequests.EmployeeID.
            If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
                If Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True Then
                    'Only logged in user and employees whos Manager = Logged In UserID
                    ls_WhereString += "AND ((PTORequests.EmployeeID = '" & Session("gs_UserID") & "') OR PTORequests.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID") & "')) "
                Else
                    'just logged in user 
                    ls_WhereString += "AND (PTORequests.EmployeeID = '" & Session("gs_UserID") & "') "
                End If
            Else
                ls_WhereString += "AND (PTORequests.EmployeeID IN (" & ff_GetEmpQuery() & ") or PTORequests.EmployeeID='SUPERVISOR') "
            End If

            ' Saved before any search terms are added, so the Session copy holds only the date,
            ' status and permission filters.
            Session("PTOReview_SQL_WHERE") = " WHERE (DateRequested BETWEEN " & ls_WhereString

            'FindKeywords
            Dim ls_SelectedSearch As String
            ' A posted search value containing "UID:" picks one request by the text after the
            ' first "UID:", with quotes doubled. Any other value is turned into a condition by
            ' clsSearch.WSSearch for the PTORequests module.
            ls_SelectedSearch = IIf(Request.Form(postEventArgumentID) Is Nothing, String.Empty, Request.Form(postEventArgumentID))

            If ls_SelectedSearch <> String.Empty Then
                If ls_SelectedSearch.Contains("UID:") Then
                    ls_WhereString &= " AND PTOID = '" & ls_SelectedSearch.Split(New String() {"UID:"}, StringSplitOptions.None)(1).Replace("'", "''") & "'"
                Else
                    ls_WhereString &= " AND " & New clsSearch.WSSearch(clsSearch.enModule.PTORequests).GetWhereClause(ls_SelectedSearch)
                End If
            End If

            Dim lo_Count As Object
            ' Counts with the same body but without pSortField, so VirtualItemCount follows the
            ' filter while the grid is bound one page at a time.
            lo_Count = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PTORequests WHERE (DateRequested BETWEEN " & ls_WhereString, Session("cnGlobal"))

            ' An empty scalar result gives a count of 0.
            If lo_Count <> "" Then
                gridPTOReview.VirtualItemCount = CInt(lo_Count)
            Else
                gridPTOReview.VirtualItemCount = 0
            End If
            gridPTOReview.CurrentPageIndex = pCurrentPage

            ls_Query = "SELECT *" & _
                " FROM PTORequests" & _
                " WHERE (DateRequested BETWEEN " & ls_WhereString & pSortField

            ' Binds only page pCurrentPage of pPageSize rows, which the grid shows under the
            ' VirtualItemCount set above.
            ldt_list = gf_GetDataTable(Session("CnGlobal"), ls_Query, pCurrentPage, pPageSize, Session("MaximumRecords"), False)

            gridPTOReview.DataSource = ldt_list
            gridPTOReview.DataBind()

            ' Delete stays off after each reload until a row is selected and the permission allows
            ' it.
            lnkDelete.Enabled = False

            'Clears the Memos after every grid reload.
            txtAreaPTOApproval.Value = ""
            txtAreaPTORequest.Value = ""

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns a SELECT of EmployeeIDs that fp_FillDD and fp_BindGrid place inside IN (...) for
    ''' users with all-employee access. When either range box is blank there is no range. Otherwise
    ''' the trimmed From/To text, with quotes doubled, bounds EmployeeID in modes 0-2, or EGID in
    ''' group modes 3-4, which join EmployeeGroupDetail and keep IsSub = 0 or IsSub &lt;&gt; 0.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim ls_Query As String

        ls_Query = "SELECT EmployeeID FROM Employee "

        Try
            Select Case ddViewBy.SelectedIndex
                Case 0
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        ls_Query = "SELECT EmployeeID  FROM Employee "
                    Else
                        ls_Query = "SELECT EmployeeID FROM Employee where EmployeeID Between '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "'"
                    End If
                    Exit Select
                Case 1
                    'Gets All Customers and entries between From and To
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        ls_Query = "SELECT EmployeeID FROM Employee where isSub=0"
                    Else
                        ls_Query = "SELECT EmployeeID FROM Employee WHERE EmployeeID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "' AND isSub=0 "
                    End If
                Case 2
                    'Gets All Vendors and entries between From and To
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        ls_Query = "SELECT EmployeeID FROM Employee where isSub=-1"
                    Else
                        ls_Query = "SELECT EmployeeID FROM Employee WHERE EmployeeID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "' AND isSub=-1 "
                    End If
                Case 3
                    'Gets All Customer Groups and entries between From and To
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        ls_Query = "SELECT EmployeeID  FROM Employee"
                    Else
                        ls_Query = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN employeeGroupDetail ON  employeeGroupDetail.EmployeeID=Employee.EmployeeID " & _
                        " WHERE EGID between '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "' AND Employee.IsSub=0"
                    End If
                Case 4
                    'Gets All Vendor Groups and entries between From and To
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        ls_Query = "SELECT EmployeeID  FROM Employee"
                    Else
                        ls_Query = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN EmployeeGroupDetail ON " & _
                        " EmployeeGroupDetail.EmployeeID=Employee.EmployeeID " & _
                        " WHERE EGID between '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "' AND Employee.IsSub <>0 "
                    End If
            End Select

            Return ls_Query

        Catch ex As Exception

        End Try

        Return ls_Query

    End Function

    ''' <summary>
    ''' Sets all six giPTO_* ViewState flags to True, then clears those whose entry in the security
    ''' string is 0, but only when security is on and the user is not SUPERVISOR. The string holds
    ''' single-character values at even positions, one separator apart. "1|0|1|1|0|1" reads
    ''' positions 0, 2, 4, and so on, into 1,0,1,1,0,1, which clears update/delete and all-employee
    ''' access.
    ''' </summary>
    Private Function fp_getUserSecurityPTO() As Boolean
        Const li_AllowRead As Short = 0
        Const li_AllowUpdateDelete As Short = 1
        Const li_AllowPrint As Short = 2
        Const li_AllowApproveReject As Short = 3
        Const li_AllowReadUpdateAllEmployeeData As Short = 4
        Const li_AllowReadUpdateEmployeeIManage As Short = 5
        Dim ll_BitPosition As Short
        Dim li_SecurityIndex As Short

        Dim ls_SecurityString As String = ""
        Dim larrUserSecurities(6) As Byte

        'A little house keeping will go a long way to make this screen work both 
        'when user has some permission set and when the super visor logs in
        Me.ViewState("giPTO_AllowRead") = True
        Me.ViewState("giPTO_AllowUpdateDelete") = True
        Me.ViewState("giPTO_AllowPrint") = True
        Me.ViewState("giPTO_AllowApproveReject") = True
        Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True
        Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True

        ' Defaults every slot to 1, so an entry missing from a short string, or one that fails
        ' CByte, leaves that permission granted.
        For ll_BitPosition = li_AllowRead To 6
            larrUserSecurities(ll_BitPosition) = CByte("1")
        Next

        ls_SecurityString = gf_GetSecuritySettings(49, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Empty fields become 1. Replace does not rescan text it has just produced, so a run of
        ' empty fields needs repeats: "0|||1" becomes "0|1||1", then "0|1|1|1".
        ls_SecurityString = ls_SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' A failing conversion or an index beyond the array is caught and skipped, while
        ' li_SecurityIndex still advances, so later values keep their positions.
        For ll_BitPosition = li_AllowRead To Len(Trim(ls_SecurityString)) - 1 Step 2
            Try
                larrUserSecurities(li_SecurityIndex) = CByte(ls_SecurityString.Substring(ll_BitPosition, 1))
            Catch
            End Try
            li_SecurityIndex = li_SecurityIndex + 1
        Next

        ' Supervisor gets the full control even though the value comes as false
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If larrUserSecurities(li_AllowRead) = 0 Then
                Me.ViewState("giPTO_AllowRead") = False
            End If
            If larrUserSecurities(li_AllowUpdateDelete) = 0 Then
                Me.ViewState("giPTO_AllowUpdateDelete") = False
            End If
            If larrUserSecurities(li_AllowPrint) = 0 Then
                Me.ViewState("giPTO_AllowPrint") = False
            End If
            If larrUserSecurities(li_AllowApproveReject) = 0 Then
                Me.ViewState("giPTO_AllowApproveReject") = False
            End If
            If larrUserSecurities(li_AllowReadUpdateAllEmployeeData) = 0 Then
                Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False
            End If
            If larrUserSecurities(li_AllowReadUpdateEmployeeIManage) = 0 Then
                Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False
            End If
        End If

    End Function


    ''' <summary>
    ''' Applies the flags to the page. Missing Read ends the response with the permission message,
    ''' and the other flags disable their links. lnkUnapprove is disabled when either approve/reject
    ''' or update/delete is missing, so it needs both.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        '*************  This page will not be rendered if the initial permissions are (Full Control NO Access)  - Begin  *************

        'Don't allow user with no Read security to view the PTO Review page.
        If Me.ViewState("giPTO_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Don't allow user with no Print security to print from the PTO Review page.
        If Me.ViewState("giPTO_AllowPrint") = False Then
            lnkPrint.Enabled = False

            lnkPrintPTO1.Enabled = False
            lnkPrintPTO2.Enabled = False
            lnkPrintPTO3.Enabled = False
        End If

        'Don't allow user with no Approve Reject security to approve/reject a PTO.
        If Me.ViewState("giPTO_AllowApproveReject") = False Then
            lnkReject.Enabled = False
            lnkApprove.Enabled = False
            lnkUnapprove.Enabled = False
        End If

        'Don't allow user with no Update or Delete to Save or Delete PTO Request
        If Me.ViewState("giPTO_AllowUpdateDelete") = False Then
            lnkDelete.Enabled = False
            lnkSave.Enabled = False
            lnkUnapprove.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Only recomputes the date boxes. The grid keeps its rows until something calls fp_BindGrid,
    ''' such as lnkRefresh.
    ''' </summary>
    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        fp_FillDatedd()
        ddPTOPeriod.Focus()
    End Sub

    ''' <summary>
    ''' For each checked row, sets ApprovalStatus 2 and ApprovedBy and records a workflow entry.
    ''' When the employee's &lt;ID&gt;_NOTIFY_PTOAPPREJ_VIA_EMAIL setting is true, it also notifies
    ''' by email, message or both. Columns used: Cells(0) PTOID, Cells(4) employee ID, Cells(13)
    ''' text passed to the workflow. An exception ends the loop and leaves later rows untouched, but
    ''' the grid is still rebound on the current page.
    ''' </summary>
    Protected Sub fp_ApprovePTO()
        '***************************************************************
        'Purpose: Marks the selected PTO Requests as Approved
        'Inputs:  None
        'Returns: Nothing
        '***************************************************************
        Dim i As Integer
        Dim ls_Query As String = ""
        Dim ls_FromAddress As String

        Try
            ' The sender address is read once for all notifications in this call.
            ls_FromAddress = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "SMTP_EMAIL_FROM", "", False, "")


            For i = 0 To gridPTOReview.Items.Count - 1
                ' Cells(1) here and Cells(2) elsewhere find the same checkbox: a TableCell is not
                ' a naming container, so FindControl searches the whole row.
                If CType(gridPTOReview.Items(i).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True Then

                    ls_Query = "UPDATE PTORequests SET ApprovalStatus = 2, ApprovedBy='" & Session("gs_UserID") & "'"

                    ' SQL Server takes the GUID as a quoted '{...}' string, and other providers
                    ' get the {guid {...}} literal.
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_Query = ls_Query & " WHERE PTOID ='{" & gridPTOReview.Items(i).Cells(0).Text.Trim & "}'"
                    Else
                        ls_Query = ls_Query & " WHERE PTOID = {guid {" & gridPTOReview.Items(i).Cells(0).Text.Trim & "}}"
                    End If

                    gf_ExecuteQuery(Session("cnGlobal"), ls_Query)

                    gf_WriteToWorkFlow(gridPTOReview.Items(i).Cells(0).Text.Trim, 16, 2, Session("gs_UserID"), "", gridPTOReview.Items(i).Cells(13).Text.Replace("&nbsp;", ""), "Billing and Payroll", Nothing, Nothing, "", -1)

                    ' The setting name is prefixed by the upper-cased employee ID. Its default "0"
                    ' converts to False, so employees without the setting get no notification.
                    If CBool(gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), gridPTOReview.Items(i).Cells(4).Text.Trim.ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0", False, "")) Then

                        Dim ls_ToAdddress_temp As String
                        Dim ls_NotifByWhich_temp As String
                        ls_NotifByWhich_temp = String.Empty


                        ls_NotifByWhich_temp = gf_GetSettings(Session("cnGlobal"), gridPTOReview.Items(i).Cells(4).Text.Trim.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                        ' Channel codes: 1 email, 2 message, 3 or anything else both. An email
                        ' goes out only when the employee has a non-empty EmpEmail, while the
                        ' message does not depend on it.
                        If ls_NotifByWhich_temp = "1" Then
                            ls_NotifByWhich_temp = "Email"
                        ElseIf ls_NotifByWhich_temp = "2" Then
                            ls_NotifByWhich_temp = "Message"
                        ElseIf ls_NotifByWhich_temp = "3" Then
                            ls_NotifByWhich_temp = "Both"
                        Else
                            ls_NotifByWhich_temp = "Both"
                        End If

                        ls_ToAdddress_temp = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & gridPTOReview.Items(i).Cells(4).Text.Trim & "';", Session("cnGlobal"))

                        If ls_NotifByWhich_temp.ToUpper = "BOTH" OrElse ls_NotifByWhich_temp.ToUpper = "EMAIL" Then
                            If ls_ToAdddress_temp <> "" Then
                                gf_SendEmail(ls_ToAdddress_temp, "", "", ls_FromAddress, (Session("gs_UserID") & " has approved your Personal Time Off request"), (Session("gs_UserID") & " has approved your Personal Time Off request"))
                            End If
                        End If

                        If ls_NotifByWhich_temp.ToUpper = "BOTH" OrElse ls_NotifByWhich_temp.ToUpper = "MESSAGE" Then
                            gf_SendMessage((Session("gs_UserID") & " has approved your Personal Time Off request"), gridPTOReview.Items(i).Cells(4).Text.Trim, CStr(Session("gs_UserID")))
                        End If
                    End If

                End If
            Next
        Catch ex As Exception
        End Try
        ' Sits outside the Try so the grid shows whatever rows were updated, even after a failure.
        fp_BindGrid(gridPTOReview.CurrentPageIndex)

    End Sub

    ''' <summary>
    ''' Wires the select-all header checkbox and each row checkbox to client script, and sets the
    ''' status tooltips from Cells(12).
    ''' </summary>
    Protected Sub gridPTOReview_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPTOReview.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            'Add Java functionality to the CheckBox chkSelectHeader
            If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then
                ' CStr(Not flag).ToLower turns the permission into a JavaScript literal. With
                ' update/delete allowed, Not True gives "false", so checking the header enables
                ' lnkDelete, and unchecking it disables both delete controls.
                CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelect','gridPTOReview',3);if(document.getElementById('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "').checked==true){document.getElementById('lnkDelete').disabled=" & CStr(Not (Me.ViewState("giPTO_AllowUpdateDelete"))).ToLower & "; bindWorkflowIcon(true); } else {document.getElementById('cmdDelete').disabled=true;document.getElementById('lnkDelete').disabled=true; bindWorkflowIcon(false); }")
            End If
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            'Add Java functionality to the CheckBox chkSelect
            If e.Item.FindControl("chkSelect") IsNot Nothing Then
                CType(e.Item.FindControl("chkSelect"), CheckBox).Attributes.Add("onclick", "javascript:if(document.getElementById('" & CType(e.Item.FindControl("chkSelect"), CheckBox).ClientID & "').checked==true){document.getElementById('lnkDelete').disabled=" & CStr(Not (Me.ViewState("giPTO_AllowUpdateDelete"))).ToLower & ";} else {  bindWorkflowIcon(false);  }")
            End If

            'Setting up images for columns
            If e.Item.FindControl("imgStatusButton") IsNot Nothing Then
                ' Codes 1-4 map to Submitted, Approved, Forward and Rejected; any other value
                ' leaves the image without a tooltip.
                If e.Item.Cells(12).Text = "1" Then
                    CType(e.Item.FindControl("imgStatusButton"), System.Web.UI.WebControls.Image).ToolTip = "Submitted"
                ElseIf e.Item.Cells(12).Text = "2" Then
                    CType(e.Item.FindControl("imgStatusButton"), System.Web.UI.WebControls.Image).ToolTip = "Approved"
                ElseIf e.Item.Cells(12).Text = "3" Then
                    CType(e.Item.FindControl("imgStatusButton"), System.Web.UI.WebControls.Image).ToolTip = "Forward"
                ElseIf e.Item.Cells(12).Text = "4" Then
                    CType(e.Item.FindControl("imgStatusButton"), System.Web.UI.WebControls.Image).ToolTip = "Rejected"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebinds with the default ORDER BY, which drops any column sort, then marks row 0 as
    ''' selected. Unlike Page_Load it does not call the selection handler, so the memo boxes stay as
    ''' fp_BindGrid cleared them. Errors are swallowed.
    ''' </summary>
    Protected Sub gridPTOReview_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridPTOReview.PageIndexChanged

        Try
            gridPTOReview.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(e.NewPageIndex)
            gridPTOReview.SelectedIndex = 0
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Loads RequestMemo and AdminMemo for the selected row (PTOID in Cells(0)) into the memo areas
    ''' through CRTF2Text and ticks the row's checkbox. It also enables delete per permission and
    ''' points the workflow link at frmWorkflow for this PTOID. The memo boxes are cleared first, so
    ''' a row with null memos shows empty ones. Failures go to gp_ExceptionHandler, and the reader
    ''' is closed in Finally.
    ''' </summary>
    Protected Sub gridPTOReview_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridPTOReview.SelectedIndexChanged
        Dim ls_Select As String = ""
        Dim lReader As IDataReader = Nothing

        txtAreaPTORequest.Value = ""
        txtAreaPTOApproval.Value = ""

        Dim lPTOID As String = ""

        Try
            lPTOID = gridPTOReview.SelectedItem.Cells(0).Text.Trim

            CType(gridPTOReview.SelectedItem.Cells(2).FindControl("chkSelect"), CheckBox).Checked = True

            ls_Select = "SELECT RequestMemo, AdminMemo FROM PTORequests WHERE PTOID = "
            ' Jet gets the {guid {...}} literal, and any other provider gets the quoted '{...}'
            ' string.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ls_Select = ls_Select & "{guid {" & lPTOID & "}}"
            Else
                ls_Select = ls_Select & "'{" & lPTOID & "}'"
            End If

            lReader = gf_ExecuteReader(ls_Select, Session("cnGlobal"))

            If lReader.Read Then
                If Not IsDBNull(lReader("RequestMemo")) Then
                    txtAreaPTORequest.Value = CRTF2Text(CStr(lReader("RequestMemo")))
                End If

                If Not IsDBNull(lReader("AdminMemo")) Then
                    txtAreaPTOApproval.Value = CRTF2Text(CStr(lReader("AdminMemo")))
                End If
            End If

            gp_CloseReader(lReader)

            lnkDelete.Enabled = Me.ViewState("giPTO_AllowUpdateDelete")

            If lPTOID.ToString <> "" Then
                lnkWorkFlow.Attributes.Remove("onclick")
                lnkWorkFlow.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & lPTOID.ToString & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();return false;")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")

        Finally
            gp_CloseReader(lReader)
        End Try

    End Sub

    ''' <summary>
    ''' Rejects checked rows whose status in Cells(12) is 1 or 3, the Submitted and Forward codes,
    ''' and leaves other checked rows as they are. Each rejection sets ApprovalStatus 4, writes a
    ''' workflow entry and notifies as in fp_ApprovePTO. Employee IDs of every checked row, rejected
    ''' or not, are gathered in ls_ChkCheck for the follow-up message.
    ''' </summary>
    Protected Sub fp_RejectPTORequest()
        'Marks the selected PTO Requests as Rejected 
        Dim i As Integer
        Dim ls_query As String = ""
        Dim ls_ChkCheck As String = ""
        Dim ls_FromAddress As String = ""
        Dim ls_ToAddress As String = ""
        Dim ls_NotifByWhich As String

        ' Read once, outside the Try, and shared by every notification in the loop.
        ls_FromAddress = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "SMTP_EMAIL_FROM", "", False, "")

        Try

            For i = 0 To gridPTOReview.Items.Count - 1

                If CType(gridPTOReview.Items(i).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True Then
                    If Not IsDBNull(gridPTOReview.Items(i).Cells(12).Text.Trim) Then

                        ' Added before the status test, so an employee whose checked row was not
                        ' rejected is still listed. Repeats are kept, so two rows for E1 give
                        ' "E1,E1,".
                        ls_ChkCheck = ls_ChkCheck + gridPTOReview.Items(i).Cells(4).Text.Trim + ","

                        ' CDbl needs numeric cell text; a failure jumps to the Catch and ends the
                        ' loop.
                        If CDbl(gridPTOReview.Items(i).Cells(12).Text.Trim) = 1 Or CDbl(gridPTOReview.Items(i).Cells(12).Text.Trim) = 3 Then

                            ls_query = "UPDATE PTORequests SET ApprovalStatus = 4, ApprovedBy='" & Session("gs_UserID") & "'"

                            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                                ls_query = ls_query & " WHERE PTOID ='{" & gridPTOReview.Items(i).Cells(0).Text.Trim & "}'"
                            Else
                                ls_query = ls_query & " WHERE PTOID = {guid {" & gridPTOReview.Items(i).Cells(0).Text.Trim & "}}"
                            End If
                            gf_ExecuteQuery(Session("cnGlobal"), ls_query)

                            gf_WriteToWorkFlow(gridPTOReview.Items(i).Cells(0).Text.Trim, 16, 4, Session("gs_UserID"), "", gridPTOReview.Items(i).Cells(13).Text.Replace("&nbsp;", ""), "Billing and Payroll", Nothing, Nothing, "", -1)

                            If CBool(gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), gridPTOReview.Items(i).Cells(4).Text.Trim.ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0", False, "")) Then

                                ls_ToAddress = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & gridPTOReview.Items(i).Cells(4).Text.Trim & "';", Session("cnGlobal"))

                                ls_NotifByWhich = gf_GetSettings(Session("cnGlobal"), gridPTOReview.Items(i).Cells(4).Text.Trim.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                                If ls_NotifByWhich = "1" Then
                                    ls_NotifByWhich = "Email"
                                ElseIf ls_NotifByWhich = "2" Then
                                    ls_NotifByWhich = "Message"
                                ElseIf ls_NotifByWhich = "3" Then
                                    ls_NotifByWhich = "Both"
                                Else
                                    ls_NotifByWhich = "Both"
                                End If

                                If ls_NotifByWhich.ToUpper = "BOTH" OrElse ls_NotifByWhich.ToUpper = "EMAIL" Then
                                    If ls_ToAddress <> "" Then
                                        gf_SendEmail(ls_ToAddress, "", "", ls_FromAddress, (Session("gs_UserID") & " has rejected your Personal Time Off request"), (Session("gs_UserID") & " has rejected your Personal Time Off request"))
                                    End If
                                End If

                                If ls_NotifByWhich.ToUpper = "BOTH" OrElse ls_NotifByWhich.ToUpper = "MESSAGE" Then
                                    gf_SendMessage((Session("gs_UserID") & " has rejected your Personal Time Off request"), gridPTOReview.Items(i).Cells(4).Text.Trim, CStr(Session("gs_UserID")))
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            'Launch message, if needed
            If HiddenMessage.Value = 1 Then
                'Reset message flag so the next Reject request shows a new message
                HiddenMessage.Value = 0
                ' Runs only when the HiddenMessage flag was 1 and some row was checked. The
                ' trailing comma is removed ("E1,E2," becomes "E1,E2"), the parent frame is sent
                ' to the message compose page, and the list is left in Session("pSubmittedBy").
                If ls_ChkCheck <> "" Then
                    ls_ChkCheck = ls_ChkCheck.Remove(ls_ChkCheck.Length - 1, 1)
                    Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "MyWin", "<SCRIPT LANGUAGE=JAVASCRIPT>parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=PTOREVIEW&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                    Session("pSubmittedBy") = ls_ChkCheck
                End If
            End If

        Catch ex As Exception
        End Try
        ' Rebinds the current page after the loop, whether or not it finished.
        fp_BindGrid(gridPTOReview.CurrentPageIndex)

    End Sub
    ''' <summary>
    ''' Sets every checked row back to ApprovalStatus 1, with the current user as ApprovedBy,
    ''' whatever its present status. Unlike approve and reject, it writes no workflow entry and
    ''' sends no notification.
    ''' </summary>
    Protected Sub fp_UnapprovePTORequest()
        '***************************************************************
        'Purpose: Marks the selected PTO Requests as submitted (inprocess)
        'Inputs:  None
        'Returns: Nothing
        '***************************************************************
        Dim i As Integer
        Dim ls_Query As String = ""

        Try

            For i = 0 To gridPTOReview.Items.Count - 1
                If CType(gridPTOReview.Items(i).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True Then

                    ls_Query = "UPDATE PTORequests SET ApprovalStatus = 1, ApprovedBy='" & Session("gs_UserID") & "'"

                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_Query = ls_Query & " WHERE PTOID ='{" & gridPTOReview.Items(i).Cells(0).Text.Trim & "}'"
                    Else
                        ls_Query = ls_Query & " WHERE PTOID = {guid {" & gridPTOReview.Items(i).Cells(0).Text.Trim & "}}"
                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Query)

                End If
            Next
        Catch ex As Exception
        End Try
        fp_BindGrid(gridPTOReview.CurrentPageIndex)

    End Sub

    ''' <summary>
    ''' Saves the two memo areas for the selected row only, each passed through gf_CleanString, then
    ''' logs a Modify activity against the row's employee ID in Cells(4). Nothing happens without a
    ''' selected row, and failures are swallowed. The grid is not rebound, so the memos stay on
    ''' screen.
    ''' </summary>
    Protected Sub fp_UpdatePTO()
        Dim ls_rowsUpdate As String = ""

        Try
            If gridPTOReview.SelectedIndex <> -1 Then
                ls_rowsUpdate = "UPDATE PTORequests SET RequestMemo='" & gf_CleanString(txtAreaPTORequest.Value.Trim) & "',"
                ls_rowsUpdate = ls_rowsUpdate & " AdminMemo='" & gf_CleanString(txtAreaPTOApproval.Value.Trim) & "' "

                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ls_rowsUpdate = ls_rowsUpdate & " WHERE PTOID ='{" & gridPTOReview.SelectedItem.Cells(0).Text.Trim & "}'"
                Else
                    ls_rowsUpdate = ls_rowsUpdate & " WHERE PTOID = {guid {" & gridPTOReview.SelectedItem.Cells(0).Text.Trim & "}}"
                End If

                gf_ExecuteQuery(Session("cnGlobal"), ls_rowsUpdate)

                WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "Modify", gridPTOReview.SelectedItem.Cells(4).Text.Trim)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each checked row is deleted separately. Only when the DELETE affects a row is that row
    ''' counted, its attachments and workflow entries removed, and an ID-history record added.
    ''' </summary>
    Protected Sub fp_DeletePTORequest()
        '*******************************************************************************
        'Purpose: Delete selected request(s).
        'Inputs:  None
        'Returns: None
        '*******************************************************************************
        Dim i As Integer
        Dim lintRowsDeleted As Integer = 0
        Dim lstrCommand As String = ""

        For i = 0 To gridPTOReview.Items.Count - 1
            ' Loop through items and check if what was checked needs to be deleted
            If CType(gridPTOReview.Items(i).Cells(2).FindControl("chkSelect"), CheckBox).Checked = True Then
                'Build the sql string
                lstrCommand = "DELETE FROM PTORequests WHERE PTOID =" & gf_AppendSQLInsertString(gridPTOReview.Items(i).Cells(0).Text.Trim, "guid", Session("gs_DataProvider")) & ";"


                If gf_ExecuteQuery(Session("cnGlobal"), lstrCommand) > 0 Then
                    lintRowsDeleted = lintRowsDeleted + 1
                    gp_DeleteAttachedFiles(gridPTOReview.Items(i).Cells(0).Text.Trim, "PTORequests", FileAttachmentEntryType.PTO)
                    gf_DeleteFromWorkFlow(gridPTOReview.Items(i).Cells(0).Text.Trim, True, Nothing, CStr(16))
                    gp_ChangeIDHistoryAddRecord(1, "PTORequests", gridPTOReview.Items(i).Cells(0).Text.Trim, gridPTOReview.Items(i).Cells(0).Text.Trim, Session("gs_UserID").ToString)
                End If
            End If
        Next
        ' A non-zero count is reported and the grid rebinds to page 0 with the default sort. With
        ' zero deletions the selection prompt appears and the grid is left as it was.
        If lintRowsDeleted > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lintRowsDeleted & " record(s) deleted successfully.'); </script>")
            fp_BindGrid()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select message(s) '); </script>")
        End If

    End Sub

#Region "Control Events"
    ''' <summary>
    ''' Saves the status checkboxes for the next visit before the client-side LogoutNavigator call.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Opens the request entry page in a new browser window; this page is not rebound.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('../wbFrmMain.aspx?pageName=ptorequest','_blank','');</script>")
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        fp_UpdatePTO()

    End Sub
    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApprove.Click

        fp_ApprovePTO()

    End Sub
    Protected Sub lnkReject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReject.Click

        fp_RejectPTORequest()

    End Sub
    Protected Sub lnkUnapprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUnapprove.Click

        fp_UnapprovePTORequest()

    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        fp_DeletePTORequest()

    End Sub
    ''' <summary>
    ''' Clears the selection and rebinds page 0 with the default sort, which applies any date,
    ''' status or range change made since the last bind.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click

        gridPTOReview.SelectedIndex = -1

        fp_BindGrid()
    End Sub

#End Region

    ''' <summary>
    ''' Clicking the column sorted last flips its direction, and a new column starts ascending.
    ''' Field and direction are kept in ViewState, so clicking DateRequested twice gives ASC, then
    ''' DESC. The grid stays on its current page.
    ''' </summary>
    Protected Sub gridPTOReview_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridPTOReview.SortCommand
        Dim ls_SortField As String
        If Me.ViewState("fs_LastSortField_PTO") = e.SortExpression.ToString Then
            If Me.ViewState("fs_LastSortOrder_PTO") = "ASC" Then
                ls_SortField = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder_PTO") = "DESC"
            Else
                ls_SortField = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder_PTO") = "ASC"
            End If
        Else
            ls_SortField = e.SortExpression.ToString & " ASC"
            Me.ViewState("fs_LastSortOrder_PTO") = "ASC"
        End If
        Me.ViewState("fs_LastSortField_PTO") = e.SortExpression.ToString

        ' And sort the resultset
        ls_SortField = " ORDER BY " & ls_SortField & ";"
        fp_BindGrid(gridPTOReview.CurrentPageIndex, , ls_SortField)
    End Sub

    ''' <summary>
    ''' Builds an EmployeeID range formula in the report's {Table.Field} syntax from the From/To
    ''' boxes, then prints the named .rpt under Session("ReportsPath"). And binds tighter than
    ''' OrElse, so the formula is built in group modes 3 and 4 whatever the boxes hold, and in modes
    ''' 0-2 only when both boxes have text. An empty report name does nothing.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim li_PageNumber As Int16 = 0
        Dim larrMultiReportPaths(), larrMultiSelectionFormula() As String
        Dim ls_SelectionFormula As String = ""
        Dim ls_CompleteReportPath As String = ""

        larrMultiReportPaths = Nothing
        larrMultiSelectionFormula = Nothing


        If ls_report <> "" Then
            If ddViewBy.SelectedIndex = 3 OrElse _
                ddViewBy.SelectedIndex = 4 OrElse _
                Not (txtFrom.Text.Trim = "") And Not (txtTo.Text.Trim = "") Then
                ls_SelectionFormula = "({Employee.EmployeeID} >='" & txtFrom.Text.Trim.Replace("'", "''") & "' AND {Employee.EmployeeID} <='" & txtTo.Text.Trim.Replace("'", "''") & "')"
            End If

            ' Session("ls_SelFormula") is overwritten only when a formula exists; otherwise it
            ' keeps its earlier value.
            If ls_SelectionFormula <> "" Then
                Session("ls_SelFormula") = ls_SelectionFormula
            End If

            Try
                ' The report name is a relative path, joined to ReportsPath with a backslash.
                ls_CompleteReportPath = CStr(Session("ReportsPath")) & "\" & ls_report

                gp_PrintReportNET("PV", ls_CompleteReportPath, ls_SelectionFormula, li_PageNumber, larrMultiReportPaths, larrMultiSelectionFormula, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns focus to the box when the page renders after its change event.
    ''' </summary>
    Protected Sub txtFrom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFrom.TextChanged
        txtFrom.Focus()
    End Sub

    Protected Sub txtTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTo.TextChanged
        txtTo.Focus()
    End Sub

    ''' <summary>
    ''' Server handler for the row checkbox, which finds its row through the checkbox's
    ''' NamingContainer. Checking selects that row and loads its memos through
    ''' gridPTOReview_SelectedIndexChanged. Unchecking clears the selection and the memos only if
    ''' that row was the selected one; otherwise nothing changes.
    ''' </summary>
    Protected Sub chkSelect_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lCheckBox As CheckBox
        Dim lDataGridItem As DataGridItem
        Dim lobjItemIndex As Object

        lCheckBox = CType(sender, CheckBox)
        lDataGridItem = CType(lCheckBox.NamingContainer, DataGridItem)

        lobjItemIndex = lDataGridItem.ItemIndex


        If lCheckBox.Checked = True Then
            gridPTOReview.SelectedIndex = lobjItemIndex
            gridPTOReview_SelectedIndexChanged(Nothing, Nothing)
        Else
            If gridPTOReview.SelectedIndex = lobjItemIndex Then
                gridPTOReview.SelectedIndex = -1
                txtAreaPTOApproval.Value = ""
                txtAreaPTORequest.Value = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' The three print links differ only in the report file, and fp_ImplementSecurities disables
    ''' all of them when print permission is missing.
    ''' </summary>
    Protected Sub lnkPrintPTO1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPTO1.Click

        fp_PrintReport("Employee\Personal Time Off By Approval Status.rpt")

    End Sub

    Protected Sub lnkPrintPTO2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPTO2.Click

        fp_PrintReport("Employee\Personal Time Off By Employee.rpt")

    End Sub

    Protected Sub lnkPrintPTO3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPTO3.Click

        fp_PrintReport("Employee\Employee Vac Sick Holiday Hours.rpt")

    End Sub
End Class
