''' <summary>
''' An ASP.NET page that loads one client's name, address and contact details into editable fields
''' and writes edits back to the Client table. On the first request it checks the Change permission,
''' applies input masks, builds the client lookup list and fills the fields from the ClientID
''' query-string value. Changing the ID text reloads the fields. Loading records the ID in
''' ViewState("LoadedClientID"), and saving refuses unless that value matches the current ID, so a
''' save can only overwrite the record that was actually shown. When the user lacks ReadSelf with
''' security on and is not SUPERVISOR, both the lookup list and single-client access are limited to
''' clients of projects assigned to the user through EmployeeControl.
''' </summary>
Public Class Client_ChangeClientAddress
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Without Change permission the response is ended here, so neither the rest of this method
        ' nor any postback handler such as the save runs.
        If gf_GetSingleSecuritySetting(SecurityModuleID.Client, ModuleFuncParameter.Change) = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Fields are filled only on the first request; on postbacks they keep the posted values,
        ' so refilling would overwrite the user's edits. Masking must come before fp_fillControls,
        ' because the formatting there reads the mask values from ViewState.
        If Not IsPostBack Then
            'Set Masks
            fp_SetMasking()

            'Client ID
            txtClientID.Text = Request.QueryString("ClientID")
            'Fill Control
            fp_FillClientID()
            'fill the other fields
            fp_fillControls()
            'enables the permission to add or update a record to the database
            lnkSave.Enabled = gf_GetSingleSecuritySetting(SecurityModuleID.Client, ModuleFuncParameter.Change)

        End If
    End Sub
    ''' <summary>
    ''' Each mask is looked up once and kept in ViewState, so a later reload through
    ''' txtClientID_TextChanged formats with the same mask. When gf_SetMaskAttributes returns False,
    ''' the field gets the checkPhoneFax keypress filter instead, and this includes the zip field.
    ''' </summary>
    Protected Sub fp_SetMasking()
        ViewState("ClientDetPhonFrmt") = gf_chkMask("Client", "Phone")
        If gf_SetMaskAttributes(txtCliPhone, CStr(ViewState("ClientDetPhonFrmt"))) = False Then
            txtCliPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ViewState("ClientDetMobileFrmt") = gf_chkMask("Client", "Mobile")
        If gf_SetMaskAttributes(txtCliMobile, CStr(ViewState("ClientDetMobileFrmt"))) = False Then
            txtCliMobile.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ViewState("ClientDetFaxFrmt") = gf_chkMask("Client", "Fax")
        If gf_SetMaskAttributes(txtFax, CStr(ViewState("ClientDetFaxFrmt"))) = False Then
            txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ViewState("ClientZipFrmt") = gf_chkMask("Client", "Zip")
        If gf_SetMaskAttributes(txtCliZip, CStr(ViewState("ClientZipFrmt"))) = False Then
            txtCliZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

    End Sub
    Protected Sub fp_fillControls()
        Dim rdClientRead As IDataReader = Nothing
        ' Cleared first so that any early exit leaves the page in a state where
        ' fp_UpdateClientAddress refuses to save. Early exits include a disallowed client, no
        ' matching row and an exception.
        ViewState("LoadedClientID") = Nothing

        Try
            If Not fp_IsClientAllowed(txtClientID.Text.Trim()) Then Exit Sub
            Dim ls_sql As String = ""
            ' Single quotes are doubled to keep the ID inside the SQL literal, e.g. O'Brien
            ' becomes O''Brien.
            ls_sql = "SELECT * FROM Client WHERE ClientID = '" & Replace(txtClientID.Text.Trim(), "'", "''") & "';"

            rdClientRead = gf_ExecuteReader(ls_sql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))

            ' With no matching row the fields keep their previous contents and LoadedClientID
            ' stays empty.
            If Not rdClientRead.Read() Then Exit Sub
            gf_HandleMissingComboItem(ddClientSalute, rdClientRead.Item("ClientMainSalt").ToString, False, True)
            ' Appending "" turns a DBNull column into an empty string before CStr, so missing
            ' values show as blank fields.
            txtFName.Text = CStr(rdClientRead.Item("ClientFName") & "")
            txtLastName.Text = CStr(rdClientRead.Item("ClientLName") & "")
            txtMI.Text = CStr(rdClientRead.Item("ClientMI") & "")
            'Street 1 editor
            txtCliSt1.Text = CStr(rdClientRead.Item("ClientStreet") & "")

            'Street 2 editor
            txtCliSt2.Text = CStr(rdClientRead.Item("ClientStreet2") & "")

            'City
            txtCliCity.Text = CStr(rdClientRead.Item("ClientCity") & "")

            'State
            txtCliState.Text = CStr(rdClientRead.Item("ClientState") & "")

            'Zip and format it accordingly
            txtCliZip.Text = gf_FormatPhoneNumber2(CStr(rdClientRead.Item("ClientZip") & ""), CStr(ViewState("ClientZipFrmt")), "Phone")

            'Phone and format it accordingly
            txtCliPhone.Text = gf_FormatPhoneNumber2(CStr(rdClientRead.Item("ClientPhone") & ""), CStr(ViewState("ClientDetPhonFrmt")), "Phone")

            txtCliEmail.Text = CStr(rdClientRead.Item("ClientEmail") & "")

            txtWeb.Text = CStr(rdClientRead.Item("ClientURL") & "")

            txtCliCountry.Text = CStr(rdClientRead.Item("ClientCountry") & "")

            'Fax and format it accordingly
            txtFax.Text = gf_FormatPhoneNumber2(CStr(rdClientRead.Item("ClientFax") & ""), CStr(ViewState("ClientDetFaxFrmt")), "Phone")

            'Mobile and format it accordingly
            txtCliMobile.Text = gf_FormatPhoneNumber2(CStr(rdClientRead.Item("MobileNumber") & ""), CStr(ViewState("ClientDetMobileFrmt")), "Phone")

            ' Set only after every field has been filled, which marks this ID as the one whose
            ' edits may be saved.
            ViewState("LoadedClientID") = txtClientID.Text.Trim()
        Catch ex As Exception
            ' Any load error is reported as a browser alert, and LoadedClientID stays Nothing, so
            ' saving stays blocked.
            fp_ShowMessage("The client details could not be loaded.")
        Finally
            ' Runs on every path, including the early Exit Sub calls above, so the reader is
            ' always closed.
            gp_CloseReader(rdClientRead)
        End Try
    End Sub

    Protected Sub fp_UpdateClientAddress()
        ' Three guards apply. The record must have loaded, the ID box must still hold that same ID
        ' (the user may have typed another ID whose load failed), and the user must still be
        ' allowed to see the client.
        If ViewState("LoadedClientID") Is Nothing OrElse CStr(ViewState("LoadedClientID")) <> txtClientID.Text.Trim() OrElse Not fp_IsClientAllowed(txtClientID.Text.Trim()) Then
            fp_ShowMessage("The client details were not loaded, so the changes were not saved.")
            Exit Sub
        End If

        Dim ls_sql As String = ""
        ls_sql = "UPDATE Client SET "
        ' Every assignment ends in ", " because LastUpdated is appended last. The salutation is
        ' taken from the dropdown as is, while text fields pass through gf_CleanString. Zip,
        ' phone, fax and mobile pass through gf_CleanPhoneNumber.
        ls_sql &= gf_AppendSQLUpdateString("ClientMainSalt", ddClientSalute.SelectedValue, "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientFName", gf_CleanString(txtFName.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientLName", gf_CleanString(txtLastName.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientMI", gf_CleanString(txtMI.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientStreet", gf_CleanString(txtCliSt1.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientStreet2", gf_CleanString(txtCliSt2.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientCity", gf_CleanString(txtCliCity.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientState", gf_CleanString(txtCliState.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientZip", gf_CleanPhoneNumber(txtCliZip.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientPhone", gf_CleanPhoneNumber(txtCliPhone.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientEmail", gf_CleanString(txtCliEmail.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientURL", gf_CleanString(txtWeb.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientCountry", gf_CleanString(txtCliCountry.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("ClientFax", gf_CleanPhoneNumber(txtFax.Text.Trim()), "String", "JET") & ", "
        ls_sql &= gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtCliMobile.Text.Trim()), "String", "JET") & ", "

        ' Jet SQL wraps date literals in # signs, while other providers get a quoted string.
        ' Either way the timestamp is the current time converted to UTC.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_sql &= " LastUpdated=#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# WHERE ClientID= '" & Replace(txtClientID.Text.Trim, "'", "''") & "'; "
        Else
            ls_sql &= " LastUpdated='" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' WHERE ClientID='" & Replace(txtClientID.Text.Trim, "'", "''") & "';"
        End If

        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)

        ' The modify event is logged after the query runs, and the number of rows changed is not
        ' checked.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Modify", txtClientID.Text.Trim())

    End Sub

    ''' <summary>
    ''' Returns True without a query when the user has ReadSelf, security is off or the user is
    ''' SUPERVISOR. Otherwise it returns True only if at least one project of the client is assigned
    ''' to the user with ControlType 1. This is the same rule that fp_FillClientID applies to the
    ''' lookup list.
    ''' </summary>
    Private Function fp_IsClientAllowed(ByVal ls_ClientID As String) As Boolean
        If Not (gf_GetSingleSecuritySetting(SecurityModuleID.Client, ModuleFuncParameter.ReadSelf) = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then Return True
        Dim rdAllowed As IDataReader = Nothing
        Try
            Dim ls_Sql As String = "SELECT Project.ClientID FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
            ls_Sql &= "WHERE EmployeeControl.ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
            ls_Sql &= "AND Project.ClientID = '" & Replace(ls_ClientID, "'", "''") & "';"
            rdAllowed = gf_ExecuteReader(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
            ' Read returns True when at least one matching row exists.
            Return rdAllowed.Read()
        Finally
            gp_CloseReader(rdAllowed)
        End Try
    End Function

    Private Sub fp_ShowMessage(ByVal ls_Msg As String)
        ' RegisterStartupScript ignores a second registration with the same type and key, so only
        ' the first message in a request is shown.
        Me.Page.ClientScript.RegisterStartupScript(GetType(Client_ChangeClientAddress), "MsgWin", "<script language=Javascript>alert('" & ls_Msg & "');</script>")
    End Sub

    ''' <summary>
    ''' Builds the lookup query for active clients and stores the result in Session, where the
    ''' client-side GetItems call set up in Page_PreRender finds it.
    ''' </summary>
    Private Sub fp_FillClientID()
        Try

            'Reads the Reader Permissions
            Dim lb_RDPermisison As Boolean
            lb_RDPermisison = gf_GetSingleSecuritySetting(SecurityModuleID.Client, ModuleFuncParameter.ReadSelf)


            Dim ls_Sql As String
            ' SQL Server concatenates with + and needs coalesce so a null first name does not null
            ' the whole label, while Jet uses & for the same label.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_Sql = "SELECT  Client.ClientID , Client.ClientID + ' |. ' + coalesce(Client.ClientFName,'')  as ID "
            Else
                ls_Sql = "SELECT Client.ClientID , Client.ClientID & "" |. "" & Client.ClientFName  as ID "
            End If
            ls_Sql &= " FROM Client "

            ' The user's assigned projects are joined in only under the same restriction as
            ' fp_IsClientAllowed, so restricted users see only clients of their projects.
            If lb_RDPermisison = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_Sql &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                ls_Sql &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND " '1 - Project
                ls_Sql += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                ls_Sql &= "ON Project.ProjectID = EC2.ControlID) EC "
                ls_Sql &= "ON Client.ClientID = EC.ClientID "
            End If

            ls_Sql &= " WHERE Client.Status = 'Active';"

            Const ls_ReqTxtBxName As String = "txtClientID"
            Dim i_ReqObj As Integer = 0
            Dim i_reqTxtBx As Integer = 5
            ' Clicking the list opens the full client list for txtClientID. SkipEmployeeControl
            ' carries the ReadSelf flag as True or False text, and the list is limited to active
            ' clients.
            lstClientID.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=" & i_reqTxtBx & "&ReqObj=" & _
             i_ReqObj & "&reqtextbxName=" & ls_ReqTxtBxName & "&flts=True" & _
             "&SkipEmployeeControl=" & lb_RDPermisison & "&ShowActiveClientsOnly=yes','divFullList','txtClientID')" & ";swapDivFullList('#txtClientID');")

            Dim ldt_table As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_Sql, 1, 10, CInt(Session("MaximumRecords")), True)
            ' This key must match the name that Page_PreRender passes to GetItems.
            Session("ChangeClientAddressTableAjax") = ldt_table
        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, wiring client-side behaviour for the ID, web and
    ''' e-mail boxes.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Typing clears the box if it contains '[' and then filters the Session table stored by
        ' fp_FillClientID.
        txtClientID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ChangeClientAddressTableAjax',true)")
        txtClientID.Attributes.Add("autocomplete", "off")
        txtClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientID')")

        txtWeb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtWeb.Attributes.Add("onblur", "javascript:ValidateUrl(this,false)")
        txtWeb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
        txtWeb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtWeb.Attributes.Add("onmouseout", "this.style.cursor='default'")

        txtCliEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtCliEmail.Attributes.Add("onblur", "javascript:validateEmail(this,false)")
        txtCliEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtCliEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

    End Sub

    ''' <summary>
    ''' Saving goes through the load checks in fp_UpdateClientAddress, so a failed or mismatched
    ''' load saves nothing.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        'updates a record in the database
        fp_UpdateClientAddress()
    End Sub
    ''' <summary>
    ''' Fires on postback when the ID text changed. Reloading resets LoadedClientID, so saving then
    ''' applies to the newly shown client only if it loaded.
    ''' </summary>
    Protected Sub txtClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClientID.TextChanged
        fp_fillControls()
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' The try/catch in the script keeps the close working when there is no opener or the
        ' opener has no RefreshOpener function.
        Dim close As String = "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>"
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ChangeClientAddress), "MyWin", close)
    End Sub
End Class
