' Prepares the General tab of the client edit page on each request, using session values for edit
' mode, permissions, custom labels and data-provider choice. Load enables or disables the ID,
' save, update and auto-add controls and relabels fields on first load only. On every request it
' also rebuilds the project and employee lookup tables into session keys that the client-side
' autocompletion scripts name. A separate routine wires browser handlers for input cleaning,
' masks, validation, lookup lists and inactivation prompts, and another copies the totals labels
' into session.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ZenveLia.TimeLock
Imports System.Security.Cryptography
Imports System.Web.UI
Imports Microsoft.VisualBasic.DateAndTime
Partial Public Class Client_Edit
    Inherits BasePage


#Region "     Tab General Part      "
    ''' <summary>
    ''' Called once per request. The ID box is editable only when creating a client. The other steps
    ''' run in an order that lets the last one override earlier Enabled settings.
    ''' </summary>
    Private Sub fp_ClientGeneralLoad()

        Try
            ' Appending an empty string turns a missing session value into an empty string, so the
            ' comparison cannot fail on Nothing. Any other exception is swallowed and the ID box
            ' keeps its previous state.
            If Session("ClientMode") & "" = "Edit" Then
                txtCliID.Enabled = False
            ElseIf Session("ClientMode") & "" = "New" Then
                txtCliID.Enabled = True
            End If


        Catch ex As Exception

        End Try

        ' Permissions and custom labels are applied only on the first load. Later postbacks keep
        ' those control settings from the page's own state.
        If Page.IsPostBack = False Then
            fp_ImplementClientSecurityClientGeneral()
            fp_DisplayCustomLabelsClientGeneral()
        End If
        ' The lookup tables are rebuilt on every request because they depend on
        ' chkFilters.Checked, which can change on a postback.
        fp_FillProjectID()
        fp_FillClientManager()
       
        ' Runs last so its save and update choices replace those made by
        ' fp_ImplementClientSecurityClientGeneral.
        fp_HideShowControlsClientGeneral()
    End Sub
    ''' <summary>
    ''' Session permission values are assigned straight to Enabled, so each control follows the
    ''' stored flag for the current user.
    ''' </summary>
    Private Sub fp_ImplementClientSecurityClientGeneral()
        lnkUpdate.Enabled = Session("AllowUpdate_Client")
        chkAutoAdd.Enabled = Session("AllowAutoAddProject")
        txtcProjectID.Enabled = Session("AllowAutoAddProject")
        txtProjCode.Enabled = Session("AllowAutoAddProject")
        txtProjPhase.Enabled = Session("AllowAutoAddProject")
        ' In New mode the update link is disabled whatever the update permission says.
        If Session("ClientMode") & "" = "New" Then
            lnkUpdate.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Builds an active-project list and stores it in session for the autocompletion box. Each row
    ''' is one "ID" column, for example "P100 |. Website".
    ''' </summary>
    Private Sub fp_FillProjectID()
        Try
            Dim strSQLQuery, strProjectFliter As String
            Dim Dt As DataTable

            ' The SQL Server form uses + and coalesce. Concatenating NULL there yields NULL, so
            ' coalesce keeps the ProjectID when ProjectName is empty. The other provider uses &
            ' with double-quoted literals.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQuery = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                strSQLQuery = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If

            strSQLQuery = strSQLQuery + " FROM Project "
            ' Control Filters
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Limits projects to those with a ControlType 1 EmployeeControl row for the
                ' current user. This applies only when the skip flag is off, security is on and
                ' the user is not SUPERVISOR. Quotes in the user ID are doubled for the SQL
                ' literal.
                strSQLQuery = strSQLQuery + " INNER JOIN " _
                    & "(SELECT ControlID FROM EmployeeControl " _
                    & "WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                strSQLQuery = strSQLQuery + " ON Project.ProjectID = EC.ControlID "
            End If
            ' A project counts as active when its status is NULL or exactly 'Active'.
            strSQLQuery = strSQLQuery & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

            ' The per-user PROJ_FILTERS setting is pasted verbatim into IN(...), so it must
            ' already be a comma-separated list of SQL literals.
            strProjectFliter = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' A trailing comma would leave IN(...) malformed. For example, "'P1','P2'," becomes
            ' "'P1','P2'".
            If strProjectFliter.EndsWith(",") Then
                strProjectFliter = strProjectFliter.Substring(0, strProjectFliter.Length - 1)
            End If
            ' The filter is applied only when the Filters box is checked and the setting is
            ' non-empty; otherwise every active project is listed.
            If chkFilters.Checked = True AndAlso strProjectFliter <> "" Then
                strSQLQuery = strSQLQuery + "AND ProjectID IN(" + strProjectFliter + ") "

            End If
            strSQLQuery = strSQLQuery & " ORDER BY ProjectID;"
            Dt = gf_GetDataTable(Session("CnGlobal"), strSQLQuery, 1, 10, Session("MaximumRecords"), True)
            ' This key is the same name that txtcProjectID's onkeyup script passes to
            ' Proj_Engine.aspx. Because errors are swallowed, a failed query leaves whatever table
            ' this key held before.
            Session("cProjectTableAjax") = Dt

		Catch ex As Exception

		Finally

		End Try
    End Sub
    ''' <summary>
    ''' Builds the active-employee list for the client manager box the same way as the project list.
    ''' It has no EmployeeControl join, and each row joins ID, last, first, middle and title with "
    ''' |. ".
    ''' </summary>
    Private Sub fp_FillClientManager()
        Try
            Dim strSQLQuery As String
            Dim ClientManagerDataTable As DataTable

            Dim strEmployeeFliter As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQuery = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                strSQLQuery = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' The doubled parentheses are harmless. This WHERE ends with a space, so the filter
            ' clause below can append "AND" directly.
            strSQLQuery = strSQLQuery + " FROM Employee WHERE ((Status IS NULL OR Status='Active')) "

            ' Trimming the trailing comma has the same purpose as for PROJ_FILTERS.
            strEmployeeFliter = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If strEmployeeFliter.EndsWith(",") Then
                strEmployeeFliter = strEmployeeFliter.Substring(0, strEmployeeFliter.Length - 1)
            End If
            If chkFilters.Checked = True AndAlso strEmployeeFliter <> "" Then
                strSQLQuery = strSQLQuery + "AND EmployeeID IN(" + strEmployeeFliter + ") "
            End If
            strSQLQuery = strSQLQuery & " ORDER BY EmployeeID;"
            ClientManagerDataTable = gf_GetDataTable(Session("CnGlobal"), strSQLQuery, 1, 10, Session("MaximumRecords"), True)
            ' Read back by txtcClientManager's autocompletion through the cEmployeeTableAjax key.
            Session("cEmployeeTableAjax") = ClientManagerDataTable

		Catch ex As Exception

		Finally

		End Try
    End Sub
    ''' <summary>
    ''' Replaces default captions with the configured client and project terms. For example,
    ''' Client_CustomLabel "Customer" yields "Customer ID:", "Customer Manager:", "Customer Since:"
    ''' and the tooltip "Clone Current Customer".
    ''' </summary>
    Private Sub fp_DisplayCustomLabelsClientGeneral()
        Try
            If Session("Client_CustomLabel") & "" <> "" Then
                lblClient.Text = Session("Client_CustomLabel") & " ID:"
            End If
            If Session("CompanyCustomLabel") & "" <> "" Then
                lblClientCompany.Text = Session("CompanyCustomLabel") & ":"
            End If

            If Session("Client_CustomLabel") & "" <> "" Then
                Label17.Text = Session("Client_CustomLabel") & " Manager:"
            End If

            If Session("Client_CustomLabel") & "" <> "" Then
                Label6.Text = Session("Client_CustomLabel") & " Since:"
            End If

            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                chkAutoAdd.Text = "Auto Add New " & Session("gs_Project_CusLabels_0")
            End If
            If Session("Client_CustomLabel_1") & "" <> "" Then
                lblClientOther1.Text = Session("Client_CustomLabel_1") & ":"
            End If

            ' Labels 2, 6, 7 and 10 are trimmed before the test, so a whitespace-only setting
            ' keeps the default caption. The other labels are tested untrimmed.
            If Trim(Session("Client_CustomLabel_2") & "") <> "" Then
                lblClientOther2.Text = Session("Client_CustomLabel_2") & ":"
            End If
            If Trim(Session("Client_CustomLabel_6") & "") <> "" Then
                lblClientState.Text = Session("Client_CustomLabel_6") & ":"
            End If
            If Trim(Session("Client_CustomLabel_7") & "") <> "" Then
                lblClientZip.Text = Session("Client_CustomLabel_7") & ":"
            End If
            If Trim(Session("Client_CustomLabel_10") & "") <> "" Then
                lblClientFedID.Text = Session("Client_CustomLabel_10") & ":"
            End If
            If Session("Client_CustomLabel") & "" <> "" Then
                lnkClone.ToolTip = "Clone Current " & Session("Client_CustomLabel")
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' In Edit mode only update may be enabled, by permission. In New mode only save may be
    ''' enabled, by add permission. Any other mode leaves all three links untouched.
    ''' </summary>
    Private Sub fp_HideShowControlsClientGeneral()
        Try
            If Session("ClientMode") & "" = "Edit" Or Session("ClientMode") & "" = "New" Then
                If Session("ClientMode") & "" = "Edit" Then

                    lnkSave.Enabled = False
                    lnkUpdate.Enabled = Session("AllowUpdate_Client")

                Else
                    lnkSave.Enabled = Session("AllowAddNew_Client")
                    lnkUpdate.Enabled = False
                End If
                ' The journal link follows the notes permission in both Edit and New modes.
                lnkViewjournal.Enabled = Session("AllowAcsessClientNotes")
            End If
          

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Counts this client's projects whose status is not 'InActive'. A NULL status fails the
    ''' &lt;&gt; test, so those rows are not counted.
    ''' </summary>
    Private Sub fp_ControlAttributesClientGeneral()
        Dim intCl As Integer
        Dim strSql As String
        strSql = "SELECT COUNT(ProjectID) FROM Project where ( ProjectStatus <> 'InActive')" _
            & " AND  ClientID='" & Replace(Session("cClientID") & "", "'", "''") & "';"

        intCl = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"), "Double")
        ' Update gets a confirm prompt only if the client has counted projects or auto-add is
        ' checked. Otherwise any earlier onclick is removed and no prompt appears.
        If intCl > 0 Or chkAutoAdd.Checked = True Then
            lnkUpdate.Attributes.Remove("onclick")
            If intCl > 0 Then
                ' When the status dropdown's second entry is selected, the browser asks the user
                ' to confirm. The true/false answer goes into Hidden1, so the server can tell
                ' whether linked projects should be inactivated.
                lnkUpdate.Attributes.Add("onclick", "javascript:if (document.getElementById('cmbClientStatus').selectedIndex==1)document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
            Else
                ' With no counted projects but auto-add checked, the prompt appears only if a
                ' project code has been typed, because only then would a project be linked.
                lnkUpdate.Attributes.Add("onclick", "javascript:if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
            End If
        Else
            lnkUpdate.Attributes.Remove("onclick")
        End If

        If chkAutoAdd.Checked = True Then
            ' Save uses the same prompt but records the answer in Hidden2, which keeps it apart
            ' from the update answer.
            lnkSave.Attributes.Add("onclick", "javascript:if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden2').value=confirm('Click OK To Inactivate The " & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
        Else
            lnkSave.Attributes.Remove("onclick")
        End If

        ' Each mask is stored in session. When gf_SetMaskAttributes returns False, the field falls
        ' back to the checkPhoneFax keypress filter.
        Session("ClientDetPhonFrmt") = gf_chkMask("Client", "Phone")
        If gf_SetMaskAttributes(txtCliPhone, Session("ClientDetPhonFrmt")) = False Then
            txtCliPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientMainFaxFrmt") = gf_chkMask("Client", "Main Contact Fax")
        If gf_SetMaskAttributes(txtCliFax, Session("ClientMainFaxFrmt")) = False Then
            txtCliFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientFedIdFrmt") = gf_chkMask("Client", "FedID")
        If gf_SetMaskAttributes(txtCliFedId, Session("ClientFedIdFrmt")) = False Then
            txtCliFedId.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientZipFrmt") = gf_chkMask("Client", "Zip")
        If gf_SetMaskAttributes(txtCliZip, Session("ClientZipFrmt")) = False Then
            txtCliZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' The client ID and project code accept only alphanumeric keys. Free-text fields are
        ' cleaned on blur, and the memo uses a separate cleaner for notes.
        txtCliID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtCliCo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliSt.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        txtProjCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtProjCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtProjPhase.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtCliWeb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtCliEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtCliEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtCliWeb.Attributes.Add("onblur", "javascript:ValidateUrl(this,false)")

        ' Pressing a key in the email or web box runs a script that can open the mail client or
        ' the URL. The hover handlers change the cursor to hint at this.
        txtCliEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtCliWeb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")

        txtCliWeb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliWeb.Attributes.Add("onmouseout", "this.style.cursor='default'")
        txtCliEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")
        ' Any '[' typed empties the box before the lookup runs. The script then queries
        ' Proj_Engine.aspx with the session table key filled by fp_FillProjectID.
        txtcProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','cProjectTableAjax',false);")
        ' Turning off browser autocomplete stops the browser's own suggestions from covering the
        ' lstMatch list.
        txtcProjectID.Attributes.Add("autocomplete", "off")
        txtcProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtcProjectID');")

        ' Also sets skipWarning and writes a focus marker into hdnClientViewFocus. The group box
        ' below does the same with a different marker.
        txtcClientManager.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','cEmployeeTableAjax',false);document.getElementById('hdnClientViewFocus').value=2;")
        txtcClientManager.Attributes.Add("autocomplete", "off")
        txtcClientManager.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtcClientManager');")

        txtClientDefaultGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ClientGroupDataTable',false);document.getElementById('hdnClientViewFocus').value=5;")
        txtClientDefaultGroup.Attributes.Add("autocomplete", "off")
        txtClientDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientDefaultGroup');")
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=10&ReqObj=0&reqtextbxName=txtClientDefaultGroup&flts=True','divFullList','txtClientDefaultGroup');")

        txtMsgOnInvoice.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' The full-list buttons pass flts to match chkFilters, so the popup honours the same
        ' filter choice as the autocompletion tables. The project list also passes the
        ' employee-control skip flag.
        If chkFilters.Checked Then
            ImgListCliProj.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtcProjectID&flts=True&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','divFullList','txtcProjectID');")
            imgListCli.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtcClientManager&flts=True','divFullList','txtcClientManager');")
        Else
            ImgListCliProj.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=1&reqtextbxName=txtcProjectID&flts=False&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','divFullList','txtcProjectID');")
            imgListCli.Attributes.Add("onclick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtcClientManager&flts=False','divFullList','txtcClientManager');")
        End If

    End Sub
    ''' <summary>
    ''' Copies the current text of each cost, billing, hours and payment label into a session key of
    ''' the same name, so later requests can read the displayed totals.
    ''' </summary>
    Private Sub fp_CopySessionVariables()
        ' An exception stops the copy at that label and is swallowed, so later keys keep their
        ' older values.
        Try
            Session("lblNetLaborCost") = lblNetLaborCost.Text
            Session("lblExtraLaborCost") = lblExtraLaborCost.Text
            Session("lblTotLbrCostAmt") = lblTotLbrCostAmt.Text
            Session("lblNetLaborBillAmt") = lblNetLaborBillAmt.Text
            Session("lblExtraLaborAmt") = lblExtraLaborAmt.Text
            Session("lblTotLbrBillAmt") = lblTotLbrBillAmt.Text
            Session("lblNonReimbExpCost") = lblNonReimbExpCost.Text
            Session("lblReimbExpCost") = lblReimbExpCost.Text
            Session("lblTotExpCostAmt") = lblTotExpCostAmt.Text
            Session("lblTotalCost") = lblTotalCost.Text
            Session("lblTotExpBillAmt") = lblTotExpBillAmt.Text
            Session("lblTotAmtBillable") = lblTotAmtBillable.Text
            Session("lblTotAmtBilled") = lblTotAmtBilled.Text
            Session("lblaHours") = lblaHours.Text
            Session("lblTEHours") = lblTEHours.Text
            Session("lblTotAmtPaid") = lblTotAmtPaid.Text
            Session("lblRetainerPaid") = lblRetainerPaid.Text
            Session("lblTotalAmtOwed") = lblTotalAmtOwed.Text
            Session("lblRetainerAvail") = lblRetainerAvail.Text
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
