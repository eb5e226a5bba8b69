' Runs the reviewer page's load: it turns away expired sessions and users without reviewer rights.
' On the first request it then loads role flags, fills the view-by list, restores filters and
' binds the time and expense grid. fp_GetReviewerUserSecurity parses a pipe-delimited rights
' string into ViewState flags, which Page_Load copies into hidden fields, so it must run before
' those fields are built. fp_FillCombos fixes the order of the view-by entries, and
' fp_SetCustomLabelsViewBy relies on those positions to pick grid header labels. BindGrid rebinds
' a grid, stepping back a page when the current one has emptied.
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.Mail
Imports System.Drawing
Imports GlobalXtremeExpressions
Imports WebChart

Partial Public Class Reviewer : Inherits BasePage

#Region "Page Load..."
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)
        ' A mismatch between the stored ID and the live session ID is treated as an expired
        ' session; Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Users lacking reviewer access get the permission message, and the request ends here
        ' before any data is loaded.
        If Session("MainSecurity_Reviewer") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)

        If Not IsPostBack Then
            cmbPeriod.SelectedIndex = 4 'This Week

            chkFilters.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FILTER_SWITCH_REVIEWER", "0", True, Session("gs_UserID").ToString)
            gp_FillNumofGridRowsDropdown(ddRows)

            pnlDetails.Style.Add("display", "none")

            Call fp_GetTimeCardUserSecurity(Session("gs_UserID"))                'Check User Security Rights (Roles) For Time Card
            Call fp_GetExpenseLogUserSecurity(Session("gs_UserID"))              'Check User Security Rights (Roles) For Expense Log
            Call fp_GetReviewerUserSecurity(Session("gs_UserID"))                'Check User Security Rights (Roles) For Review Times Expenses

            ' Approval starts from the approve-TE right; without it, the approve-own-time right
            ' alone enables the link. For example, approve-TEs False and own-time True gives
            ' Enabled True at this point.
            lnkApprove.Enabled = Session("giAllowToApproveTEs")
            If Not lnkApprove.Enabled Then
                If Session("gi_TEAllowApproveOwnTime") = True Then
                    lnkApprove.Enabled = True
                Else
                    lnkApprove.Enabled = False
                End If
            End If

            ' This check overrides the one above: with neither the approve-TE right nor the
            ' expense-post right, the link is disabled even when approving own time is allowed.
            If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then
                lnkApprove.Enabled = False
            End If

            ' fp_FillCombos must run before fp_SetCustomLabelsViewBy, which reads
            ' cmbViewBy.SelectedIndex from the list bound here.
            Call fp_FillCombos()
            Call fp_GetReviewerSettings()       'Get Review Filters

            Call fp_GetLastUserInfo()           'Get Reviewer Grid Last User Settings
            Call fp_SetCustomLabelsViewBy()     'Set View By Box Labels
            Call fp_SetCustomLabels()           'Set Grid Column Labels

            Call fp_FillFromToCombos()
            txtFrom.Text = Session("TERevEmpFrom")
            txtTo.Text = Session("TERevEmpTo")

            ' Both date boxes are set to today before the period handler runs; the handler is
            ' called with Nothing for sender and args, so it must not depend on either.
            txtDateFrom.Text = Today
            txtDateTo.Text = Today
            cmbPeriod_SelectedIndexChanged(Nothing, Nothing)

            ' On first load CurrentPageIndex is still 0, so the grid is bound at its first page.
            Call fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)

            gp_MessageAlert(9, Page, False)

            ' Builds six comma-separated values, one per custom field. A field whose flag from
            ' fp_GetReviewerUserSecurity is False yields "False"; otherwise the matching element
            ' of the TE access array is used. For example, only flag 3 False gives
            ' a,b,False,d,e,f, where the letters are array elements 0, 1, 3, 4 and 5.
            HdnTEAcessToOther123.Value = IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(0)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(1)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(2)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom4") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(3)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom5") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(4)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom6") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(5))

            ' Same six-position layout for expense entries, taken from the EL access array but
            ' gated by the same six reviewer flags.
            HdnELAcessToOther123.Value = IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(0)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(1)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(2)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom4") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(3)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom5") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(4)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom6") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(5))

            ' The A-hours setting is read with "1" as its default, and the hidden field is only
            ' set to False when the setting converts to False.
            If Not CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "1", False, "")) Then
                HdnChkScrity_ShowAHours.Value = "False"
            End If

        End If

        ' On a postback the first-load branch is skipped, so after a session expiry the role
        ' checks and from/to combos are rebuilt here instead.
        If Session("SessionExpired") = "True" Then
            Call fp_GetTimeCardUserSecurity(Session("gs_UserID"))                'Check User Security Rights (Roles) For Time Card
            Call fp_GetExpenseLogUserSecurity(Session("gs_UserID"))              'Check User Security Rights (Roles) For Expense Log
            Call fp_GetReviewerUserSecurity(Session("gs_UserID"))                'Check User Security Rights (Roles) For Review Times Expenses
            Call fp_FillFromToCombos()
        End If

        ' fs_MaxRecords is refreshed on every request from the MAX_RECORDS setting, with the
        ' session's MaximumRecords value passed alongside.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' Each of these hidden fields is only written when rates or amounts must be hidden;
        ' otherwise it keeps its existing value.
        If Session("gi_TEShowBill_CostRates") = "False" Then
            HdnChkScrity_ShowBillCostRate.Value = "False"
        End If

        If ViewState("gi_TEHideCostRates") = True Then
            HdnChkSecurity_HideCostRate.Value = "True"
        End If

        If ViewState("gi_ELShowCostAmount") = "False" Then
            HdnChkSecurity_ShowExpnsCostAmunt.Value = "False"
        End If

        ' When focus was last in txtFrom it moves to txtTo; the other two cases leave focus where
        ' it is.
        If HidenFocus.Value = "txtFrom" Then
            txtTo.Focus()
        ElseIf HidenFocus.Value = "txtTo" Then
        ElseIf HidenFocus.Value = "" Then
        End If

        ' Any one active show-only filter turns the filters link bold in a distinct colour; with
        ' none active it returns to normal weight and the default blue.
        If chkApprovedOnly.Checked OrElse
            chkUnApprovedOnly.Checked OrElse
            chkBilledOnly.Checked OrElse
            chkUnBilledOnly.Checked OrElse
            chkSubmittedOnly.Checked OrElse
            chkUnSubmittedOnly.Checked OrElse
            chkRejectedOnly.Checked OrElse
            Chck_ShowVendorBills.Checked OrElse
            Chck_ShowBillableOnly.Checked OrElse
            Chck_ShowNonBillableOnly.Checked OrElse
            Chck_ShowTEntryOnly.Checked OrElse
            Chck_ShowExpenseEntryOnly.Checked Then

            lnkShowFilters.Style("Font-weight") = "Bold"
            lnkShowFilters.Style("color") = "#996666"
        Else
            lnkShowFilters.Style("Font-weight") = "Normal"
            lnkShowFilters.Style("color") = "#169fe6"
        End If

        ' Passes the culture's short date pattern in lower case with a two-digit year; for
        ' example, M/d/yyyy becomes m/d/yy.
        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

    ''' <summary>
    ''' Rebinds a grid to a table. Items still holds the rows from the previous bind, which is what
    ''' the page step-back test reads.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)

        grid.DataSource = Nothing
        grid.DataSource = pTable

        If Not grid Is Nothing Then
            ' A page left with one row or none steps back one page before binding. For example,
            ' with index 2 of 3 pages and one item, the index becomes 1; index 0 is never moved.
            If grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            End If
        End If

        ' A Nothing table leaves the grid without a DataBind call.
        If Not pTable Is Nothing Then
            grid.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Sets the reviewer's role flags in ViewState from security group 50 and ends the response
    ''' when read access is denied while security is on. The six custom-field flags default to True
    ''' for every user; SUPERVISOR only has the view-managed flag cleared and skips parsing.
    ''' </summary>
    Private Function fp_GetReviewerUserSecurity(ByVal UID As String) As Boolean
        Dim sSQL As String
        Dim i As Short
        Dim iMaxFields As Short = 9
        Dim iIndex As Short
        Dim alSecurity(iMaxFields) As Byte
        Dim Ex1, ex As Exception

        ViewState("giAllowAccessCustom1") = True
        ViewState("giAllowAccessCustom2") = True
        ViewState("giAllowAccessCustom3") = True
        ViewState("giAllowAccessCustom4") = True
        ViewState("giAllowAccessCustom5") = True
        ViewState("giAllowAccessCustom6") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ViewState("giAllowViewManagedOnlyRevwr") = False
        Else

            ViewState("giAllowViewManagedOnlyRevwr") = False
            ViewState("giAllowRead") = False
            ViewState("giViewTEndExpForProjsImanage") = False
            ViewState("giAllowUpdateRates") = False

            ' Every slot starts as 1, so rights missing from a short string count as granted.
            For i = 0 To alSecurity.Length - 1
                alSecurity(i) = "1"
            Next i

            sSQL = gf_GetSecuritySettings(50, UID, Session("cnGlobal"), True, False)
            ' Empty fields become 1. Replace does not overlap matches, so runs of empties need
            ' repeats: |||| becomes |1||1| after one pass and |1|1|1| after two.
            sSQL = sSQL.Replace("||", "|1|")
            sSQL = sSQL.Replace("||", "|1|")
            sSQL = sSQL.Replace("||", "|1|")
            'remove leading pipe
            If Left(sSQL, 1) = "|" Then sSQL = Mid(sSQL, 2, sSQL.Length - 2)

            ' The Mid call above drops both the leading and trailing pipe, so |1|0|1| becomes
            ' 1|0|1. This loop then reads every second character, so each field is taken as one
            ' character.
            For i = 0 To Len(Trim(sSQL)) - 1 Step 2
                Try
                    ' Resetting to 1 before the read means a character that cannot convert to Byte
                    ' leaves the slot granted. Both Try blocks also swallow writes past slot 9
                    ' when the string holds more than ten fields.
                    alSecurity(iIndex) = "1"
                Catch Ex1
                End Try

                Try
                    alSecurity(iIndex) = sSQL.Substring(i, 1)
                Catch ex
                End Try

                iIndex = iIndex + 1
            Next i


            ' An empty string returns before any flag is applied, so the view-managed, read,
            ' projects and rates flags stay False and no read check ends the response.
            If sSQL = "" Then Exit Function

            ' Slots 0 to 3 grant on 1, while slots 4 to 9 revoke custom-field access on 0, so each
            ' custom flag stays True unless its slot is 0.
            If Session("gb_SecurityOn") = True Then
                If alSecurity(0) = 1 Then ViewState("giAllowViewManagedOnlyRevwr") = True
                If alSecurity(1) = 1 Then ViewState("giAllowRead") = True
                If alSecurity(2) = 1 Then ViewState("giViewTEndExpForProjsImanage") = True
                If alSecurity(3) = 1 Then ViewState("giAllowUpdateRates") = True
                If alSecurity(4) = 0 Then ViewState("giAllowAccessCustom1") = False
                If alSecurity(5) = 0 Then ViewState("giAllowAccessCustom2") = False
                If alSecurity(6) = 0 Then ViewState("giAllowAccessCustom3") = False
                If alSecurity(7) = 0 Then ViewState("giAllowAccessCustom4") = False
                If alSecurity(8) = 0 Then ViewState("giAllowAccessCustom5") = False
                If alSecurity(9) = 0 Then ViewState("giAllowAccessCustom6") = False
            End If

            ' Denial only applies with security on; with it off, the read flag stays False but the
            ' page still loads.
            If ViewState("giAllowRead") = False And Session("gb_SecurityOn") = True Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
        End If
    End Function

#End Region

#Region "Fill Combo..."
    ''' <summary>
    ''' The ten view-by entries are built from the session's custom labels with a plain "s"
    ''' appended, and their order fixes the indexes fp_SetCustomLabelsViewBy switches on. For
    ''' example, labels Worker and Vendor give "All Workers and Vendors" at index 0.
    ''' </summary>
    Private Sub fp_FillCombos()

        'EMPLOYEES
        Dim aReviewerView(9) As String

        aReviewerView(0) = "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
        aReviewerView(1) = Session("gs_Employee_CusLabels_0") & "s Only"
        aReviewerView(2) = Session("VNDRCustonLabel") & "s Only"
        aReviewerView(3) = Session("gs_Employee_CusLabels_0") & " Groups"
        aReviewerView(4) = Session("VNDRCustonLabel") & " Groups"
        aReviewerView(5) = Session("gs_Project_CusLabels_0") & "s"
        aReviewerView(6) = Session("gs_Project_CusLabels_0") & " Groups"
        aReviewerView(7) = "Approved By"
        aReviewerView(8) = Session("Client_CustomLabel") & "s"
        aReviewerView(9) = Session("Client_CustomLabel") & " Groups"

        cmbViewBy.DataSource = aReviewerView
        cmbViewBy.DataBind()

    End Sub

    Private Sub fp_SetCustomLabelsViewBy()
        'CUSTOM HEADERS
        Select Case cmbViewBy.SelectedIndex
            ' Employee-based views (0, 1, 3, 5, 6) and vendor views (2, 4) relabel the EmployeeID
            ' column, while indexes 7 to 9 leave its header as it is. Appending "" turns a missing
            ' session label into an empty string, so a header only changes when a label is set.
            Case 0, 1, 3, 5, 6
                If Session("gs_Employee_CusLabels_0") & "" <> "" Then
                    grdReviewer.Columns(GetDataGridBoundColumnIndexByName(grdReviewer, "EmployeeID")).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                End If
            Case 2, 4
                If Session("VNDRCustonLabel") & "" <> "" Then
                    grdReviewer.Columns(GetDataGridBoundColumnIndexByName(grdReviewer, "EmployeeID")).HeaderText = Session("VNDRCustonLabel") & " ID"
                End If
        End Select
        'DISPLAY FOR projects
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            ' The same empty-label guard applies to both project columns, which are looked up by
            ' bound field name rather than fixed position.
            grdReviewer.Columns(GetDataGridBoundColumnIndexByName(grdReviewer, "ProjectID")).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            grdReviewer.Columns(GetDataGridBoundColumnIndexByName(grdReviewer, "ProjectName")).HeaderText = Session("gs_Project_CusLabels_0") & " Name"
        End If

    End Sub
#End Region

End Class
