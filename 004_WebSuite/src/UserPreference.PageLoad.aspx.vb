' Runs the user preferences page on each request. It first ends the response when the session no
' longer matches or the user lacks the settings permission. It then loads per-user security flags
' into Session, where fp_GetSecurity must run before fp_ImplementSecurity reads them. On first
' load only, it fills the dropdowns and rewrites control captions from custom labels held in
' Session. Both save handlers call the same fp_SaveSettings.
Option Explicit On

Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports MeldaZa

Partial Public Class UserPreference
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A stored ID that differs from the current session ID means the session has been
        ' replaced, so a timeout message is written and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_USER_SETTINGS") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Get Security
        fp_GetSecurity(Session("gs_UserID").ToString)

        'Implement security restrictions 
        fp_ImplementSecurity()

        ' Filling and labelling happen only on the first request, so postbacks keep the values the
        ' user has chosen.
        If Not Page.IsPostBack Then

            fp_FillNotifyDropdown()
            fp_FillOpacityDropDown()

            fp_FillDurationDropDown()

            ' The SUPERVISOR account gets no time zone list, matching the calendar panel being
            ' hidden for it further down.
            If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                fp_FillTimeZone()
            End If
            ' The timecard increment setting is read with a default of "15" and stored in Session
            ' before the controls are bound.
            Session("SSTimeIncr") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SSTIMEINCR", "15", False, "")
            fp_BindControlsToPage()

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Preferences.htm',false)")

            chkEmailMeVBApproval.Text = "Notify me when " & Session("VNDRCustonLabel") & " Bills are sent to me for approval"
            chkEmailMePOApproval.Text = "Notify me when " & Session("PurchaseOrder_CustomLabel") & " are sent to me for approval"


            chkShowProjectAssignTab.Text = "Show " & Session("gs_Project_CusLabels_0") & " Assign Tab"
            lnkClientFilter.Text = Session("Client_CustomLabel") & " Filter"
            lnkProjectFilter.Text = Session("gs_Project_CusLabels_0") & " Filter"
            lnkEmployeeFilter.Text = Session("gs_Employee_CusLabels_0") & " Filter"

            lnkActivityFilter.Text = Session("Activity_CustomLabel") & " Filter"
            lnkExpenseFilter.Text = Session("EC_CustomLabel") & " Filter"
            ' Replace swaps every occurrence of the word in the caption for the configured custom
            ' label.
            chkMySubmittedBudget.Text = chkMySubmittedBudget.Text.Replace("Budget", Session("Budget_CustomLabel").ToString)
            chkMySubmittedEstimate.Text = chkMySubmittedEstimate.Text.Replace("Estimate", Session("Estimate_CustomLabel").ToString)
            chkMeSubmittedBudget.Text = chkMeSubmittedBudget.Text.Replace("Budget", Session("Budget_CustomLabel").ToString)
            chkMeSubmittedEstimate.Text = chkMeSubmittedEstimate.Text.Replace("Estimate", Session("Estimate_CustomLabel").ToString)


            If Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                ''Enable the button only for Supervisor to migrate Other Employee's setting.
                btnMigrate.Visible = True
                btnMigrate.Enabled = True
            Else
                btnMigrate.Visible = False
                btnMigrate.Enabled = False
            End If

        End If

        ' This runs on every request, postbacks included, so the panel's visibility is set again
        ' each time.
        If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            pnlTabCalendarServerDetails.Style.Add("display", "block")
            pnlTabCalendarServerDetails.Style.Add("visibility", "visible")
        Else
            pnlTabCalendarServerDetails.Style.Add("display", "none")
            pnlTabCalendarServerDetails.Style.Add("visibility", "hidden")

        End If


    End Sub

    Private Sub fp_FillTimeZone()

        Try
            ' Each dictionary key becomes an item value and each dictionary value becomes the
            ' shown text.
            Dim tmpTZ As Dictionary(Of String, String) = BRINOMEXTimeZones.GetTimeZoneIds()

            ddTimeZones.DataSource = tmpTZ
            ddTimeZones.DataTextField = "Value"
            ddTimeZones.DataValueField = "Key"
            ddTimeZones.DataBind()
        Catch ex As Exception
            ' A failure is passed to the shared handler instead of stopping page load, so the list
            ' may stay empty.
            Call gp_ExceptionHandler(ex, False, "")
        End Try

    End Sub
    Private Sub fp_FillNotifyDropdown()
        Dim intCount As Integer

        ' VB array bounds are inclusive, so this holds 91 entries, 0 through 90.
        Dim arrInt(90) As Integer

        For intCount = 0 To 90
            arrInt(intCount) = intCount
        Next

        ddNotifyProjectDueDate.DataSource = Nothing
        ddNotifyProjectDueDate.DataSource = arrInt
        ddNotifyProjectDueDate.DataBind()
        ' Each value equals its index, so index 6 preselects the value 6.
        ddNotifyProjectDueDate.SelectedIndex = 6

    End Sub

    ''' <summary>
    ''' This handler has no Handles clause and, like lnkSave_Click, only calls fp_SaveSettings.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        fp_SaveSettings()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveSettings()
    End Sub

    Private Sub fp_GetSecurity(ByVal UID As String)
        Dim i As Short
        Dim intCount As Short
        Dim intUserSEcurityArray(3) As Byte
        Dim strFlags As String
        Dim strTempPermission As String
        ' Both permissions default to allowed, and they stay that way when security is off.
        Session("AllowRead_UPref") = True
        Session("AllowUpdate_UPref") = True

        For i = 0 To intUserSEcurityArray.Length - 1
            intUserSEcurityArray(i) = CByte("1")
        Next

        'If Security Is on then we will get the permissions, else allow all permissions for all users
        If Session("gb_SecurityOn") = True Then

            strFlags = gf_GetSecuritySettings(15, UID, Session("cnGlobal"), True, False)
            ' Empty fields become "1". Repeating the pass covers runs of empties, for example
            ' "|||" becomes "|1||" and then "|1|1|".
            strFlags = strFlags.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


            ' This trims the first and last characters, for example "|0|1|1|" becomes "0|1|1".
            If Left(strFlags, 1) = "|" Then
                strFlags = Mid(strFlags, 2, strFlags.Length - 2)
            End If

            ' Stepping by 2 reads one character per flag, which gives 0, 1 and 1 for "0|1|1".
            For i = 0 To Len(Trim(strFlags)) - 1 Step 2
                ' A default of 1 is written first, so a flag that doesn't parse counts as allowed.
                ' Once intCount passes 3, both assignments fail and the errors are swallowed.
                Try : intUserSEcurityArray(intCount) = CByte("1") : Catch : End Try
                Try : intUserSEcurityArray(intCount) = CByte(strFlags.Substring(i, 1)) : Catch : End Try
                intCount = CShort(intCount + 1)
            Next

            ' Flag 0 controls read access and flag 1 controls update access.
            If intUserSEcurityArray(0) = 0 Then
                Session("AllowRead_UPref") = False
            End If

            If Session("AllowRead_UPref") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            ElseIf Session("AllowRead_UPref") = False Then
            End If


            If intUserSEcurityArray(1) = 0 Then
                Session("AllowUpdate_UPref") = False
            End If


        End If

    End Sub

    Private Sub fp_ImplementSecurity()

        ' The Session value is converted to Boolean at run time, so the save link is disabled when
        ' update access is denied.
        lnkSave.Enabled = Session("AllowUpdate_UPref")

    End Sub

End Class
