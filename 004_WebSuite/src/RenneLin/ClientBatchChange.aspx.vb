Imports WebSuite
#Region " Imports "

Imports System.Data
Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Web.UI.WebControls

Imports Microsoft.VisualBasic

Imports WebSuite.TimeLockRegLic
Imports Webcontrol = System.Web.UI.WebControls

#End Region

Namespace Global.RenneLin
Partial Public Class ClientBatchChange
    Inherits System.Web.UI.Page

#Region " Declarations "

    ''' <summary>
    ''' Holds the state of the grid row checkbox being read in fp_ApplyBatchChange. It is a page
    ''' field but is overwritten for each row, so it carries nothing between requests.
    ''' </summary>
    Dim ls_Checked As Boolean

#End Region ' End of Declarations -----------------------------------------------------------

#Region "Page Events"

    ''' <summary>
    ''' Checks the session first, then, only on the first request, builds the form in order. Labels
    ''' and security come first, then the grid is bound, then grid rows are ticked from the query
    ''' string. The date pattern is refreshed on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A request whose stored session ID differs from the current one gets the timeout message.
        ' Response.End stops the page there, so nothing below runs.
        If Session("ID") <> Me.Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' Postbacks skip this block, so the grid, combos and ticked rows come back from view state
        ' rather than being rebuilt. Rebuilding them would drop the user's checkbox changes.
        If Not Page.IsPostBack Then
            fp_ApplyCustomLabels()
            gp_AddGlobalClientVar(Me.Page)
            ' The number of decimal places is passed to the browser through a hidden field for
            ' client-side formatting.
            txtDecPlaces.Value = Session("No_Decimals")
            fp_SecurityCheckClient()
            fp_FillClientsForDD()
            fp_FillCombos()
            ' Called directly with no sender so the page always opens in individual-client mode,
            ' with the group box disabled.
            optClients_CheckedChanged(Nothing, Nothing)
            fp_SetMaxLength()
            ' Must follow fp_FillClientsForDD, because it ticks rows by matching IDs against the
            ' grid items that call binds.
            fp_GetBatchClientIDs()
        End If
        ' Lower-cases the culture's short date pattern and shortens the year for client script.
        ' For example, M/d/yyyy becomes m/d/yyyy and then m/d/yy.
        currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
    End Sub

#End Region ' End of Page Events ------------------------------------------------------------

#Region "Other Functions and Subs in the Web Form"

#Region "Security"

    ''' <summary>
    ''' The SUPERVISOR user, or any user when security is off, gets all three client rights written
    ''' into the session as 1. Other users keep their stored rights, and the matching controls are
    ''' disabled when a right is False.
    ''' </summary>
    Private Sub fp_SecurityCheckClient()
        'Check the security access
        If Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Or Session("gb_SecurityOn") = False Then
            Session("AllowToUse_Client") = 1
            Session("AllowUpdate_Client") = 1
            Session("AllowGroupUpdate_Client") = 1
        ElseIf Session("AllowToUse_Client") = True Then
            ' Without group-update rights, the user cannot switch to group mode or enter a group.
            If Session("AllowGroupUpdate_Client") = False Then
                optClientGroup.Enabled = False
                txtClientGroup.Enabled = False
            End If

            If Session("AllowUpdate_Client") = False Then
                lnkSave.Enabled = False
            End If
        Else
            ' Users with no client-use right can still view the page, but the save link is
            ' disabled.
            lnkSave.Enabled = False
        End If
    End Sub

#End Region 'Security

#Region "Attributes"

    ''' <summary>
    ''' Runs from PreRender, so these attributes are added again on every request, postbacks
    ''' included. The autocomplete boxes call the shared Proj_Engine page, and typing a '[' clears
    ''' the box.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/client_batch_change.htm',false);return false;")

        imgListMangr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=2&ReqObj=1&reqtextbxName=txtClientMgr&flts=True','divFullList','txtClientMgr');")
        txtClientMgr.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','cEmployeeTableAjax','false');")
        txtClientMgr.Attributes.Add("autocomplete", "off")
        txtClientMgr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientMgr');")

        imgListGroups.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=10&ReqObj=0&reqtextbxName=txtClientGroup&flts=True','divFullList','txtClientGroup');")
        txtClientGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','ClientGroupDataTable','false');")
        txtClientGroup.Attributes.Add("autocomplete", "off")
        txtClientGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientGroup');")

        txtClientCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClientState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClientCountry.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' AutoFormat the Phone Number and Fax
        If (Not gf_SetMaskAttributes(txtContactPhone, Session("ClientDetPhonFrmt"))) Then
            ' Reached only when gf_SetMaskAttributes returns False for the session's format. The
            ' box then falls back to the generic phone/fax keystroke filter, and the same pattern
            ' repeats for fax and zip.
            txtContactPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        If (Not gf_SetMaskAttributes(txtMainConFax, Session("ClientMainFaxFrmt"))) Then
            txtMainConFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        If (Not gf_SetMaskAttributes(txtClientZip, Session("ClientZipFrmt"))) Then
            txtClientZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Both tax boxes accept only numeric keystrokes. RatesEdited runs on blur with the box's
        ' own ID.
        txtMainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('txtMainServiceTax');")
        txtMainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtMainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('txtMainExpenseTax');")
        txtMainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtMainConExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMainConExt.Attributes.Add("onblur", "javascript:RatesEdited('txtMainConExt')")

        txtFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtLastName.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' Close runs purely in the browser and never posts back.
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")

    End Sub

#End Region 'Attributes

#Region "Filling"

    ''' <summary>
    ''' Loads every client ID and name into the checkbox grid. Under employee control, it loads only
    ''' clients that have a project the current user is linked to in EmployeeControl.
    ''' </summary>
    Private Sub fp_FillClientsForDD()
        Dim ls_SQL As String = ""
        Dim loDataAdapter As OleDbDataAdapter = Nothing
        Dim ds As New DataSet
        Dim loParams As New List(Of Object)

        Try
            'Sql Statement
            ls_SQL = "SELECT Client.ClientID, ClientLName, ClientFName, ClientCompany,0 AS SEL "
            ls_SQL &= "FROM Client "

            ' The restriction applies only when employee control is not skipped, security is on
            ' and the user is not SUPERVISOR. The same condition is repeated in the group branch
            ' of fp_ApplyBatchChange.
            If (Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_SQL &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                ls_SQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ' OleDb parameters are positional, so the order of loParams must match the order
                ' of the ? markers in the SQL.
                ls_SQL += ("EmployeeControl.EmployeeID = ?) EC2 ")
                loParams.Add(Session("gs_UserID"))
                ls_SQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                ls_SQL &= "ON Client.ClientID = EC.ClientID "
            End If

            ls_SQL &= "ORDER BY Client.ClientID;"

            loDataAdapter = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            For Each loParam As Object In loParams
                loDataAdapter.SelectCommand.Parameters.AddWithValue("?", loParam)
            Next

            ' The DataSet is new here, so the table does not exist yet and this clear has nothing
            ' to do on a first fill.
            If ds.Tables("ClientMgr") IsNot Nothing Then
                ds.Tables("ClientMgr").Rows.Clear()
            End If

            ' Fill creates the ClientMgr table even when the query returns no rows. The lookups
            ' below therefore do not meet a missing table.
            loDataAdapter.Fill(ds, "ClientMgr")

            ' Bind Clients to grid
            If ds.Tables("ClientMgr").Rows.Count > 0 Then
                gridClient.DataSource = ds.Tables("ClientMgr")
                gridClient.DataBind()
            End If


            ' The query gives every row SEL = 0, so this count is normally zero and the box shows
            ' Not Set. fp_GetBatchClientIDs then replaces that text with the count from the query
            ' string.
            If ds.Tables("ClientMgr").Select("Sel <> False").Length = 0 Then
                txtClientSelections.Text = "Not Set"
            Else
                ' The label comes from the employee custom label in the session, not the client
                ' one.
                txtClientSelections.Text = CStr(ds.Tables("ClientMgr").Select("Sel <> False").Length) & " " & _
                Session("gs_Employee_CusLabels_0") & " Selelcted"
                CountHiddenField.Value = CStr(ds.Tables("ClientMgr").Select("Sel <> False").Length)
            End If

        Catch loEx As Exception
            gp_ExceptionHandler(loEx, False, "")
        Finally
            ' Disposing the adapter does not affect the grid, which was bound in the try block
            ' before this runs.
            loDataAdapter.Dispose()
            ds.Dispose()
        End Try

    End Sub

    'Fills Payment terms and currencies combo lists
    Private Sub fp_FillCombos()
        Dim lsSql = String.Empty
        Dim loView As DataTable = Nothing
        Dim loNewRow As DataRow = Nothing
        Try
            'Fill the Payment Terms combo
            lsSql = "SELECT TermID,Name FROM TermsTable;"
            ' Each combo gets a blank first row whose key is Guid.Empty, so index 0 stands for no
            ' choice. SelectedIndex is then never -1 once the list is bound.
            With ddClientTerm
                .DataValueField = "TermID"
                .DataTextField = "Name"

                loView = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSql, 1, 10, Session("MaximumRecords"), True)

                loNewRow = loView.NewRow
                loNewRow(0) = Guid.Empty
                loView.Rows.InsertAt(loNewRow, 0)

                .DataSource = loView
                .DataBind()
            End With

            'Fill the currencies combo
            lsSql = "SELECT CurrencyID,Country FROM CurrencyMultiplier;"
            With ddClientCurrency
                .DataValueField = "CurrencyID"
                .DataTextField = "Country"

                loView = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSql, 1, 10, Session("MaximumRecords"), True)

                loNewRow = loView.NewRow
                loNewRow(0) = Guid.Empty
                loView.Rows.InsertAt(loNewRow, 0)

                .DataSource = loView
                .DataBind()
            End With


            ' Only the currency table is disposed here; loView now points at it, and the terms
            ' table was handed to the first combo.
            loView.Dispose()
            loView = Nothing
            loNewRow = Nothing

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            If loView IsNot Nothing Then loView.Dispose()
            loView = Nothing
            loNewRow = Nothing
        Finally
            lsSql = Nothing
        End Try
    End Sub

#End Region 'Filling

#Region "Apply Custom Labels"

    Private Sub fp_ApplyCustomLabels()
        ' The page title and the radio label both use the client custom label from the session.
        ' The title also reappears as the caption of every alert.
        Page.Title = (Session("Client_CustomLabel") & " Batch Change")
        optClients.Text = Session("Client_CustomLabel") & "(s):"
    End Sub

#End Region 'Apply Custom Labels

#Region "Apply Batch Change"

    ''' <summary>
    ''' Validates the selection, then loads the chosen Client rows into a DataTable. For each row it
    ''' overwrites only the fields whose checkbox is ticked and whose input is non-empty. All rows
    ''' are written back in one adapter Update.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()

        Dim ls_SQL As String = ""
        Dim loDataAdapter As OleDbDataAdapter = Nothing
        Dim loSqlBuilder As New StringBuilder
        Dim loClientTable As New DataTable
        Dim loParams As New List(Of Object)

        Dim li_RowCount As Int16 = 0
        Dim lb_Success As Boolean = True
        Dim ls_ClientSince As String = ""

        ' Quick check on the summary text. The real check on ticked rows follows when the IN list
        ' is built.
        If optClients.Checked Then
            If txtClientSelections.Text.Trim = "Not Set" Then
                Alert.Show("Please select " & _
                    Session("Client_CustomLabel") & "(s) to be changed", "", False, "", Page.Title)
                Exit Sub
            End If
        Else
            If txtClientGroup.Text.Trim = "" Then
                Alert.Show("Please select " & _
                    Session("Client_CustomLabel") & " Group to be changed", "", False, "", Page.Title)
                Exit Sub
            End If
        End If

        Try

            ' Both modes produce SELECT Client.* FROM Client WHERE ClientID IN (...). The inner
            ' list is either placeholders for ticked grid rows or a subquery on ClientGroupDetail.
            With loSqlBuilder
                .Append("SELECT Client.* FROM Client WHERE ClientID IN (")
                If optClients.Checked Then
                    ' Cell 0 holds the checkbox, as the second control in the cell, and cell 1
                    ' holds the client ID text. Each ticked row adds one ? and one parameter.
                    For li_RowCount = 0 To gridClient.Items.Count - 1
                        ls_Checked = CType(gridClient.Items(li_RowCount).Cells(0).Controls(1), CheckBox).Checked
                        If ls_Checked = True Then
                            .Append("?,")
                            loParams.Add(gridClient.Items(li_RowCount).Cells(1).Text.Trim)
                        End If
                    Next
                    ' Covers the case where the summary text says something is selected but no
                    ' grid box is actually ticked.
                    If loParams.Count = 0 Then
                        Alert.Show("Please select " & _
                            Session("Client_CustomLabel") & "(s) to be changed", "", False, "", Page.Title)
                        Exit Sub
                    End If
                    ' Drops the trailing comma and closes the list. For example, "IN (?,?,"
                    ' becomes "IN (?,?)".
                    ls_SQL = loSqlBuilder.ToString.Substring(0, (loSqlBuilder.ToString.Length - 1)) & ")"
                Else
                    ' In group mode the IN list becomes a subquery, so the employee-control
                    ' parameter, when present, is added before the group ID to keep positional
                    ' order.
                    .Append("SELECT ClientGroupDetail.ClientID")

                    .Append(" FROM ClientGroupDetail")
                    If (Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").Trim.ToUpper <> "SUPERVISOR" Then
                        .Append(" INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN ")
                        .Append("(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND ")
                        .Append("EmployeeControl.EmployeeID = ?) EC2 ")
                        loParams.Add(Session("gs_UserID"))
                        .Append("ON Project.ProjectID = EC2.ControlID) EC ")
                        .Append("ON ClientGroupDetail.ClientID = EC.ClientID ")
                    End If

                    ' The first closing bracket closes the WHERE condition and the last one closes
                    ' the outer IN opened above. The group box's text is bound as the CGID value.
                    .Append(" WHERE (ClientGroupDetail.CGID IN (?)))")
                    loParams.Add(txtClientGroup.Text.Trim)

                    ls_SQL = .ToString

                End If
            End With

            loDataAdapter = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            For Each loParam As Object In loParams
                loDataAdapter.SelectCommand.Parameters.AddWithValue("?", loParam)
            Next

            ' The builder derives the UPDATE from the SELECT, so the SELECT must return the
            ' table's primary key. Client.* supplies it.
            Dim loCommandBuilder As New OleDbCommandBuilder(loDataAdapter)

            'Fill the Table
            loCommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
            ' Repeats the text already given to the adapter, leaving the select command unchanged.
            loDataAdapter.SelectCommand.CommandText = ls_SQL
            ' Square-bracket quoting makes the generated UPDATE safe for column names that clash
            ' with reserved words.
            loCommandBuilder.QuotePrefix = "["
            loCommandBuilder.QuoteSuffix = "]"

            ' The filled rows start unchanged, so only rows that get at least one assignment are
            ' sent by Update. LastUpdated is set on every row, so all of them are.
            loDataAdapter.Fill(loClientTable)

            For li_RowCount = 0 To loClientTable.Rows.Count - 1

                '       'Status Change
                If (chkStatus.Checked And ddCliStatus.SelectedIndex <> -1) Then
                    loClientTable.Rows(li_RowCount)("Status") = ddCliStatus.SelectedValue
                End If

                '       'Manager Change
                If (chkManager.Checked And txtClientMgr.Text.Trim <> "") Then
                    ' An employee ID is applied only when gf_IsEmployeeExists accepts it.
                    ' Otherwise the manager is left alone without any warning.
                    If gf_IsEmployeeExists(txtClientMgr.Text.Trim) Then
                        loClientTable.Rows(li_RowCount)("EmployeeID") = txtClientMgr.Text.Trim
                    End If
                End If

                '       'Since Change
                If (txtDateSince.Text.Length > 0) Then
                    ' The date is worked out again for every row and stored in the session even
                    ' when chkClientSince is unchecked. An empty box falls back to today's date.
                    Session("ClientSince") = gf_ConvertDateToString(CDate(CStr(txtDateSince.Text)).Day, CDate(CStr(txtDateSince.Text)).Month, CDate(CStr(txtDateSince.Text)).Year)
                    ls_ClientSince = Session("ClientSince")
                Else
                    Session("ClientSince") = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
                    ls_ClientSince = Session("ClientSince")
                End If
                If chkClientSince.Checked And ls_ClientSince <> "" Then
                    loClientTable.Rows(li_RowCount)("ClientSince") = ls_ClientSince
                End If
                ' 'City Change
                If (chkCity.Checked And txtClientCity.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientCity") = txtClientCity.Text.Trim
                End If
                '        'Country Change
                If (chkClientCountry.Checked And txtClientCountry.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientCountry") = txtClientCountry.Text.Trim
                End If
                '        'State Change
                If (chkClientState.Checked And txtClientState.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientState") = txtClientState.Text.Trim
                End If

                'Zip Change
                If (chkClientZIP.Checked And txtClientZip.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientZip") = txtClientZip.Text.Trim
                End If

                'Salutation Change
                If (chkSalutation.Checked And ddSalutation.SelectedIndex <> -1) Then
                    ' Stores the item's display text, not its value.
                    loClientTable.Rows(li_RowCount)("ClientMainSalt") = ddSalutation.SelectedItem.Text
                End If

                '        'First Name Change
                If (chkFirstName.Checked And txtFName.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientFName") = txtFName.Text.Trim
                End If
                '        'MI Change
                If (chkMI.Checked And txtMI.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientMI") = txtMI.Text.Trim
                End If
                '        'Last name Change
                If (chkLastName.Checked And txtLastName.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientLName") = txtLastName.Text.Trim
                End If
                '        'Contact Phone Change
                If (chkPhone.Checked And txtContactPhone.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientMainPhone") = txtContactPhone.Text.Trim
                End If
                '        'Extension Change
                If (chkExt.Checked And txtMainConExt.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientMainExt") = txtMainConExt.Text.Trim
                End If
                '        'Fax Number Change
                If (chkFax.Checked And txtMainConFax.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("ClientMainFax") = txtMainConFax.Text.Trim
                End If

                '        'Payment Term change
                If (chkPaymentTerm.Checked And ddClientTerm.SelectedIndex <> -1) Then
                    ' Picking the blank first row writes Guid.Empty as a string, because
                    ' SelectedIndex is 0 there, not -1.
                    loClientTable.Rows(li_RowCount)("TermID") = ddClientTerm.SelectedValue.ToString
                End If

                '        'Currency Change
                If (chkCurrency.Checked And ddClientCurrency.SelectedIndex <> -1) Then
                    loClientTable.Rows(li_RowCount)("CurrencyID") = ddClientCurrency.SelectedValue.ToString
                End If

                ''        ''Email Invoice Change
                If (chkEmailInvoice.Checked) Then
                    ' These flags are only ever set to -1, never cleared. An unticked box leaves
                    ' the stored value as it was, so a batch change cannot switch the option off.
                    loClientTable.Rows(li_RowCount)("Email_Invoice") = -1
                End If

                ''        ''Joint Invoice Change
                If (chkJointInvoice.Checked) Then
                    loClientTable.Rows(li_RowCount)("Joint_Invoice") = -1
                End If

                ''        'Main Service Tax Change
                If (chkMST.Checked And txtMainServiceTax.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("MainServiceTax") = txtMainServiceTax.Text.Trim
                End If

                '             'Main Expense Tax Change
                If (chkMET.Checked And txtMainExpenseTax.Text.Trim <> "") Then
                    loClientTable.Rows(li_RowCount)("MainExpenseTax") = txtMainExpenseTax.Text.Trim
                End If

                '             'Exempt Taxes Change
                If (chkExemptTaxes.Checked) Then
                    loClientTable.Rows(li_RowCount)("NoTax") = -1
                End If

                ''        'Memo Change
                If (chkMemo.Checked And txtClientMemo.Text.Trim <> "") Then
                    Dim mergedMemo As String = ""
                    ' Append Bottom puts the new text after the existing memo; Overwrite replaces
                    ' it; any other choice puts the new text first. A null memo counts as empty.
                    If (MemoTextOptions.SelectedItem.Text = "Append Bottom") Then
                        mergedMemo = fp_MergeMemos(IIf(loClientTable.Rows(li_RowCount)("ClientMemo") Is DBNull.Value, "", loClientTable.Rows(li_RowCount)("ClientMemo")), txtClientMemo.Text.Trim)
                        loClientTable.Rows(li_RowCount)("ClientMemo") = gf_CleanString(mergedMemo)



                    ElseIf (MemoTextOptions.SelectedItem.Text = "Overwrite") Then
                        ' Unlike the two merge branches, the overwrite result is not passed
                        ' through gf_CleanString.
                        loClientTable.Rows(li_RowCount)("ClientMemo") = txtClientMemo.Text.Trim
                    Else
                        ' fp_MergeMemos joins with no separator. For example, new "abc" and
                        ' existing "def" give "abcdef".
                        mergedMemo = fp_MergeMemos(txtClientMemo.Text.Trim, IIf(loClientTable.Rows(li_RowCount)("ClientMemo") Is DBNull.Value, "", loClientTable.Rows(li_RowCount)("ClientMemo")))
                        loClientTable.Rows(li_RowCount)("ClientMemo") = gf_CleanString(mergedMemo)
                    End If


                End If

                '        'message change
                If (chkMsgOnInvoices.Checked And txtMsgOnInvoices.Text.Trim <> "") Then
                    ' Stored untrimmed, although the emptiness test above uses the trimmed text.
                    loClientTable.Rows(li_RowCount)("MessageOnInvoice") = CType(Me.txtMsgOnInvoices.Text, String)
                End If
                ' Stamped in UTC on every selected row regardless of which fields changed.
                loClientTable.Rows(li_RowCount)("LastUpdated") = Date.UtcNow
                ' The audit entry is written inside the loop, once per row, before Update runs. A
                ' later failure in Update still leaves these entries in the log.
                WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Client" & "~" & "Modify" & "~" & loClientTable.Rows(li_RowCount)("ClientID"), "Client Batch Update", "Update", loClientTable.Rows(li_RowCount)("ClientID"))
            Next

            ' OverwriteChanges makes the generated UPDATE match rows by primary key only.
            ' Concurrent edits by others are overwritten rather than raising a concurrency error.
            loDataAdapter.UpdateCommand = loCommandBuilder.GetUpdateCommand
            ' A single call writes all modified rows. An exception here skips the settings write
            ' and the confirmation and goes to the catch block.
            loDataAdapter.Update(loClientTable)

            'Register control setting key.
            ff_WriteSettings("GENERAL", "G_DTEMPLOYEE", Now().ToUniversalTime, System.Web.HttpContext.Current.Session("gs_SettingPath"))


            'Display the add confirmation message
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClientBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")
            ' Hiding the grid after success means the next postback shows no selection grid.
            If gridClient.Visible = True Then
                gridClient.Visible = False
            End If

        Catch loEx As Exception
            ' The exception goes to the shared handler for logging, and the user sees only a
            ' generic message.
            gp_ExceptionHandler(loEx, False, "")
            Alert.Show("An Unknown Error Occurred while applying the changes." & _
                "Please Contact Technical Support for Assistance", "", False, "", Page.Title)

        Finally
        End Try

    End Sub
#End Region 'Client Batch Change

    ''' <summary>
    ''' Plain concatenation with no space or newline; the caller chooses the order to get append or
    ''' prepend.
    ''' </summary>
    Private Function fp_MergeMemos(ByVal pExistingString As String, ByVal pNewString As String) As String

        Return (pExistingString + pNewString)
    End Function
    ''' <summary>
    ''' Client-side length limits for the edited text fields. Text longer than these limits is still
    ''' accepted on the server side.
    ''' </summary>
    Private Sub fp_SetMaxLength()
        txtClientCity.MaxLength = 45
        txtClientCountry.MaxLength = 35
        txtClientState.MaxLength = 3
        txtLastName.MaxLength = 45
        txtFName.MaxLength = 45
        txtMI.MaxLength = 1
        txtMainConExt.MaxLength = 5
        txtMsgOnInvoices.MaxLength = 255
        txtMainServiceTax.MaxLength = 8    'Tax maxlength is reduced to 8
        txtMainExpenseTax.MaxLength = 8
    End Sub
#End Region '------------------------------End of Other functions and Subs in the Web Form

#Region " Control Events "
    ''' <summary>
    ''' Puts the form in individual-client mode by disabling the group input and hiding its list
    ''' button. Both radio states are set explicitly so the pair stays exclusive.
    ''' </summary>
    Protected Sub optClients_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optClients.CheckedChanged
        txtClientGroup.Enabled = False
        Image1.Enabled = True
        txtClientSelections.Enabled = True
        imgListGroups.Visible = False
        txtClientSelections.BackColor = Color.White
        optClients.Checked = True
        optClientGroup.Checked = False
    End Sub

    ''' <summary>
    ''' The reverse of client mode: the selection summary and picker are disabled and the group
    ''' input and its list button are enabled.
    ''' </summary>
    Protected Sub optClientGroup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optClientGroup.CheckedChanged
        txtClientSelections.Enabled = False
        Image1.Enabled = False
        txtClientGroup.Enabled = True
        imgListGroups.Visible = True
        txtClientGroup.BackColor = Color.White
        optClientGroup.Checked = True
        optClients.Checked = False
    End Sub

    ''' <summary>
    ''' All validation and saving happen in fp_ApplyBatchChange.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub
    ''' <summary>
    ''' Attributes are added here rather than in Page_Load so they are present on every render,
    ''' including after postbacks.
    ''' </summary>
    Private Sub ClientBatchChange_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
    End Sub

    ''' <summary>
    ''' Reads the CIDs query value, drops its first character and splits the rest on Chr(254) into
    ''' client IDs. It then ticks every grid row whose ID cell matches.
    ''' </summary>
    Private Sub fp_GetBatchClientIDs()
        Dim lsFullStr As String
        Dim lsIDs As String
        lsFullStr = System.Uri.UnescapeDataString(Request.QueryString("CIDs"))
        ' For example, a decoded value of one separator followed by "A", separator, "B" becomes
        ' "A", separator, "B", which splits into two IDs.
        lsFullStr = lsFullStr.Remove(0, 1)
        lsIDs = lsFullStr
        Dim i, ii As Integer
        Dim arrClientIDs() As String
        arrClientIDs = lsIDs.Split(Chr(254))
        ' The count is the number of IDs passed in, even if some of them have no matching row in
        ' the grid.
        CountHiddenField.Value = arrClientIDs.Length
        txtClientSelections.Text = Convert.ToString(arrClientIDs.Length) + " Selected"
        ' Nested scan over IDs and grid rows, with no early exit. A duplicate ID just ticks the
        ' same box again.
        For ii = 0 To arrClientIDs.Length - 1
            For i = 0 To gridClient.Items.Count - 1
                If arrClientIDs(ii) = gridClient.Items(i).Cells(1).Text Then
                    CType(gridClient.Items(i).Cells(0).Controls(1), CheckBox).Checked = True
                End If
            Next
        Next
    End Sub
#End Region
End Class
End Namespace
