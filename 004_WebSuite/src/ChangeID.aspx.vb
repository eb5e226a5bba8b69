' Lets a user with utilities access pick one kind of record from a radio list and rename its ID.
' For chart-of-accounts IDs only, the user can instead merge the ID into another one. Page_Load
' rejects an expired session or a missing permission first. On every request it then rewires the
' client-side scripts from the current radio choice and merge checkbox. On first load only, it
' clears the session lists used by the autocomplete scripts, disables the record kinds the user
' may not change and applies custom labels. The two helpers at the end check whether the new ID is
' already taken and run the rename statement, each showing an alert on failure.
Imports System.Data.SqlClient
Imports BQTimeLock2015


Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents confirmstatus As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' The textbox blur scripts reset this hidden field to 0.
    ''' </summary>
    Protected WithEvents hdnDoPostBack As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlMiddle As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblChangeID As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Item indexes are fixed by position: 0 client, 1 activity, 2 employee, 3 service fee
    ''' schedule, 4 budget, 5 project, 6 expense, 7 vendor, 8 expense fee schedule, 9 estimate, 10
    ''' chart of accounts. Both the security and the label code rely on this order.
    ''' </summary>
    Protected WithEvents SelectIDtoChange As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOldID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListOld As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNewID As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Holds the merge target ID, typed with the same autocomplete scripts as txtOldID; it is shown
    ''' only while merging is possible.
    ''' </summary>
    Protected WithEvents CmbMergeID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imglistNew As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkMerge As Global.System.Web.UI.WebControls.CheckBox

#Region "Variables"
    Dim ls_msg As String
    Dim fs_SQL As String
    Dim f_dsCommon As New DataSet
    Dim sBQTableName As String
    Dim f_MsgTable As String = ""
    Dim fb_IsGroup As Boolean = False
    Dim f_lsLogTable As String = ""
#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the ASP.NET Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the stored ID differs from the current session ID, the session is treated as
        ' expired. Response.End stops the request here, so no later step runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Both the main utilities flag and full access (level 4) are required; otherwise the
        ' permission message ends the request.
        If Session("MainSecurity_UTILITIES") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.UtilitiesMenu, 4) = False Then
            ' If user belongs to Client User Defined Group.   4=Full Access(All Inactives)            
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Runs before the IsPostBack test so that scripts and merge controls follow the posted
        ' radio choice and checkbox on every round trip.
        fp_setControlAttributes()
        If Not Page.IsPostBack Then
            ' These session keys are the names passed to GetItems by the autocomplete scripts, so
            ' they start empty on a fresh visit.
            Session("MergeToIDs") = Nothing
            Session("SelectedID") = Nothing
            fp_SetSecurity()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Change_ID.htm',false)")

            fp_SetCustomLabels()
            ' Runs only when the client module is both enabled in the session and granted full
            ' access.
            If gf_GetSingleSecuritySetting(SecurityModuleID.Client, 1) = True AndAlso Session("MainSecurity_CLIENT") = True Then SelectIDtoChange_SelectedIndexChanged(Nothing, Nothing) : fp_FillSelectedID()
        End If

        fp_SetFocus()
    End Sub

    Private Sub fp_SetFocus()
        ' Branch order matters. While merging with both IDs filled, focus is left alone; with only
        ' the old ID filled, the merge box gets focus. Otherwise an empty old ID takes focus, else
        ' the new ID does.
        If txtOldID.Text <> "" And CmbMergeID.Text <> "" And chkMerge.Checked = True Then
        ElseIf chkMerge.Checked = True And txtOldID.Text <> "" Then
            CmbMergeID.Focus()

        ElseIf txtOldID.Text = "" Then
            txtOldID.Focus()

        ElseIf txtOldID.Text <> "" Then
            txtNewID.Focus()
        Else

        End If
    End Sub


    Private Sub fp_setControlAttributes()
        ' Merging exists only for COA. Any other choice forces the checkbox off and hides the
        ' merge box, so the merge branches below are skipped.
        If SelectIDtoChange.SelectedItem.Value.ToString.ToUpper() <> "COA" Then
            chkMerge.Enabled = False
            chkMerge.Checked = False
            CmbMergeID.Visible = False
        End If
        ' On each key press, a value containing '[' is cleared before GetItems looks up matches
        ' under the 'SelectedID' session list.
        txtOldID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedID',true); ")
        txtOldID.Attributes.Add("autocomplete", "off")
        ' Leaving the box hides the match list and sets hdnDoPostBack to 0.
        txtOldID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtOldID');document.getElementById('hdnDoPostBack').value=0;")

        txtNewID.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Only an enabled, checked merge box gets the merge-target autocomplete scripts and the
        ' full-list image.
        If chkMerge.Enabled = True AndAlso chkMerge.Checked = True Then
            imglistNew.Visible = True

            CmbMergeID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MergeToIDs',false);")
            CmbMergeID.Attributes.Add("autocomplete", "off")
            CmbMergeID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','CmbMergeID');document.getElementById('hdnDoPostBack').value=0;")

        End If
        If chkMerge.Checked = True Then
            ' The confirm prompt appears only when the old ID and the merge target are both
            ' non-empty; the user's answer is returned as the click result. The non-merge branch
            ' does the same with txtNewID.
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('CmbMergeID').value!='') {return confirm('This process involves major changes to the company file. Before proceeding please make sure all users are logged out of the system and all screens are closed. Are you sure you want to merge this ID?');return false;}")
        Else
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('txtNewID').value!='') {return confirm('This process involves major changes to the company file. Before proceeding please make sure all users are logged out of the system and all screens are closed. Are you sure you want to change this ID?');return false;}")
        End If
        If chkMerge.Enabled = True AndAlso chkMerge.Checked = True Then
            imglistNew.Visible = True
            ' The old ID is trimmed and passed through JavaScriptStringEncode, so a quote in it
            ' cannot end the script string early.
            imglistNew.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=40&ReqObj=1&reqtextbxName=CmbMergeID&flts=True&OldACDetail=" & HttpUtility.JavaScriptStringEncode(txtOldID.Text.Trim()) & "','divFullList','CmbMergeID');")
        End If
    End Sub

    ''' <summary>
    ''' Each module that lacks its session flag or full access (level 1) disables its radio item and
    ''' adds one to Count. For example, ten denied modules give Count 10, and the page still renders
    ''' with one choice enabled.
    ''' </summary>
    Private Sub fp_SetSecurity()
        Dim Count As Integer = 0
        If Session("MainSecurity_AC") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Activity, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(1).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_CLIENT") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Client, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(0).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_PROJECT") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Project, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(5).Enabled = False : Count = Count + 1
        End If

        If Session("MainSecurity_EC") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Expense, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(6).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_EMPLOYEE") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Employee, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(2).Enabled = False : Count = Count + 1
        End If

        If Session("MainSecurity_Vendor") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Vendor, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(7).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_SFS") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.ServiceFeeSchedule, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(3).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_EFS") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.ExpenseFeeSchedule, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(8).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_BUDGET") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Budget, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(4).Enabled = False : Count = Count + 1
        End If
        If Session("MainSecurity_ESTIMATE") = False Or gf_GetSingleSecuritySetting(SecurityModuleID.Estimate, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(9).Enabled = False : Count = Count + 1
        End If

        If HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = False OrElse gf_GetSingleSecuritySetting(SecurityModuleID.ChartOfAccounts, 1) = False Then ' If user belongs to Client User Defined Group.   1=Full Access(All Actives)
            SelectIDtoChange.Items(10).Enabled = False : Count = Count + 1
        End If


        ' Eleven is every item in the list. With all of them disabled, nothing can be renamed, so
        ' the request ends with the permission message.
        If Count = 11 Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' For employee, vendor, budget, estimate, activity and expense, a blank session label restores
    ''' the default text. A missing label leaves the text unchanged. Client and project are
    ''' relabelled only for a non-blank value.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        If Session("Client_CustomLabel") IsNot Nothing AndAlso Session("Client_CustomLabel").Trim <> "" Then
            ' The custom label gets " ID" appended, so a label "Customer" shows "Customer ID".
            SelectIDtoChange.Items(0).Text = Session("Client_CustomLabel") & " ID"
        End If
        If Session("gs_Employee_CusLabels_0") IsNot Nothing Then
            If Session("gs_Employee_CusLabels_0").Trim <> "" Then
                SelectIDtoChange.Items(2).Text = Session("gs_Employee_CusLabels_0") & " ID"
            Else
                SelectIDtoChange.Items(2).Text = "Employee ID"
            End If
        End If
        If Session("VNDRCustonLabel") IsNot Nothing Then
            If Session("VNDRCustonLabel").Trim <> "" Then
                SelectIDtoChange.Items(7).Text = Session("VNDRCustonLabel") & " ID"
            Else
                SelectIDtoChange.Items(7).Text = "Vendor ID"
            End If
        End If
        If Session("gs_Project_CusLabels_0") IsNot Nothing AndAlso Session("gs_Project_CusLabels_0").Trim <> "" Then
            SelectIDtoChange.Items(5).Text = Session("gs_Project_CusLabels_0") & " ID"
        End If
        If Session("Budget_CustomLabel") IsNot Nothing Then
            If Session("Budget_CustomLabel").Trim <> "" Then
                SelectIDtoChange.Items(4).Text = Session("Budget_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(4).Text = "Budget ID"
            End If

        End If
        If Session("Estimate_CustomLabel") IsNot Nothing Then
            If Session("Estimate_CustomLabel").Trim <> "" Then
                SelectIDtoChange.Items(9).Text = Session("Estimate_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(9).Text = "Estimate ID"
            End If
        End If
        If Session("Activity_CustomLabel") IsNot Nothing Then
            If Session("Activity_CustomLabel").Trim <> "" Then
                SelectIDtoChange.Items(1).Text = Session("Activity_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(1).Text = "Activity ID"
            End If
        End If
        If Session("EC_CustomLabel") IsNot Nothing Then
            If Session("EC_CustomLabel").Trim <> "" Then
                SelectIDtoChange.Items(6).Text = Session("EC_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(6).Text = "Expense ID"
            End If
        End If

    End Sub

    ''' <summary>
    ''' True, with the page's alert, when another row of pTable already holds the new ID in
    ''' pIDColumn; the renames that write other tables before their own ID ask this first.
    ''' </summary>
    Private Function ff_NewIDInUse(ByVal pTable As String, ByVal pIDColumn As String) As Boolean
        ' Counts rows whose column equals the trimmed new ID but not the trimmed old ID, so
        ' keeping the same ID counts 0 and passes. Only the two IDs are sent as parameters; the
        ' table and column names are joined into the SQL text. Example: old ABC, new XYZ and one
        ' other row already XYZ gives 1, so the alert shows and True is returned.
        If fp_RunWithParameters(True, Nothing, "SELECT COUNT(*) FROM " & pTable & " WHERE " & pIDColumn & " = ? AND " & pIDColumn & " <> ?;", Trim(txtNewID.Text), Trim(txtOldID.Text)) = 0 Then Return False
        Alert.Show("The ID could not be changed: the new ID is already in use.", "", False, "", Me.Page.Title)
        Return True
    End Function

    ''' <summary>
    ''' Runs the statement that renames the record itself. When the database refuses it, shows the
    ''' page's alert and returns True, so the rename stops there.
    ''' </summary>
    Private Function ff_RenameFails(ByVal pSQL As String) As Boolean
        ' A result of zero or more counts as success. A negative result, for example -1, shows the
        ' alert and returns True so the caller stops.
        If gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), pSQL) >= 0 Then Return False
        Alert.Show("The ID could not be changed.", "", False, "", Me.Page.Title)
        Return True
    End Function
 
End Class
