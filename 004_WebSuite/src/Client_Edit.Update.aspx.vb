Imports BigThings
Imports BQA.DateFilters
Imports System.Data.OleDb
Partial Public Class Client_Edit
    Inherits BasePage

#Region " SUB:: Update "
    ''' <summary>
    ''' Copies the client's currency and term, as held in session, onto every project of the client
    ''' named by the session's cClientID. It does this in two separate UPDATE statements, and each
    ''' one also stamps LastUpdated with the current UTC time. fp_Update calls it after saving the
    ''' client, so the session values are the ones just written. Nothing runs when cClientID is
    ''' empty or the client has no projects.
    ''' </summary>
    Private Sub fp_UpdateClientProjectData()

        Dim strSQLString As String = ""
        Dim ClientID As String
        ' Appending "" turns a missing or DBNull session value into an empty string, so the check
        ' below treats it as no client.
        ClientID = Session("cClientID") & ""

        Try
            ' The projects are counted first, so no UPDATE is sent for a client without projects.
            If ClientID <> "" Then
                'If Projects exist, update always
                If mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ClientID='" & ClientID.Replace("'", "''") & "'", Session("cnGlobal"), "Integer") > 0 Then

                    strSQLString = "UPDATE Project SET "
                    'Update projects associated with this client for active and other fields

                    'Currency, TermID
                    If Session("Clie_CurrencyID") & "" = "" Then
                        ' A missing, DBNull or empty session currency becomes "" through the & ""
                        ' test and takes this branch with an empty value.
                        strSQLString = strSQLString & mdlGProc.gf_AppendSQLUpdateString("CurrencyID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
                    Else
                        strSQLString = strSQLString & mdlGProc.gf_AppendSQLUpdateString("CurrencyID", Session("Clie_CurrencyID").ToString, "guid", Session("gs_DataProvider")) & ", "
                    End If

                    ' JET wraps date literals in # and other providers in single quotes. The local
                    ' time is converted to UTC before MakeUSDATE formats it.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLString = strSQLString & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        strSQLString = strSQLString & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If

                    ' The session ID is quoted with its apostrophes doubled, as in the count
                    ' query, so an ID containing an apostrophe stays inside the literal.
                    strSQLString += " WHERE  ClientID = '" & Replace(Session("cClientID") & "", "'", "''") & "" & "';"
                    mdlGDataAccess.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)

                    ' The term goes in its own statement after the currency update has run, and it
                    ' stamps LastUpdated a second time.
                    strSQLString = "UPDATE Project SET "
                    If Session("Clie_TermID") & "" = "" Then
                        strSQLString = strSQLString & mdlGProc.gf_AppendSQLUpdateString("TermID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
                    Else
                        strSQLString = strSQLString & mdlGProc.gf_AppendSQLUpdateString("TermID", Session("Clie_TermID").ToString, "guid", Session("gs_DataProvider")) & ", "
                    End If

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLString = strSQLString & " LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        strSQLString = strSQLString & " LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If

                    strSQLString += " WHERE  ClientID = '" & Replace(Session("cClientID") & "", "'", "''") & "" & "';"
                    mdlGDataAccess.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown, so they reach the handler in fp_Update that calls this method.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Marks all of the client's projects Inactive, but only when the status list reads "InActive",
    ''' the hidden-field value passed in is exactly "true", and the client has at least one project.
    ''' Any other hidden value, such as "false" or "", leaves the projects unchanged.
    ''' </summary>
    Private Sub fp_UpdateInactiveClientProjects(ByVal hdnField As String)

        Dim strSQL As String = String.Empty
        Dim ProjectCount As Integer

        If cmbClientStatus.SelectedValue = "InActive" Then

            ' The projects are counted first, so the UPDATE runs only when there is something to
            ' change.
            strSQL = "SELECT Count(ProjectID) FROM Project WHERE  ( ClientID = '" & Replace(Session("cClientID") & "", "'", "''") & "');"
            ProjectCount = mdlGDataAccess.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "Double")
            If ProjectCount > 0 AndAlso hdnField = "true" Then
                strSQL = "UPDATE Project SET ProjectStatus ='Inactive' WHERE ( ClientID = '" & Replace(Session("cClientID") & "", "'", "''") & "');"
                mdlGDataAccess.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)
            End If


        End If



    End Sub

    ''' <summary>
    ''' Saves the form to the client row for the session's cClientID in one UPDATE. It then logs the
    ''' change, can add a new project, and pushes status, currency and term to the client's
    ''' projects. A failed check shows a modal alert and returns before anything is written.
    ''' </summary>
    Private Sub fp_Update()

        Dim strSQL As String = String.Empty
        Dim strDate As String = String.Empty

        Try
            ' The other-field type checks run first. A False result returns here without any alert
            ' from this method.
            If objCustomUIClient.ValidateOtherFieldsForTypes(Page) = False Then
                Exit Sub
            End If


            ' A blank manager is allowed. A non-blank one must match an existing employee after
            ' trimming.
            If Not txtcClientManager.Text = String.Empty Then
                If Not mdlGProc.gf_IsEmployeeExists(txtcClientManager.Text.Trim) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','The manager you have entered does not exist in the database.' ); </script>")
                    Exit Sub
                End If
            End If

            ' An empty since-date defaults to today. In each branch strDate is built from day,
            ' month and year, and it is parsed back with CDate when the SQL literal is formed.
            If txtClientSince.Text.Length < 1 Then
                Session("ClientSinceDate") = DateAndTime.Today.Date
                strDate = mdlGProc.gf_ConvertDateToString(System.DateTime.Today.Day, System.DateTime.Today.Month, System.DateTime.Today.Year)
            ElseIf Not IsDate(txtClientSince.Text) Then
                ' A since-date that IsDate rejects shows an alert and returns before the Client
                ' row is touched.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','The " & Session("Client_CustomLabel") & " Since date is not a valid date.'); </script>")
                Exit Sub
            Else
                Session("ClientSinceDate") = txtClientSince.Text
                strDate = mdlGProc.gf_ConvertDateToString(CDate(txtClientSince.Text).Day, CDate(txtClientSince.Text).Month, CDate(txtClientSince.Text).Year)
            End If
        Catch ex As Exception
        End Try

        Try


            strSQL = "UPDATE Client SET "

            ' Date columns use # delimiters under JET and quotes otherwise, the same as in
            ' fp_UpdateClientProjectData.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQL += "ClientSince = #" & mdlGProc.MakeUSDATE(CDate(strDate), False) & "#, "
                strSQL += "LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                strSQL += "ClientSince = '" & mdlGProc.MakeUSDATE(CDate(strDate), False) & "',"
                strSQL += "LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
            End If

            ' Apostrophes in the free-text boxes are removed, not escaped, before gf_CleanString
            ' runs, so a name with an apostrophe is saved without it. These string columns are
            ' always formatted with "JET" passed as the provider.
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientCompany", mdlGProc.gf_CleanString(txtCliCo.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientStreet", mdlGProc.gf_CleanString(txtCliSt.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientStreet2", mdlGProc.gf_CleanString(txtStreet2.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientCity", mdlGProc.gf_CleanString(txtCliCity.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientState", mdlGProc.gf_CleanString(txtCliState.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientCountry", mdlGProc.gf_CleanString(txtCliCountry.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientEmail", mdlGProc.gf_CleanString(txtCliEmail.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientURL", mdlGProc.gf_CleanString(txtCliWeb.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientOther1", mdlGProc.gf_CleanString(txtOther1.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientOther2", mdlGProc.gf_CleanString(txtOther2.Text.Replace("'", "")), "String", "JET") & ","
            ' Zip, phone, fax and FedID go through gf_CleanPhoneNumber. The load step formats
            ' these same columns with gf_FormatPhoneNumber2.
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientZip", mdlWebUI.gf_CleanPhoneNumber(txtCliZip.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientPhone", mdlWebUI.gf_CleanPhoneNumber(txtCliPhone.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientFax", mdlWebUI.gf_CleanPhoneNumber(txtCliFax.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientFedID", mdlWebUI.gf_CleanPhoneNumber(txtCliFedId.Text.Replace("'", "")), "String", "JET") & ","
            ' The memo is the only free-text box saved without removing apostrophes or calling
            ' gf_CleanString.
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientMemo", txtCliMemo.Text, "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("Status", mdlGProc.gf_CleanString(cmbClientStatus.SelectedValue), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("EmployeeID", mdlGProc.gf_CleanString(txtcClientManager.Text), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientMainSalt", mdlGProc.gf_CleanString(ddClientSalute.SelectedValue), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientFName", mdlGProc.gf_CleanString(txtFName.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientMI", mdlGProc.gf_CleanString(txtMI.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientLName", mdlGProc.gf_CleanString(txtLastName.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientMainExt", mdlGProc.gf_CleanString(txtExt.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientMainPhone", mdlWebUI.gf_CleanPhoneNumber(txtPhone.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("MobileNumber", mdlWebUI.gf_CleanPhoneNumber(txtMobile.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientMainFax", mdlWebUI.gf_CleanPhoneNumber(txtFax.Text.Replace("'", "")), "String", "JET") & ","


            'Terms

            Dim termguid As Guid
            Dim currguid As Guid
            Dim term As String
            Dim curr As String
            Dim Sql As String
            Dim sqlCurr As String

            ' The session term and currency are overwritten from the lists before the SET clause
            ' is built. fp_UpdateClientProjectData later reads these same session values.
            Session("Clie_TermID") = ddClientTerm.SelectedValue.ToString
            Session("Clie_CurrencyCountry") = ddClientCurrency.SelectedValue.ToString

            ' The term name the session holds (the new client's default) stands only when no term is picked.
            If Session("Clie_TermID") = "" AndAlso Not Session("Clie_TermName") = "" Then

                ' When no term is selected, the session term name is looked up by Name in
                ' TermsTable. The reset sets that name from the default term. TryParseExact with
                ' "D" accepts only the hyphenated form without braces, so any other result leaves
                ' the term empty.
                Sql = "SELECT TermID FROM TermsTable WHERE Name = '" & Replace(Session("Clie_TermName") & "", "'", "''") & "'"
                term = mdlGDataAccess.gf_ExecuteQueryScalar(Sql, Session("cnGlobal"))

                If Guid.TryParseExact(term, "D", termguid) Then
                    Session("Clie_TermID") = termguid.ToString
                End If

            End If
            ' The currency list is keyed by Country, so the CurrencyID is found through the
            ' country name. If the list is blank or the result does not parse, Clie_CurrencyID
            ' keeps what the load or reset left. A loaded client keeps its own currency, and after
            ' a reset the DBNull value makes the block below skip the column.
            If Not Session("Clie_CurrencyCountry") = "" Then

                sqlCurr = "SELECT CurrencyID FROM CurrencyMultiplier WHERE Country = '" & Replace(Session("Clie_CurrencyCountry") & "", "'", "''") & "'"
                curr = mdlGDataAccess.gf_ExecuteQueryScalar(sqlCurr, Session("cnGlobal"))

                If Guid.TryParseExact(curr, "D", currguid) Then
                    Session("Clie_CurrencyID") = currguid.ToString
                End If

            End If

            ' An empty term goes through gf_AppendSQLUpdateString with an empty value. Otherwise
            ' the GUID literal is written as '{...}' for SQL and as {...} for other providers.
            If Not Session("Clie_TermID") Is Nothing Then
                If Not IsDBNull(Session("Clie_TermID")) Then
                    If Session("Clie_TermID").ToString = "" Then
                        strSQL = strSQL & mdlGProc.gf_AppendSQLUpdateString("TermID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
                    ElseIf UCase(Session("gs_DataProvider")) = "SQL" Then
                        strSQL = strSQL & "TermID = '{" & Session("Clie_TermID").ToString & "}', "
                    Else
                        strSQL = strSQL & "TermID = {" & Session("Clie_TermID").ToString & "}, "
                    End If
                End If
            End If


            ' Currency is written only when the session holds a value. Nothing or DBNull leaves
            ' CurrencyID out of the SET list.
            If Not Session("Clie_CurrencyID") Is Nothing Then
                If Not IsDBNull(Session("Clie_CurrencyID")) Then

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        strSQL = strSQL & "CurrencyID = '{" & Session("Clie_CurrencyID").ToString & "}', "
                    Else
                        strSQL = strSQL & "CurrencyID = {" & Session("Clie_CurrencyID").ToString & "}, "
                    End If
                End If
            End If


            strSQL += mdlGProc.gf_AppendSQLUpdateString("FSID", cmbsFS.SelectedItem.Value, "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("FSExpID", cmbFSExp.SelectedItem.Value, "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientOther3", mdlGProc.gf_CleanString(txtOther3.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientOther4", mdlGProc.gf_CleanString(txtOther4.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("ClientOther5", mdlGProc.gf_CleanString(txtOther5.Text.Replace("'", "")), "String", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("MainServiceTax", MainServiceTax.Text, "Number", "JET") & ","
            strSQL += mdlGProc.gf_AppendSQLUpdateString("MainExpenseTax", MainExpenseTax.Text, "Number", "JET") & ","
            ' CShort of a Boolean gives -1 for True and 0 for False, so each checked flag is
            ' stored as -1.
            strSQL += "NoTax = " & CShort(chkTaxExempted.Checked) & ", "
            strSQL += "MSTNoItemTax = " & CShort(ChckMstToExcludeSrvctax.Checked) & ", "
            strSQL += "METNoItemTax = " & CShort(ChckMetToExcludeExpnstax.Checked) & ", "
            strSQL += "Joint_Invoice = " & CShort(chkJointInvoice.Checked) & ", "
            strSQL += "Email_Invoice = " & CShort(chkEmailInvoice.Checked) & ", "
            strSQL += mdlGProc.gf_AppendSQLUpdateString("DefaultGroupID", txtClientDefaultGroup.Text, "String", "JET") & ","

            ' A message longer than 255 characters is cut to its first 254. The box itself is
            ' changed, so the page shows the shortened text.
            If txtMsgOnInvoice.Text.Length > 255 Then
                txtMsgOnInvoice.Text = txtMsgOnInvoice.Text.Substring(0, 254)
            End If

            ' Every SET fragment above ends with a comma. This one has none and must stay last,
            ' just before WHERE.
            strSQL += mdlGProc.gf_AppendSQLUpdateString("MessageOnInvoice", mdlGProc.gf_CleanString(txtMsgOnInvoice.Text.Replace("'", "")), "String", "JET") & ""
            strSQL += " WHERE ClientID = '" & Replace(Session("cClientID") & "", "'", "''") & "';"
            mdlGDataAccess.gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQL)

            ' A logging failure is ignored, so the steps below still run once the client row has
            ' been saved.
            Try   'Logging Update into the logfile
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Modify", Session("cClientID"))
            Catch ex As Exception
            End Try

            ' With auto-add ticked but no project code, the alert is shown, and project status,
            ' currency and term are still pushed. The method then returns without the success
            ' message.
            If chkAutoAdd.Checked = True And txtProjCode.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','You have chosen to create a new Project for this client automatically. This operation can not be completed if the Project Code is blank.'); </script>")
                fp_UpdateInactiveClientProjects(Hidden1.Value)
                fp_UpdateClientProjectData()
                Exit Sub
            ElseIf chkAutoAdd.Checked = True Then
                ' A project is added only when ChkNewProjValues(True) passes. The auto-add inputs
                ' are then cleared and unticked.
                If ChkNewProjValues(True) = True Then
                    fp_AutoAddNewProject()  'Procedure for adding new project
                    chkAutoAdd.Checked = False
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                End If
            End If

            fp_UpdateInactiveClientProjects(Hidden1.Value)
            fp_UpdateClientProjectData()
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
        Catch ex As Exception
            ' Errors go to gp_ExceptionHandler, including those rethrown by
            ' fp_UpdateClientProjectData, and the method returns. By then the Client UPDATE may
            ' already have run.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
            Exit Sub
        Finally
            strSQL = Nothing
            strDate = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the company's default service and expense tax rates into session. The form reset
    ''' copies them into the tax boxes, so this must run before those session values are read.
    ''' </summary>
    Private Sub fpgetMET_MST()

        Session("ClieMainServiceTax") = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT MainServiceTax FROM company;", Session("cnGlobal"), "Double")
        Session("ClieMainExpenseTax") = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT MainExpenseTax FROM company;", Session("cnGlobal"), "Double")

    End Sub

    ''' <summary>
    ''' Only the client ID is required. A blank or all-space ID registers a startup alert and
    ''' returns False. Otherwise the result is True.
    ''' </summary>
    Private Function ff_RequiredFieldsExists() As Boolean

        Dim gbresult As Boolean = True

        If Trim(txtCliID.Text) = "" Then

            Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','" & Session("Client_CustomLabel") & " ID is a required field and cannot be left blank.'); </script>")
            Return False
        End If

        Return gbresult

    End Function

#End Region

End Class
