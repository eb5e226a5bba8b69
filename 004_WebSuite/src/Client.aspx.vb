' Code-behind for the client edit page. Session flags set elsewhere decide which buttons are
' enabled, which panels show and which client-side scripts are attached. The form switches between
' "Edit" and "New" through Session("ClientMode"): fp_ClickNew resets the inputs and sets "New",
' and fp_HideShowControls reads that value afterwards, so it must run second. Delete counts the
' client's projects first, deletes only when there are none, and always ends in fp_CancelCP. Close
' returns to the list page, carrying paging state kept in ViewState.
Imports BQTimeLock2015Netx64.clsCrypto
Imports System.Data.OleDb
Imports Microsoft.Exchange.WebServices.Data
Imports BQTimeLock2015Netx64.TimeLock
Imports BQTimeLock2015Netx64.clsUserSecurity
Imports BQTimeLock2015Netx64.clsEmployee
Partial Public Class Client_Edit
    Inherits BasePage
    ''' <summary>
    ''' Runs only on the first request, not on postbacks. Any exception is swallowed, so a failed
    ''' fill leaves the combos as they were in markup.
    ''' </summary>
    Private Sub fp_ClientDetailsLoad()
        Try
            If Not Page.IsPostBack Then
                lnkUpdate.Enabled = CBool(Session("AllowUpdate_Client"))
                ' The term combo is filled only while it has no data source yet; the currency
                ' combo is refilled on every first load.
                If ddClientTerm.DataSource Is Nothing Then gp_FillTermsCombo(ddClientTerm, True, True)
                gp_FillCurrencyCombo(ddClientCurrency)
                fp_DisplayCustomLabelsClientDetails()
                chkJointInvoice.Text = "Default to Joint Invoice"
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each phone-style field follows the same pattern: its mask string is stored in Session under
    ''' its own key, then applied. When gf_SetMaskAttributes returns False, the field gets the
    ''' checkPhoneFax keypress filter instead.
    ''' </summary>
    Private Sub fp_ControlAttributesClientDetails()

        ' <summary>
        ' This Procedure sets the mask on phone ,date and taxcode fields in client details section
        ' </summary>
        Session("ClientMainPhoneFrmt") = gf_chkMask("Client", "Main Contact Phone")
        If gf_SetMaskAttributes(txtPhone, CType(Session("ClientMainPhoneFrmt"), String)) = False Then
            txtPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientDetMobileFrmt") = gf_chkMask("Client", "Mobile")
        If gf_SetMaskAttributes(txtMobile, CType(Session("ClientDetMobileFrmt"), String)) = False Then
            txtMobile.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientDetFaxFrmt") = gf_chkMask("Client", "Fax")
        If gf_SetMaskAttributes(txtFax, CType(Session("ClientDetFaxFrmt"), String)) = False Then
            txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ' The two tax-rate boxes get three handlers each: focus tracking, a RatesEdited call
        ' naming the box on blur, and a numeric-only keypress filter.
        MainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('MainServiceTax');")
        MainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        MainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax');")
        MainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExt.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax')")

        ' The name and custom text fields run CleanString on the client when the user leaves them.
        txtFName.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtLastName.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtOther4.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtOther5.Attributes.Add("onblur", "javascript:CleanString(this)")
    End Sub

    Private Sub fp_DisplayCustomLabelsClientDetails()
        '<summary>
        'This Procedure displays the custom labels in the controls
        '</summary>
        Try
            ' Appending "" turns a missing session value into an empty string before Trim. A label
            ' is replaced only when its custom text is non-blank: "Region" gives "Region:", while
            ' "  " leaves the markup text in place.
            If Trim(Session("Client_CustomLabel_3") & "") <> "" Then
                lblClientOther3.Text = Session("Client_CustomLabel_3") & ":"
            End If

            If Trim(Session("Client_CustomLabel_4") & "") <> "" Then
                lblClientOther4.Text = Session("Client_CustomLabel_4") & ":"
            End If
            If Trim(Session("Client_CustomLabel_5") & "") <> "" Then
                lblClientOther5.Text = Session("Client_CustomLabel_5") & ":"
            End If
            If Trim(Session("Client_CustomLabel_8") & "") <> "" Then
                lblClientMST.Text = Session("Client_CustomLabel_8") & ":"
            End If
            If Trim(Session("Client_CustomLabel_9") & "") <> "" Then
                lblClientMET.Text = Session("Client_CustomLabel_9") & ":"
            End If
        Catch ex As Exception
            ''Error is not logged for exception so that on Events page are not loaded it can be zero to avoid waiting time.
        End Try
    End Sub

    Private Sub fp_ImplementClientSecurity()
        '<summary>
        'This Procedure implebments the security - enables or disables controls
        '</summary>
        Try
            ' CBool of a missing session value is False, so without the permission the New, Save
            ' and Clone links stay disabled.
            lnkNew.Enabled = CBool(Session("AllowAddNew_Client"))
            lnkSave.Enabled = CBool(Session("AllowAddNew_Client"))
            lnkClone.Enabled = CBool(Session("AllowAddNew_Client"))

            cmdContact.Enabled = True
            LnkContact.Enabled = True
            ' Without the use permission, the security message is written and Response.End stops
            ' the page, so none of the controls below are rendered.
            If Session("AllowToUse_Client") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' These controls change only when the group-update flag exists. Removing onclick from
            ' the image button keeps the group picker from opening on the client.
            If Not Session("AllowGroupUpdate_Client") Is Nothing Then
                If Session("AllowGroupUpdate_Client") = True Then
                    txtClientDefaultGroup.Enabled = True
                    imgLstDefaultGroup.Enabled = True
                Else
                    txtClientDefaultGroup.Enabled = False
                    imgLstDefaultGroup.Enabled = False
                    imgLstDefaultGroup.Attributes.Remove("onclick")
                End If
            End If
            ' This block runs only when the cost flag is false, so it only ever hides the cost
            ' labels; a true flag leaves them as they are in markup.
            If Not Session("showCostOnAccountTabclient") Then
                LabelCostth.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblNetLaborCost.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblExtraLaborCost.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblTotLbrCostAmt.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblExpCost.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblExtraExpCost.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblTotExpCostAmt.Visible = CBool(Session("showCostOnAccountTabclient"))
                lblTotalCost.Visible = CBool(Session("showCostOnAccountTabclient"))
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Any mode other than "Edit", including a missing one, takes the New layout: Save shown,
    ''' Update, navigation and contact links off.
    ''' </summary>
    Private Sub fp_HideShowControls()
        '<summary>
        'This Procedure enables or disables the controls dynamically
        '</summary>
        Try
            If Session("ClientMode") = "Edit" Then
                lnkAttachFiles.Visible = True
                lnkSave.Enabled = False
                lnkSave.Visible = False
                lnkUpdate.Enabled = True
                lnkUpdate.Visible = True
                lnkNext.Visible = True
                lnkPrevious.Visible = True
                cmdContact.Enabled = True
                LnkContact.Enabled = True
            Else
                lnkAttachFiles.Visible = False
                lnkSave.Enabled = True
                lnkSave.Visible = True
                lnkUpdate.Enabled = False
                lnkUpdate.Visible = False
                lnkNext.Visible = False
                lnkPrevious.Visible = False
                cmdContact.Enabled = False
                LnkContact.Enabled = False
            End If

            ' After either branch, the accounts and details panels start hidden through inline
            ' style; the client-side switcher scripts show them later.
            lnkClone.Enabled = CBool(Session("AllowAddNew_Client"))
            ClientAccounts.Style("display") = "none"
            ClientDetails.Style("display") = "none"
        Catch ex As Exception
            Dim err As Exception = ex
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Outside Edit mode the function keeps the Nothing assigned to it, which a Boolean reads as
    ''' False.
    ''' </summary>
    Private Function ff_CheckClientHistoryExist() As Boolean
        '<summary>
        'This Function checks whether any transacations exist for client,if so enables view history button
        '</summary>

        Dim l_iCountTrans As Integer
        Dim l_Sql As String
        ff_CheckClientHistoryExist = Nothing
        If ((Session("ClientMode") & "") = "Edit") Then

            ' Single quotes in the ID are doubled so the literal stays closed, e.g. O'Neil becomes
            ' O''Neil.
            l_Sql = "SELECT Count(ClientID) " _
                  & "FROM TransactionTable " _
                  & "WHERE ClientID='" & Replace(CStr(Session("cClientID")), "'", "''") & "';"

            ' The scalar is requested as "Double" and stored in an Integer. A count of 3 returns
            ' True and 0 returns False.
            l_iCountTrans = gf_ExecuteQueryScalar(l_Sql, CType(Session("cnGlobal"), OleDbConnection), "Double")

            If l_iCountTrans > 0 Then
                ff_CheckClientHistoryExist = True
            Else
                ff_CheckClientHistoryExist = False
            End If

        End If
    End Function

    Private Sub fp_ControlAttributes()
        '<summary>
        'This Procedure sets the attributes of the controls dynamically
        '</summary>
        If Session("AllowClientHistory") = True Then
            ' The history link works only when the user holds the history permission and a saved
            ' client is open in Edit mode.
            If ((Session("ClientMode") & "") = "Edit") Then
                lnkClientHistory.Enabled = True
                lnkClientHistory.Attributes.Add("onclick", "javascript:openClientHistory('ClientHistory.aspx');document.getElementById('hdnCurrentTab').value='lnkClientHistory';document.getElementById('PanelToShow').value=5;return false;")
            Else
                lnkClientHistory.Enabled = False
            End If
        Else
            lnkClientHistory.Enabled = False
        End If

        'setting the attributes of switcher panel

        btnGeneral.Attributes.Add("onclick", "javascript:showGeneralPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=1;return false;")

        ' Each panel button records which panel is showing in the PanelToShow hidden field (1
        ' general, 2 billing, 3 other, 4 account, 5 history). Its trailing "return false" stops
        ' the click from posting back.
        btnBilling.Attributes.Add("onclick", "javascript:showBillingPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=2;return false;")

        btnOther.Attributes.Add("onclick", "javascript:showOtherPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=3;return false;")

        ' Without access to the accounts tab, no switcher script is attached, so clicking the
        ' account button does not show the panel.
        If Session("AllowAccessToAccTab_Client") = True Then
            btnAccount.Attributes.Add("onclick", "javascript:showAccountPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=4;return false;")
        Else
            btnAccount.Attributes.Remove("onclick")
        End If

        ' This depends on lnkClone.Enabled having been set before this runs; the clone popup is
        ' wired only when the link is enabled.
        If lnkClone.Enabled = True Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientClone.aspx','ClientClone','status=0,top=300,left=250,toolbar=0,height=250,scrollbars=0,resizable=0, width=437'); Nwnd.focus();return false;")
        Else
            lnkClone.Attributes.Remove("onclick")
        End If

        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Client_Overview.htm',false);return false;")
        lnkPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=1;")

        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, 1) = True Then
            ' The client ID is URL-encoded first and JavaScript-encoded second, so it survives
            ' both inside the query string and inside the single-quoted script literal.
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 2 & "&pLinkedrecordID=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(Session("cClientID"))) & "','TasksNew','status=0,top=20,left=212,toolbar=0,height=650,scrollbars=0,resizable=0, width=810');Nwnd.focus();")
            cmdTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 2 & "&pLinkedrecordID=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(Session("cClientID"))) & "','TasksNew','status=0,top=20,left=212,toolbar=0,height=650,scrollbars=0,resizable=0, width=810');Nwnd.focus();")
        End If
        FilterEmpVen.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=4;return false;")
        FilterProject.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=4;return false;")

        ' The session's short date-time pattern is passed to insertTimeStamp, which stamps the
        ' memo box in that format.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtCliMemo','" & Session("ShortDateTimePattern") & "');")

        ' The journal link loses its script only when all three hold: no notes permission,
        ' security switched on, and a user other than SUPERVISOR. The user check is
        ' case-insensitive through ToUpper. The journal URL takes the ID from the request, not
        ' from Session.
        If Session("AllowAcsessClientNotes") = False AndAlso Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            lnkViewjournal.Attributes.Remove("onclick")
        Else
            lnkViewjournal.Attributes.Add("onClick", "javascript:var Nwnd=window.open('../Project/ProjectJournal.aspx?jClientID=" + System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(Request.Params("ClientID"))) + "&ViewBy=0','ClientJournal','status=0,top=50,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');  Nwnd.focus(); return false;")
        End If

    End Sub
    Private Sub fp_EnableDisable_ControlsOnEdit()

        ' Puts the buttons into the state for a loaded, existing client. Save goes off, Update
        ' follows the update permission, and contacts can be reached.
        Session("MainImageCover") = False
        lnkClone.Enabled = CBool(Session("AllowAddNew_Client"))

        lnkCancel.Enabled = True
        lnkSave.Enabled = False

        lnkUpdate.Enabled = CBool(Session("AllowUpdate_Client"))

        cmdContact.Enabled = True
        LnkContact.Enabled = True
    End Sub


    Private Sub gridClient_EitIndexChanged(Optional ByVal pCliId As String = "")
        '<summary>
        'Loads values in to screen,enables/disable controls
        '</summary>
        Try
            fp_EnableDisable_ControlsOnEdit()
            Dim ClientID As String
            ' An explicit ID takes priority; an empty argument falls back to the ClientID
            ' query-string value.
            If pCliId = "" Then
                ClientID = Request.QueryString("ClientID")
            Else
                ClientID = pCliId
            End If
            fp_ProcessSessionVariables(True, True, ClientID)
            Try
                ' Totals run in their own Try, so a failed cost calculation does not raise the
                ' "unable to load" alert below.
                fp_CalcClientTotals()   'Calculate costs/totals
            Catch ex As Exception
            End Try
            txtCliID.Enabled = False
            txtCliCo.Focus()
            chkAutoAdd.Checked = False
            txtcProjectID.Text = ""
            txtProjCode.Text = ""
            txtProjPhase.Text = ""


        Catch ex As Exception
            ' Only an exception before or after the totals step reaches here. The custom label is
            ' JavaScript-encoded because it sits inside single-quoted script arguments.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Load Error Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("Client_CustomLabel") & "")) & "','Unable to load the selected " & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("Client_CustomLabel") & "")) & " details.');</script>")
        Finally
        End Try

    End Sub

    Private Sub fp_ClickNew()
        '<summary>
        'This Procedure disables or enables conditionally and clears the control value
        '</summary>
        Try
            ''On clicking New button, the selected client label must not be visible.
            lblSelectedClient.Visible = False
            Session("MainImageCover") = False

            lnkCancel.Enabled = True
            lnkSave.Enabled = CBool(Session("AllowAddNew_Client"))
            LnkContact.Enabled = False
            lnkUpdate.Enabled = False
            lnkClone.Enabled = False

            ' Session values are processed before the mode is set to "New" and the ID is cleared,
            ' so the call still sees the previous mode and client.
            fp_ProcessSessionVariables(True, False, "")
            Session("ClientMode") = "New"
            Session("cClientID") = ""

            ' The mode is copied to ViewState so it survives postbacks of this page.
            ViewState("ClientOPMode") = Session("ClientMode")
            txtCliID.Enabled = True
            txtCliID.Focus()

            chkAutoAdd.Checked = False
            txtcProjectID.Text = ""
            txtProjCode.Text = ""
            txtProjPhase.Text = ""
            Try
                fp_CalcClientTotals()
            Catch ex As Exception
            End Try
            ' Clearing SelectedItem.Selected removes the selection in both FS lists, so a new
            ' client starts with nothing chosen.
            If cmbsFS.SelectedItem IsNot Nothing Then cmbsFS.SelectedItem.Selected = False
            If cmbFSExp.SelectedItem IsNot Nothing Then cmbFSExp.SelectedItem.Selected = False
            fp_EnableDisableControls()
            gridAdditionalContacts.DataBind()
            lblNoAdditionalContacts.Visible = True

        Catch ex As Exception

        Finally

        End Try
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        '<summary>
        'This Procedure arranges client tables and fields for new operation
        '</summary>
        fp_ClickNew()
        ' fp_ClickNew has already set the mode to "New", so this call takes the New branch: Save
        ' shown, Update hidden.
        fp_HideShowControls()
        ' New stays disabled until Cancel or a delete re-enables it through the add-new
        ' permission.
        lnkNew.Enabled = False
    End Sub
    Private Sub fp_NavigateToHome()

        ' Under On Error Resume Next, a failing statement is skipped. If building the redirect URL
        ' fails, for example with no status selected, no redirect happens.
        On Error Resume Next

        dt = Nothing
        Session.Remove("cProjectTableAjax")
        Session.Remove("cEmployeeTableAjax")

        ' The subtraction binds tighter than the string concatenation. A stored row index of 5
        ' sends rowIndex=4, and a missing one sends -1.
        Response.Redirect("Client.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & CInt(Me.ViewState("RowIndexForSelection")) - 1 & "&Status=" & Me.cmbClientStatus.SelectedItem.Text.Trim())
    End Sub


    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        '<summary>
        'This Procedure redirects to client summary page
        '</summary>
        fp_NavigateToHome()
    End Sub
    Private Sub fp_DeleteCP()
        '<summary>
        'This Procedure checks whether any projects exist for client,if so it can't be deleted,if not can be 
        'deleted on  a user confirmation
        '</summary>
        Dim l_i_Query As Short
        ' A project count too large for Short fails the conversion and lands in the Catch, which
        ' shows the delete error alert.
        Dim l_i_Deleted As Short = 0
        Try
            l_i_Query = gf_ExecuteQueryScalar("SELECT Count(*) FROM Project " _
            & "WHERE ClientID = '" & Replace(Trim(Session("cClientID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection), "Double")

            ' A client with any projects is never deleted. The alert names the custom client and
            ' project labels, and Exit Sub still passes through Finally.
            If l_i_Query > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','You cannot delete this " & Session("Client_CustomLabel") & ". There are " & Session("gs_Project_CusLabels_0") & "(s) associated with this " & Session("Client_CustomLabel") & ". You must delete the associated " & Session("gs_Project_CusLabels_0") & "(s) prior to deleting the " & Session("Client_CustomLabel") & " information.'); </script>")
                Exit Sub
            Else
                l_i_Deleted = gf_DeleteRecord(CStr(Session("cClientID")), "ClientID", "Client", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Try
                    ' Logging sits in its own Try, so a logging failure does not turn a finished
                    ' delete into the error alert.
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Delete", Session("cClientID"))
                Catch ex As Exception
                End Try
                ' The success alert is shown only when gf_DeleteRecord returns 0.
                If l_i_Deleted = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Data Deleted Successfully');</script>")
                End If
            End If
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Delete Error Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("Client_CustomLabel") & "")) & "','Unable to delete this " & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("Client_CustomLabel") & "")) & ".');</script>")
        Finally
            ' Finally runs on every path: after a refused delete, after a delete, and after a
            ' failed delete. The form always leaves edit mode.
            l_i_Deleted = 0
            l_i_Query = 0
            fp_CancelCP()
        End Try
    End Sub
    '<summary>
    ' When the page state is changed to New cancel button is disabbled
    ' when ever any edit is done to a particular Client save,upadate button ar enabled 
    ' cancel button  is enabled. 
    ' </summary>
    Public Sub fp_CancelCP()
        Try
            ' Removing the onclick together with disabling the link keeps the clone popup from
            ' opening on the client.
            lnkClone.Enabled = False
            lnkClone.Attributes.Remove("onclick")
            ' New is re-enabled only for users holding the add-new permission.
            lnkNew.Enabled = CBool(Session("AllowAddNew_Client"))
            lnkCancel.Enabled = False
            'To exit edit mode and go to normal view
            SetGridEditMode()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        '<summary>
        ' When the page state is changed to New cancel button is disabbled
        ' when ever any edit is done to a particular Client, save,Update button are enabled 
        ' and while clicking New again, its state is changed to ind then savae,update button
        ' are disabled and cancal Button is enabled at the same time.
        ' </summary>
        fp_ClickNew()
        ' fp_ClickNew resets the form into New mode, so Cancel leaves a blank new-client form
        ' rather than restoring the previous record.
        LnkContact.Enabled = False

        lnkNew.Enabled = CBool(Session("AllowAddNew_Client"))
        ' Clears the stored client filter string kept under fs_ClieWhere.
        Session("fs_ClieWhere") = ""
        ' Unlike lnkNew_Click, Cancel leaves New enabled, per permission, and turns itself off
        ' until the next edit.
        lnkCancel.Enabled = False

    End Sub
End Class
