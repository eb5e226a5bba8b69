' Saves a new client from the edit form. fp_SaveRecord runs a chain of checks: required fields,
' the auto-add project values, a duplicate client ID, the custom type fields and whether the
' manager exists. Each failing check registers an alert and leaves early. It then fills one row
' against a schema-only query and inserts it through a command builder. After the insert it logs
' the event, records the ID in the session, updates group tables, switches the page to edit mode
' and can create a project. Session carries the shared connection, the custom labels and the term
' and currency values between steps.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Client_Edit
    Inherits BasePage


#Region "Controls - Declarations"

#End Region

#Region " Private Declarations "

#End Region


#Region " Local Functions/Sub Routines "
    ''' <summary>
    ''' Nothing is written until every check has passed. After the insert, the page's buttons and
    ''' project fields are reset, and a success message is queued only if no exception reached the
    ''' outer Catch.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim l_DA As OleDbDataAdapter
        Dim l_DT As DataTable
        Dim l_CMD As OleDbCommandBuilder
        Dim l_strRowNo As String = String.Empty
        Dim l_dat_strClientSinceDate As Object
        Dim l_strSQLStatement As String = String.Empty
        Dim l_Currency As String = String.Empty
        Dim l_strNewGroupId As String = String.Empty
        Dim l_TermID As String
        Dim l_CurrencyID As String
        Try
            'first check for the required fields entered by the User before proceeding with the Save process.
            l_dat_strClientSinceDate = String.Empty
            ' The checks run in this order, and each one exits before any database write, so a
            ' rejected save leaves the Client table untouched.
            If ff_RequiredFieldsExists() = False Then
                Exit Sub
            End If

            ' The project values are validated only when auto-add is ticked. ChkNewProjValues also
            ' copies the form values into page-level fields when it passes.
            If chkAutoAdd.Checked = True Then
                If ChkNewProjValues() = False Then
                    Exit Sub
                End If
            End If
            '// This function checks for Duplicate ClientID and shows an alert.
            If ff_IsDuplicateClientID(txtCliID.Text) Then
                Exit Sub
            End If

            If Me.objCustomUIClient.ValidateOtherFieldsForTypes(Me.Page) = False Then
                Exit Sub
            End If

            ' A blank manager is allowed. Only a non-blank name that gf_IsEmployeeExists rejects
            ' stops the save.
            If (txtcClientManager.Text.Trim() <> String.Empty AndAlso gf_IsEmployeeExists(txtcClientManager.Text.Trim()) = False) Then
                Dim l_strscript As String
                l_strscript = "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','The manager you have entered does not exist in the database.' ); </script>"
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", l_strscript)
                Exit Sub
            End If

            ' A blank date falls back to today. Session keeps a Date in that case but the raw text
            ' otherwise. Text that CDate cannot parse throws here and is handled by the outer
            ' Catch.
            If txtClientSince.Text.Length < 1 Then
                Session("ClientSinceDate") = Today.Date
                l_dat_strClientSinceDate = gf_ConvertDateToString(System.DateTime.Today.Day, System.DateTime.Today.Month, System.DateTime.Today.Year)
            Else
                Session("ClientSinceDate") = txtClientSince.Text
                l_dat_strClientSinceDate = gf_ConvertDateToString(CDate(txtClientSince.Text).Day, CDate(txtClientSince.Text).Month, CDate(txtClientSince.Text).Year)
            End If

            ' The condition 1 = 2 matches no rows, so Fill loads only the Client column schema.
            ' That schema is needed for NewRow and for the builder to generate the INSERT.
            l_strSQLStatement = "SELECT Client.* FROM Client WHERE 1 = 2 ;"
            l_DA = New OleDbDataAdapter(l_strSQLStatement, CType(Session("cnGlobal"), OleDbConnection))
            l_DT = New DataTable
            ' The builder attaches to the adapter and supplies the insert command that Update
            ' uses. Without it, Update would have no command for the added row.
            l_CMD = New OleDbCommandBuilder(l_DA)
            l_DA.Fill(l_DT)
            Dim l_objRow As DataRow = l_DT.NewRow
            Session("cClientID") = Me.txtCliID.Text.Trim
            l_objRow("ClientID") = Me.txtCliID.Text.Trim
            l_objRow("ClientCompany") = gf_ValidateConstraints(Me.txtCliCo.Text.Trim, "String")
            l_objRow("ClientStreet") = gf_ValidateConstraints(Me.txtCliSt.Text.Trim, "String")
            l_objRow("ClientStreet2") = gf_ValidateConstraints(Me.txtStreet2.Text.Trim, "String")
            l_objRow("ClientCity") = gf_ValidateConstraints(Me.txtCliCity.Text.Trim, "String")
            l_objRow("ClientState") = gf_ValidateConstraints(Me.txtCliState.Text.Trim, "String")
            l_objRow("ClientCountry") = gf_ValidateConstraints(Me.txtCliCountry.Text.Trim, "String")
            l_objRow("ClientEmail") = gf_ValidateConstraints(Me.txtCliEmail.Text.Trim, "String")
            l_objRow("ClientURL") = gf_ValidateConstraints(Me.txtCliWeb.Text.Trim, "String")
            l_objRow("ClientOther1") = gf_ValidateConstraints(Me.txtOther1.Text.Trim, "String")
            l_objRow("ClientOther2") = gf_ValidateConstraints(Me.txtOther2.Text.Trim, "String")
            ' gf_CleanPhoneNumber is applied to the zip and federal ID as well as to the phone and
            ' fax numbers.
            l_objRow("ClientZip") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtCliZip.Text), "String")
            l_objRow("ClientPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtCliPhone.Text), "String")
            l_objRow("MobileNumber") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtMobile.Text), "String")
            l_objRow("ClientFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtCliFax.Text), "String")
            l_objRow("ClientFedID") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtCliFedId.Text), "String")

            l_objRow("ClientMemo") = gf_ValidateConstraints(Me.txtCliMemo.Text.Trim, "String")
            l_objRow("Status") = gf_ValidateConstraints(Me.cmbClientStatus.SelectedValue, "String")
            l_objRow("ClientMainSalt") = gf_ValidateConstraints(Me.ddClientSalute.SelectedValue, "String")
            l_objRow("ClientFName") = gf_ValidateConstraints(Me.txtFName.Text, "String")
            l_objRow("ClientMI") = gf_ValidateConstraints(Me.txtMI.Text, "String")
            l_objRow("ClientLName") = gf_ValidateConstraints(Me.txtLastName.Text, "String")
            l_objRow("ClientMainExt") = gf_ValidateConstraints(Me.txtExt.Text, "String")
            l_objRow("ClientMainPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtPhone.Text), "String")
            l_objRow("ClientMainFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(Me.txtFax.Text), "String")

            l_objRow("MainExpenseTax") = gf_ValidateConstraints(Me.MainExpenseTax.Text, "String")
            l_objRow("MainServiceTax") = gf_ValidateConstraints(Me.MainServiceTax.Text, "String")
            ' CShort of a Boolean stores -1 for a ticked box and 0 for an unticked one. The other
            ' flag columns below use the same conversion.
            l_objRow("NoTax") = CShort(Me.chkTaxExempted.Checked)
            ''# Flags for not to add servicetax & exp service tax in case of intranational clients.
            l_objRow("MSTNoItemTax") = CShort(Me.ChckMstToExcludeSrvctax.Checked)
            l_objRow("METNoItemTax") = CShort(Me.ChckMetToExcludeExpnstax.Checked)

            l_objRow("ClientOther3") = gf_ValidateConstraints(Me.txtOther3.Text, "String")
            l_objRow("ClientOther4") = gf_ValidateConstraints(Me.txtOther4.Text, "String")
            l_objRow("ClientOther5") = gf_ValidateConstraints(Me.txtOther5.Text, "String")
            l_objRow("Joint_Invoice") = CShort(Me.chkJointInvoice.Checked)
            l_objRow("EmployeeID") = gf_ValidateConstraints(Me.txtcClientManager.Text, "String")
            l_objRow("Email_Invoice") = CShort(Me.chkEmailInvoice.Checked)
            ' Only text longer than 255 characters is cut, and it is cut to its first 254. A
            ' 255-character message is kept whole, while a 300-character one is stored as 254.
            If txtMsgOnInvoice.Text.Length > 255 Then txtMsgOnInvoice.Text = txtMsgOnInvoice.Text.Substring(0, 254)
            l_objRow("MessageOnInvoice") = gf_ValidateConstraints(gf_CleanString(Me.txtMsgOnInvoice.Text), "String")

            l_objRow("ClientSince") = l_dat_strClientSinceDate
            ' LastUpdated holds the current time converted to UTC, whereas ClientSince holds the
            ' formatted local date.
            l_objRow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)




            'Payment Term selected
            Session("Clie_TermID") = Me.ddClientTerm.SelectedValue.ToString

            'Currency Dropdown Selected
            Session("Clie_CurrencyCountry") = Me.ddClientCurrency.SelectedValue.ToString

            ' With no term picked, the term name in Session (the new client's default) is looked up
            ' and its TermID used.
            If Session("Clie_TermID") = "" AndAlso Session("Clie_TermName") <> "" Then
                ' Single quotes in the term name are doubled before it is placed in the SQL
                ' literal, so a name such as O'Neil is matched as written.
                l_strSQLStatement = "SELECT TermID FROM TermsTable WHERE Name = '" & Replace(CStr(Session("Clie_TermName")), "'", "''") & "'"
                l_TermID = gf_ExecuteQueryScalar(l_strSQLStatement, Session("cnGlobal"))
                Session("Clie_TermID") = l_TermID.ToString
            End If
            ' An empty currency selection stores DBNull in Session, which makes the CurrencyID
            ' check further down skip the column.
            If Session("Clie_CurrencyCountry") <> "" Then
                l_strSQLStatement = "SELECT CurrencyID FROM CurrencyMultiplier WHERE Country = '" & Replace(CStr(Session("Clie_CurrencyCountry")), "'", "''") & "'"
                l_CurrencyID = gf_ExecuteQueryScalar(l_strSQLStatement, Session("cnGlobal"))
                Session("Clie_CurrencyID") = l_CurrencyID.ToString
            Else
                Session("Clie_CurrencyID") = DBNull.Value
            End If

            ' Both checks are needed because the session value may be Nothing, an empty string or
            ' a TermID. When it is empty, the column is left unset.
            If (Not Session("Clie_TermID") Is Nothing) Then
                If Session("Clie_TermID") <> "" AndAlso IsDBNull(Session("Clie_TermID")) = False Then
                    ' The looked-up ID is wrapped in braces, so a value abc is written as {abc}.
                    l_objRow("TermID") = "{" & Session("Clie_TermID").ToString & "}"

                End If
            End If

            If (Not Session("Clie_CurrencyID") Is Nothing) Then
                If IsDBNull(Session("Clie_CurrencyID")) = False Then
                    l_objRow("CurrencyID") = "{" & Session("Clie_CurrencyID").ToString & "}"
                End If
            End If

            ' SelectedItem is read directly. With no item selected the call throws, and the outer
            ' handler receives the exception.
            l_objRow("FSID") = Me.cmbsFS.SelectedItem.Value
            l_objRow("FSExpID") = Me.cmbFSExp.SelectedItem.Value

            ' A blank default group becomes ALL. That value is also written back to the text box
            ' so the form shows what was stored.
            If Me.txtClientDefaultGroup.Text.Trim <> "" Then
                l_objRow("DefaultGroupID") = gf_ValidateConstraints(Me.txtClientDefaultGroup.Text.Trim, "String")
            Else
                Me.txtClientDefaultGroup.Text = "ALL"
                l_objRow("DefaultGroupID") = gf_ValidateConstraints(Me.txtClientDefaultGroup.Text.Trim, "String")
            End If

            l_DT.Rows.Add(l_objRow)
            ' Update sends the single added row as an INSERT through the builder's command. The
            ' adapter, table and builder are disposed once it has run.
            l_DA.Update(l_DT)
            l_DA.Dispose()
            l_DA = Nothing
            l_DT.Dispose()
            l_DT = Nothing
            l_CMD.Dispose()
            l_CMD = Nothing


            ' Failures in logging or in the session ID list are swallowed here. This happens after
            ' the insert has already succeeded, so such a failure does not stop the rest of the
            ' save.
            Try
                Call WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "New", txtCliID.Text)
                If Session("hashtblCliIDS") IsNot Nothing Then
                    Dim hashTblCliIds = CType(Session("hashtblCliIDS"), Hashtable)
                    ' Keys are numbered by the current count. With two entries already present,
                    ' the new ID is stored under CliID2.
                    hashTblCliIds.Add("CliID" & hashTblCliIds.Count, txtCliID.Text.Trim)
                    Session("hashtblCliIDS") = hashTblCliIds
                End If
            Catch ex As Exception

            End Try

            ' The group tables are keyed by the client ID that was saved into Session at the start
            ' of the row build.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Session("cClientID").ToString, "Client", Session("gs_DataProvider"), "")
            ' After a save the record is treated as existing. Save is disabled, and Update is
            ' enabled only if the session permission allows it.
            Me.lnkUpdate.Enabled = Session("AllowUpdate_Client")
            Me.lnkSave.Enabled = False

            Me.btnGeneral.Enabled = True
            Me.btnOther.Enabled = True

            ' Session now marks the page as editing the just-inserted client.
            Session("ClientMode") = "Edit"

            '//// Add New Project Code. for auto assign...
            If Session("AllowAddNew_ProjthroClient") = True Then

                If chkAutoAdd.Checked = True Then
                    ' The project is created only when the session permission is on and auto-add
                    ' is ticked. The hidden form field Hidden2 is then passed on for the
                    ' inactive-project update.
                    fp_AutoAddNewProject()

                    fp_UpdateInactiveClientProjects(Request.Form("Hidden2"))


                    chkAutoAdd.Checked = False
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                    txtcProjectID.Text = ""
                End If

            Else
                ' Without the permission, the auto-add request is discarded and the project inputs
                ' are cleared, so nothing is created.
                chkAutoAdd.Checked = False
                txtProjCode.Text = ""
                txtProjPhase.Text = ""
                txtcProjectID.Text = ""

            End If

            ' This script is registered only after every earlier step completed without an
            ' exception reaching the outer Catch.
            Dim l_strScriptL As String = "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Confirmation Message", l_strScriptL)

        Catch ex As Exception
            ' Any exception, including a failed insert or a date parse error, goes to
            ' gp_ExceptionHandler, and no success message is shown.
            gp_ExceptionHandler(ex, False, "")
        Finally

            l_strRowNo = Nothing
            l_strSQLStatement = Nothing
            l_Currency = Nothing
            l_dat_strClientSinceDate = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one existing client has this ID. In that case it also clears the
    ''' ID box and queues a startup alert naming the duplicate.
    ''' </summary>
    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean


        ' The ID is trimmed and has its quotes doubled before the query. The count is requested as
        ' a Double and compared with zero.
        If gf_ExecuteQueryScalar("SELECT COUNT(ClientID) FROM Client WHERE ClientID='" & Replace(Trim(NewClientID), "'", "''") & "'", Session("cnGlobal"), "Double") > 0 Then
            Dim l_strScript As String
            txtCliID.Text = ""
            l_strScript = "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','You have entered a duplicate " & Session("Client_CustomLabel") & " ID." & Session("Client_CustomLabel") & " ID must be a unique value.'); </script>"
            Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", l_strScript)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Validates the auto-add project inputs. When displayMsg is False, the checks still run but no
    ''' alert is queued.
    ''' </summary>
    Private Function ChkNewProjValues(Optional ByVal displayMsg As Boolean = True) As Boolean

        Try
            ' And binds tighter than Or, so the condition fails when the code is blank, or when
            ' both the project ID and the manager are blank. For example, code P1 with no project
            ' ID but manager JS passes.
            If chkAutoAdd.Checked = True And (txtProjCode.Text.Trim = "" Or txtcProjectID.Text = "" And txtcClientManager.Text = "") Then
                Dim l_strMsg As String

                If txtProjCode.Text.Trim = "" Then

                    ' The \n sequences are emitted as literal backslash-n inside the JavaScript
                    ' string, where they become line breaks in the alert.
                    l_strMsg = "You have chosen to create a new " & Session("gs_Project_CusLabels_0") & " for this " & Session("Client_CustomLabel") & " automatically. This \n"
                    l_strMsg = l_strMsg & "operation cannot be completed if the " & Session("gs_Project_CusLabels_0") & " Code / " & Session("gs_Project_CusLabels_0") & " ID are left blank. \n"

                    If displayMsg = True Then
                        txtProjCode.Focus()
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','" & l_strMsg & "'); </script>")
                    End If
                Else
                    l_strMsg = "You have chosen to create a new " & Session("gs_Project_CusLabels_0") & " for this " & Session("Client_CustomLabel") & " automatically. This "
                    l_strMsg = l_strMsg & "operation cannot be completed without specifying the " & Session("Client_CustomLabel") & " Manager. "
                    l_strMsg = l_strMsg & "Please select the " & Session("Client_CustomLabel") & " Manager, who will be assigned as the Manager "
                    l_strMsg = l_strMsg & "of this  " & Session("gs_Project_CusLabels_0") & ". Alternatively you can select the Copy From " & Session("gs_Project_CusLabels_0") & " where "
                    l_strMsg = l_strMsg & "from the details will be copied for this " & Session("gs_Project_CusLabels_0")

                    If displayMsg = True Then
                        txtcProjectID.Focus()
                        txtcClientManager.Focus()
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','" & l_strMsg & "'); </script>")
                    End If
                End If
                Return False
            ElseIf txtProjCode.Text.Trim.Length + txtProjPhase.Text.Trim.Length > 64 Then
                If displayMsg = True Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','The length of " & Session("gs_Project_CusLabels_0") & " code and phase cannot be more that 64 characters.'); </script>")
                End If
                Return False
            Else
                ' Values are copied only when auto-add is ticked. If it is not ticked, or an
                ' exception is swallowed by the empty Catch, the function ends without a Return
                ' and yields False, the Boolean default.
                If chkAutoAdd.Checked Then
                    f_strcmbProj = txtcProjectID.Text
                    f_strProjectManger = txtcClientManager.Text
                    f_strProjCode = txtProjCode.Text.Trim
                    f_strProjPhase = txtProjPhase.Text.Trim

                    'Client values.
                    f_strCliID = txtCliID.Text.Trim
                    f_strCliCo = txtCliCo.Text.Trim

                    f_strCliSt = txtCliSt.Text.Trim
                    f_strCliCity = txtCliCity.Text.Trim
                    f_strCliState = txtCliState.Text.Trim
                    f_strCliZip = txtCliZip.Text.Trim
                    f_strCliCountry = txtCliCountry.Text.Trim
                    ' The client manager is stored both as the project manager and as the client
                    ' manager value.
                    f_strCliMgr = txtcClientManager.Text
                    Return True
                End If
            End If
        Catch ex As Exception
        Finally

        End Try


    End Function
#End Region


End Class
