' Sets up a project center page that reviews time and expense entries. Each request first ends the
' response if the session ID no longer matches or the reviewer flag is false. On first load it
' reads security into ViewState and session, enables approval, fills combos and labels, and loads
' the grid filtered to the session's project. It then packs per-field access into hidden fields
' for client script, so fp_GetReviewerUserSecurity must run before that packing because it writes
' the giAllowAccessCustom flags. Every request also refreshes the rate and amount hidden flags,
' moves focus and publishes a date pattern.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Globalization

Partial Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)

        ' Response.End stops the request here, so nothing below runs for a stale session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Same early stop for a user without the reviewer flag, before any control is touched.
        If Session("MainSecurity_Reviewer") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)

        'Checking if the page is called the first time. 
        If Page.IsPostBack = False Then
            'Fill the number of grid rows dropdown
            gp_FillNumofGridRowsDropdown(ddRows)

            ' Hidden through the CSS display style rather than Visible, so the panel is still
            ' rendered into the page.
            pnlDetails.Style.Add("display", "none")

            'Check User Security for TimeCard
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))

            'Check User Security for ExpenseLog
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))

            'Check User Security for Reviewer
            fp_GetReviewerUserSecurity(Session("gs_UserID"))

            ' Approval starts from giAllowToApproveTEs; if that is off, gi_TEAllowApproveOwnTime
            ' can turn it on. Both are overridden below: with giAllowToApproveTEs and
            ' giELAllowPost both False the link ends disabled even when own-time approval is True.
            lnkApprove.Enabled = Session("giAllowToApproveTEs")

            'Added this code to check if user is allowed to approve  own time
            If lnkApprove.Enabled = False Then
                If Session("gi_TEAllowApproveOwnTime") = True Then
                    lnkApprove.Enabled = True
                Else
                    lnkApprove.Enabled = False
                End If
            End If

            'When both security rights for Reviewer are set to false 
            If Session("giAllowToApproveTEs") = False And _
                Session("giELAllowPost") = False Then
                lnkApprove.Enabled = False
            End If

            'Fill Combo Box
            fp_FillCombos()

            'Insert date
            txtDateFrom.Text = Date.Now().Date
            ' Both dates default to today, converted to text in the current culture.
            txtDateTo.Text = Date.Now().Date

            'Get User settings for Reviewer Left Panel
            fp_GetReviewerSettings()

            fp_GetLastUserInfo()

            'Set Custom Label
            fp_SetCustomLabelsViewBy()

            fp_SetCustomLabels()

            'Loads the Project or Reviewer Combos
            fp_FillFromToCombos()

            'Assign project to from and to textboxes
            txtFrom.Text = Session("ProjectID_projcenter")
            ' From and To both hold the session project, so the first grid load covers only that
            ' project.
            txtTo.Text = Session("ProjectID_projcenter")
            HiddenFieldProjectID.Value = Session("ProjectID_projcenter")
            'Populate grid
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)

            'for dynamic highlight feature
            imgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
            imgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")
            imgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../Theme/CustomImages/ListGlow.gif')")
            imgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../Theme/CustomImages/list.gif')")

            gp_MessageAlert(9, Page, False)

            ' Builds six comma-separated entries, one per custom field: "False" when
            ' fp_GetReviewerUserSecurity blocked the field, otherwise the matching element of the
            ' time card array. With only custom 2 blocked the value reads "a,False,c,d,e,f". IIf
            ' evaluates both branches, so the array is indexed even for blocked fields.
            HdnTEAcessToOther123.Value = IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(0)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(1)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(2)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom4") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(3)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom5") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(4)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom6") = False, "False", ViewState("gi_TEAllowAccessToOtherFields")(5))

            ' Same six-entry layout for the expense log, using the same custom-field flags but its
            ' own array.
            HdnELAcessToOther123.Value = IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(0)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(1)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(2)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom4") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(3)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom5") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(4)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom6") = False, "False", ViewState("gi_ELAllowAccessToOtherFields")(5))

            ' SHOW_A_HRS defaults to "1"; when it is off the flag is passed to the client and the
            ' view is reloaded through view-by index 0 for the session project.
            If (Not CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "1", False, ""))) Then
                HdnChkScrity_ShowAHours.Value = "False"
                If IsNothing(Session("ProjectID_projcenter")) = False AndAlso Session("ProjectID_projcenter") <> "" Then
                    txtFrom.Text = Session("ProjectID_projcenter")
                    txtTo.Text = Session("ProjectID_projcenter")
                    cmbViewBy.SelectedIndex = 0
                    cmbViewBy_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If
        End If

        'If user walks away and comes back
        If Session("SessionExpired") = "True" Then
            'Check User Security for TimeCard
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))

            'Check User Security for ExpenseLog
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))

            'Check User Security for Reviewer
            fp_GetReviewerUserSecurity(Session("gs_UserID"))

            'Loads the Project or Reviewer Combos
            fp_FillFromToCombos()
        End If

        'GC: the maximum number of record returned in listboxes, comboboxes
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' These three flags run on every request and are only ever set to their restrictive value
        ' here, never set back.
        If (Session("gi_TEShowBill_CostRatesPC")) = "False" Then
            HdnChkScrity_ShowBillCostRate.Value = "False"
        End If

        If ViewState("gi_TEHideCostRates") = True Then
            HdnChkSecurity_HideCostRate.Value = "True"
        End If

        If ViewState("gi_ELShowCostAmount") = "False" Then
            HdnChkSecurity_ShowExpnsCostAmunt.Value = "False"
        End If

        ' Focus moves one field forward from the one named in HidenFocus: txtFrom goes to txtTo,
        ' txtTo goes to txtDateFrom, and an empty value leaves focus alone.
        If HidenFocus.Value = "txtFrom" Then
            txtTo.Focus()
        ElseIf HidenFocus.Value = "txtTo" Then
            txtDateFrom.Focus()
        ElseIf HidenFocus.Value = "" Then
        End If

        ' Lowercases the culture's short date pattern and shortens a four-digit year, e.g.
        ' "M/d/yyyy" becomes "m/d/yy".
        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern().ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

    ''' <summary>
    ''' Turns the security string for area 50 into ViewState flags. Custom-field flags start True;
    ''' SUPERVISOR leaves early with only giAllowViewManagedOnlyRevwr set to False. The result is
    ''' never assigned, so the function returns False.
    ''' </summary>
    Private Function fp_GetReviewerUserSecurity(ByVal UID As String) As Boolean
        Dim lsSecurity As String
        Dim laSecurity(9) As Byte
        Dim liIndex As Int16
        Dim liPosition As Int16

        ViewState("giAllowAccessCustom1") = True
        ViewState("giAllowAccessCustom2") = True
        ViewState("giAllowAccessCustom3") = True
        ViewState("giAllowAccessCustom4") = True
        ViewState("giAllowAccessCustom5") = True
        ViewState("giAllowAccessCustom6") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ViewState("giAllowViewManagedOnlyRevwr") = False
            Exit Function
        Else
            ViewState("giAllowViewManagedOnlyRevwr") = False
            ViewState("giAllowRead") = False
            ViewState("giViewTEndExpForProjsImanage") = False
            ViewState("giAllowUpdateRates") = False
        End If

        ' All ten slots default to 1; the string "1" converts to the byte 1.
        For liIndex = 0 To laSecurity.Length - 1
            laSecurity(liIndex) = "1"
        Next liIndex

        lsSecurity = gf_GetSecuritySettings(50, UID, Session("cnGlobal"), True, False)

        'If security is ON will apply to all new coumns.
        'for ppWS_Security_LogTable adding default 1 so settings can be backward compatible.
        lsSecurity = lsSecurity.Replace("||", "|1|")
        ' Replace does not re-scan what it inserted, so "1|||0" becomes "1|1||0" after one pass
        ' and "1|1|1|0" after the second; repeated passes fill runs of empty entries.
        lsSecurity = lsSecurity.Replace("||", "|1|")
        lsSecurity = lsSecurity.Replace("||", "|1|")

        liPosition = 0

        ' Reads every second character, assuming one-character values between single delimiters;
        ' "1|0|1" fills slots 0, 1 and 2 with 1, 0 and 1, and the rest keep 1. Past slot 9 the
        ' index error is swallowed, so extra entries are ignored.
        For liIndex = 0 To Len(Trim(lsSecurity)) - 1 Step 2
            Try
                laSecurity(liPosition) = "1"
            Catch ex As Exception
            End Try

            Try
                laSecurity(liPosition) = lsSecurity.Substring(liIndex, 1)
            Catch ex As Exception
            End Try

            liPosition = liPosition + 1
        Next liIndex

        'If lsSecurity is empty, then the password was created prior to the Security functionality
        If lsSecurity = "" Then
            ' Leaving here keeps the defaults: custom fields allowed and giAllowRead False.
            ' Because the function exits first, the denial check at its end is skipped, so access
            ' is not refused.
            Exit Function
        End If

        ' Slots 0 to 3 grant a right when 1, while slots 4 to 9 revoke a custom field when 0; with
        ' security off every flag keeps its default.
        If Session("gb_SecurityOn") = True Then
            If laSecurity(0) = 1 Then
                ViewState("giAllowViewManagedOnlyRevwr") = True
            End If

            If laSecurity(1) = 1 Then
                ViewState("giAllowRead") = True
            End If

            If laSecurity(2) = 1 Then
                ViewState("giViewTEndExpForProjsImanage") = True
            End If

            If laSecurity(3) = 1 Then
                ViewState("giAllowUpdateRates") = True
            End If

            If laSecurity(4) = 0 Then  'i.e. not available
                ViewState("giAllowAccessCustom1") = False
            End If

            If laSecurity(5) = 0 Then  'i.e. not available
                ViewState("giAllowAccessCustom2") = False
            End If

            If laSecurity(6) = 0 Then  'i.e. not available
                ViewState("giAllowAccessCustom3") = False
            End If

            If laSecurity(7) = 0 Then  'i.e. not available
                ViewState("giAllowAccessCustom4") = False
            End If

            If laSecurity(8) = 0 Then  'i.e. not available
                ViewState("giAllowAccessCustom5") = False
            End If

            If laSecurity(9) = 0 Then  'i.e. not available
                ViewState("giAllowAccessCustom6") = False
            End If

        End If

        ' With security on and no read right, the request ends with the permission message.
        If ViewState("giAllowRead") = False And Session("gb_SecurityOn") = True Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Function

    ''' <summary>
    ''' The view-by combo gets one item, the project label plus "s", so index 0 always refers to it.
    ''' </summary>
    Private Sub fp_FillCombos()
        Dim strWriteFrom() As String = {Session("gs_Project_CusLabels_0") & "s"}

        cmbViewBy.DataSource = strWriteFrom
        cmbViewBy.DataBind()
    End Sub

    Private Sub fp_SetCustomLabelsViewBy()
        If Session("gs_Project_CusLabels_0") & "" <> "" Then

            ' Grid column 3 shows the project label followed by " ID" when a label is set.
            grdReviewer.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"

        End If
    End Sub

End Class
