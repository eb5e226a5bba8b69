Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class Billing_RetainerInvoice
    Inherits BasePage

    ''' <summary>
    ''' Runs on every request. On first load it builds the mode list, reads the query string, loads
    ''' permissions and fills the editor, address and grid. On postback it only reloads the address
    ''' when the client-side flag asks for it. At the end it shows the email, print and payment
    ''' links according to NewMode.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session stores its own ID under "ID", so a mismatch means the stored session is not
        ' the current one. Response.End stops the page here, so no later step of Page_Load runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)

        If Not IsPostBack Then

            'display project lable wherever required
            ddRetainerInvoiceFor.Items.Add(Session("gs_Project_CusLabels_0"))
            ' The order of these three items matters. Index 0 is the project mode, 1 is the
            ' project group mode and 2 is the client mode. Every SelectedIndex test on this page
            ' relies on that order.
            ddRetainerInvoiceFor.Items.Add(Session("gs_Project_CusLabels_0") & " Group")
            ddRetainerInvoiceFor.Items.Add(Session("Client_CustomLabel"))

            Dim pProjectID, pClientID, pCliConID As String

            ' Appending "" turns a missing query value (Nothing) into an empty string, so Trim
            ' never runs on Nothing.
            pProjectID = Server.HtmlDecode(Request.QueryString("pProjectID") & "").Trim
            pClientID = Server.HtmlDecode(Request.QueryString("pClientID") & "").Trim
            ' The contact ID stays empty here. The first two queries in fp_GetClientAddress match
            ' only contacts whose CliConID is empty, so the address otherwise comes from its last
            ' query on Client alone.
            pCliConID = ""

            txtProjectID.Text = pProjectID
            ' When only a client is given, the page switches to client mode (index 2). It puts the
            ' client ID into txtProjectID, the single entry box that holds a project, group or
            ' client ID depending on the mode.
            If pProjectID = "" AndAlso pClientID <> "" Then
                ddRetainerInvoiceFor.SelectedIndex = 2
                txtProjectID.Text = pClientID
            End If

            ' This hidden flag is set to 1 by the script on lnkChangeClientAddress. The onfocus
            ' script added in Page_PreRender then posts back, and the postback branch below
            ' reloads the address.
            PostBackHiddenField.Value = 0

            ' True means the Process link inserts a new RetainerHistory row. False, set when a
            ' grid row is selected, means it updates that row.
            Me.ViewState("NewMode") = True
            fp_getUserSecurity()

            lnkPayment.Enabled = CBool(Me.ViewState("giRetainerInvoice_Payment"))

            lnkChangeClientAddress.Enabled = gf_GetSingleSecuritySetting(SecurityModuleID.Client, 1)

            ' Example: a culture pattern "M/d/yyyy" becomes "m/d/yyyy" and then, on the next line,
            ' "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            ' The implicit Date-to-String conversion uses the current culture's short date form.
            ' fp_ProcessRetainerHistory and fp_UpdateRetainerHistory later parse it back with
            ' CDate.
            txtDate.Text = Date.Today
            fp_FillProjectID()
            fp_GetClientAddress(pClientID, pCliConID)
            ' False previews the next free number without writing it to the RETAINER_INV_NUMBER
            ' setting. Only a save advances the stored sequence.
            txtInvoiceNo.Text = fp_getRetainerInvNum(False)

            ' Group mode (index 1) has no grid. fp_NewMode also hides the grid in that mode.
            If ddRetainerInvoiceFor.SelectedIndex <> 1 Then
                ' fp_BindGrid filters both of its queries on this client ID. When only pProjectID
                ' came in the query string, the value is empty and only rows with an empty
                ' ClientID match.
                fp_BindGrid(pClientID)
            End If

            fp_CustomLabel()

        Else
            ' "1" means the user opened the change-address window since the last request.
            If PostBackHiddenField.Value = "1" Then
                ' The address is rebuilt for the client last recorded by fp_GetClientAddress, with
                ' an empty contact ID, so a changed address shows up.
                Call fp_GetClientAddress(HiddenFieldClientID.Value, "")

            End If
            PostBackHiddenField.Value = 0

        End If


        ' Email, print and payment apply only to an invoice picked from the grid, so these links
        ' stay hidden while a new invoice is being entered.
        If Me.ViewState("NewMode") = True Then
            lnkEmail.Visible = False
            lnkPrint.Visible = False

            lnkPayment.Visible = False
        Else
            lnkEmail.Visible = True
            lnkPrint.Visible = True

            lnkPayment.Visible = True

        End If

    End Sub
    ''' <summary>
    ''' Attaches the client-side behaviour of the entry box, amount and description on each request.
    ''' It also points the change-address link at the right client and, when an invoice number was
    ''' requested in the query string, loads the selected row.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

        ' The GetItems call names the session key 'RetainerInvoiceTableAjax'. fp_FillProjectID
        ' stores the lookup DataTable under that key for the current mode. A '[' typed into the
        ' box clears it.
        txtProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'RetainerInvoiceTableAjax',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        ' After the change-address window sets the flag to 1, the next focus on the entry box
        ' forces a postback. Page_Load then reloads the address.
        txtProjectID.Attributes.Add("onfocus", "javascript:if(document.getElementById('PostBackHiddenField').value==1) __doPostBack('txtProjectID','');")

        txtRetainerAmount.Attributes.Add("onkeyup", "javascript:document.getElementById('txtRetainerAmount').value = currencyValidate( this.value);")
        txtDescription.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' In project mode the client comes from HiddenFieldClientID, which fp_GetClientAddress set
        ' from the project's client. Otherwise the entry box itself holds the client ID.
        If ddRetainerInvoiceFor.SelectedIndex = 0 Then
            ' The script ends with return false, so the link opens the window without posting
            ' back. It also sets the flag that the onfocus handler above checks.
            lnkChangeClientAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('" & "../" & "Client/ChangeClientAddress.aspx?ClientID=" & Server.UrlEncode(HiddenFieldClientID.Value) & "','ChangeClientAddress','status=0,top=20,left=70,toolbar=0,width=700,height=500,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('PostBackHiddenField').value=1;return false;")
            'set client address to project's client address
        Else
            lnkChangeClientAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('" & "../" & "Client/ChangeClientAddress.aspx?ClientID=" & Server.UrlEncode(txtProjectID.Text) & "','ChangeClientAddress','status=0,top=20,left=70,toolbar=0,width=700,height=500,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('PostBackHiddenField').value=1;return false;")
        End If


        ' gridRI_ItemDataBound selects the row whose invoice number equals pInvNumber. This call
        ' then copies that row into the editor. The handler ignores its arguments, so passing
        ' Nothing works.
        If Request.QueryString("pInvNumber") IsNot Nothing AndAlso
            (gridRI.Items.Count <> 0) And (gridRI.SelectedIndex <> -1) Then
            gridRI_SelectedIndexChanged(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' A new entry means a different project, group or client. Resetting to new mode looks up its
    ''' client, address and grid again.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged

        fp_NewMode()
    End Sub
    ''' <summary>
    ''' Whether this saves a new invoice or changes an existing one is decided only by the NewMode
    ''' flag in ViewState.
    ''' </summary>
    Protected Sub lnkProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcess.Click


        If Me.ViewState("NewMode") = True Then

            fp_ProcessRetainerHistory()

        Else
            fp_UpdateRetainerHistory()


        End If


    End Sub

    ''' <summary>
    ''' Cell 0 holds the row's TransactionID GUID. The SQL provider takes the GUID as a quoted
    ''' braced string, and the other provider takes a {guid {...}} literal.
    ''' </summary>
    Protected Sub gridRI_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridRI.DeleteCommand

        Dim ls_sql As String = ""

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = "DELETE FROM RetainerHistory " & " WHERE TransactionID = '{" & e.Item.Cells(0).Text.Trim & "}';"
        Else
            ls_sql = "DELETE FROM RetainerHistory " & " WHERE TransactionID = {guid {" & e.Item.Cells(0).Text.Trim & "}};"
        End If

        ' The success message appears only when the delete call returns a positive value.
        If gf_ExecuteQuery(Session("cnGlobal"), ls_sql) > 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Invoice Deleted Successfully!','MID') ; </script>")
        End If

        'also clear out the recurring schedule table, if applicable
        ls_sql = "DELETE FROM RecurringSchedules WHERE TransactionID="
        ' The matching RecurringSchedules rows are removed whether or not the first delete matched
        ' anything. The result of this second delete is not checked.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql &= "'{" & e.Item.Cells(0).Text.Trim & "}'"
        Else
            ls_sql &= "{guid {" & e.Item.Cells(0).Text.Trim & "}}"

        End If
        gf_ExecuteQuery(Session("cnGlobal"), ls_sql)


        ' The log entry uses grid cells 1 and 5. Cell 5 is the amount column that
        ' gridRI_SelectedIndexChanged also reads.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Retainer History", "Delete", e.Item.Cells(1).Text.Trim & " Amount = " & e.Item.Cells(5).Text.Trim & " Deleted")

        ' Clears the editor and rebinds the grid, so the deleted row disappears and no row stays
        ' selected.
        fp_NewMode()
    End Sub

    ''' <summary>
    ''' Only data rows hold the imgEdit and imgDeleteButton controls. Header, footer and separator
    ''' items are skipped.
    ''' </summary>
    Protected Sub gridRI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRI.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then


            ' fp_BindGrid loads payment rows from TransactionTable only where TransactionInvNum is
            ' '0', so those rows are always locked here. Only RetainerHistory invoices can be
            ' edited or deleted.
            If e.Item.Cells(7).Text.Trim = "0" Then     'if no invoice number was given to this retainer, then this is not editable or deletable.

                CType(e.Item.FindControl("imgEdit"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgEdit"), ImageButton).ToolTip = ""
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = ""
            Else
                ' Delete follows the permission loaded by fp_getUserSecurity. Edit stays enabled
                ' for invoice rows.
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = CBool(Me.ViewState("giRetainerInvoice_AllowDelete"))
            End If


            ' Selecting the row here is what lets Page_PreRender find a selected row and load it.
            If Request.QueryString("pInvNumber") IsNot Nothing Then
                If e.Item.Cells(7).Text.Trim = Request.QueryString("pInvNumber") Then
                    gridRI.SelectedIndex = e.Item.ItemIndex
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' The cell indexes follow the grid's column layout: 0 is TransactionID, 3 is memo, 4 is date,
    ''' 5 is amount and 7 is invoice number. The invoice number is locked because the update
    ''' statement does not change TransactionInvNum.
    ''' </summary>
    Protected Sub gridRI_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRI.SelectedIndexChanged

        txtInvoiceNo.Text = gridRI.SelectedItem.Cells(7).Text
        txtInvoiceNo.Enabled = False
        ' Empty cells render as "&nbsp;". It is removed so an empty memo stays empty.
        txtDescription.Text = CRTF2Text(gridRI.SelectedItem.Cells(3).Text.Replace("&nbsp;", ""))
        txtDate.Text = gridRI.SelectedItem.Cells(4).Text
        ' The currency symbol is stripped so the amount can later be compared as a number and
        ' converted for SQL.
        txtRetainerAmount.Text = gridRI.SelectedItem.Cells(5).Text.Replace(CStr(Session("CurrencySymbol")), "")

        ' The next Process click now runs fp_UpdateRetainerHistory against gridRI.SelectedItem.
        Me.ViewState("NewMode") = False

        lnkEmail.Visible = True
        lnkPrint.Visible = True

        lnkPayment.Visible = True


    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewMode()
    End Sub

    ''' <summary>
    ''' Returns prefix + number + suffix for the next unused retainer invoice number. The bare
    ''' number is kept in ViewState("ls_RetainerNumber") for fp_ProcessRetainerHistory. Example:
    ''' stored number 1005, prefix "R-", empty suffix gives "R-1006". If RetainerHistory already has
    ''' "R-1006", it tries "R-1007", and so on.
    ''' </summary>
    Private Function fp_getRetainerInvNum(Optional ByVal ls_UpdateInvNum As Boolean = True) As String
        Dim ls_Prefix, ls_Sufix As String
        ls_Prefix = "" : ls_Sufix = ""
        Dim ls_InvChk, ls_RetainerNo, ls_RetainerInv As String
        Dim ls_sql As String


        ls_RetainerNo = gf_GetSettings(Session("cnGlobal"), "RETAINER_INV_NUMBER")
        ' With no stored setting the sequence starts at 1000, so the first number offered is 1001.
        If ls_RetainerNo.Trim = "" Then ls_RetainerNo = 1000

        'get last invoice's actual number.
        ls_Prefix = gf_GetSettings(Session("cnGlobal"), "RETAINER_INV_NUMBER_PREFIX")
        ' CInt on the next line throws if the stored setting is not numeric.
        ls_Sufix = gf_GetSettings(Session("cnGlobal"), "RETAINER_INV_NUMBER_SUFIX")

        'check up. Add one to it
        ls_RetainerNo = CInt(ls_RetainerNo) + 1
        ' The number is saved in ViewState on every change, so it always matches the returned
        ' invoice string.
        Me.ViewState("ls_RetainerNumber") = ls_RetainerNo

        'new invoice's num.
        ls_RetainerInv = ls_Prefix & ls_RetainerNo & ls_Sufix

        'we need to check up here that new invoice number is not equal to already used invoice number

        While 1 = 1

            ' Each candidate is checked with a COUNT over RetainerHistory. The loop stops at the
            ' first string that no row uses.
            ls_sql = "SELECT COUNT(TransactionInvNum) FROM RetainerHistory WHERE TransactionInvNum='" & fp_SqlText(ls_RetainerInv) & "';"
            Dim lo_result As Object
            lo_result = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))


            ' A non-empty result other than "0" means the candidate is taken, so the number goes
            ' up by one and the string is rebuilt.
            If lo_result.ToString <> "" And lo_result.ToString <> "0" Then
                ls_RetainerNo = CInt(ls_RetainerNo) + 1
                Me.ViewState("ls_RetainerNumber") = ls_RetainerNo
                'new invoice's num.
                ls_RetainerInv = ls_Prefix & ls_RetainerNo & ls_Sufix
            Else
                Exit While
            End If
        End While


        ' The default True advances the stored sequence. Preview callers pass False so that
        ' viewing the page uses up no numbers.
        If ls_UpdateInvNum = True Then
            gf_WriteSettings(Session("cnGlobal"), "RETAINER_INV_NUMBER", ls_RetainerNo)                     'update invoice number sequence
        End If
        Return ls_RetainerInv

    End Function

    ''' <summary>
    ''' Fills txtAddress from up to three queries, tried in order. First the client's main contact
    ''' (CliConMain=-1) with the given contact ID, then any contact with that ID, then the client's
    ''' own name fields. The GoTo jumps share one formatting block. Errors are swallowed, which
    ''' leaves the text box as it was.
    ''' </summary>
    Private Sub fp_GetClientAddress(ByRef pClientID As String, ByRef pCliConID As String)
        Dim ls_Address As String = ""
        Dim ls_sql As String = ""
        Dim ls_name, ls_add1, ls_add2 As String

        ls_name = ""
        ls_add1 = ""
        ls_add2 = ""

        Dim dr As IDataReader = Nothing
        Dim ls_temp As String = ""
        Try

            ls_sql = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
            ls_sql &= "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
            ls_sql &= "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
            ls_sql &= "Client.ClientCity, Client.ClientState, Client.ClientCountry, Client.ClientZip "
            ls_sql &= "FROM Client INNER JOIN ClientContact ON "
            ls_sql &= "Client.ClientID = ClientContact.ClientID "
            ls_sql &= "WHERE (((Client.ClientID)='" & fp_SqlText(pClientID) & "') AND "
            ls_sql &= "((ClientContact.CliConID)='" & fp_SqlText(pCliConID) & "')) AND CliConMain=-1 ;"

            dr = gf_ExecuteReader(ls_sql, Session("cnGlobal"))

            If dr.Read = True Then
                ' The row is already read, so formatting starts at once with the main contact.
                GoTo NextRecord
            End If
            ' The first reader is closed before dr is reused for the second query. The Finally
            ' block closes only the last reader.
            gp_CloseReader(dr)

            ls_sql = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
            ls_sql &= "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
            ls_sql &= "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
            ls_sql &= "Client.ClientCity, Client.ClientState, Client.ClientCountry, Client.ClientZip "
            ls_sql &= "FROM Client INNER JOIN ClientContact ON "
            ls_sql &= "Client.ClientID = ClientContact.ClientID "
            ls_sql &= "WHERE (((Client.ClientID)='" & fp_SqlText(pClientID) & "') AND "
            ls_sql &= "((ClientContact.CliConID)='" & fp_SqlText(pCliConID) & "')) ;"

            dr = gf_ExecuteReader(ls_sql, Session("cnGlobal"))

            ' When this read succeeds, control falls through to NextRecord with the contact row
            ' already current.
            If dr.Read = False Then

                gp_CloseReader(dr)
                ls_sql = "SELECT Client.ClientMainSalt as cSalt, Client.ClientFName as cFName, "
                ls_sql &= "Client.ClientMI as cMI, Client.ClientLName as cLName, "
                ls_sql &= "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
                ls_sql &= "Client.ClientCity, Client.ClientState, Client.ClientCountry, Client.ClientZip "
                ls_sql &= "FROM Client "
                ls_sql &= "WHERE ((Client.ClientID)='" & fp_SqlText(pClientID) & "');"

                dr = gf_ExecuteReader(ls_sql, Session("cnGlobal"))

                ' Jumps past the formatting so that HasRecord does the first Read on the
                ' Client-only reader.
                GoTo HasRecord
            End If

            'RECORD HANDELING
NextRecord:

            ' Appending "" turns a DBNull field into an empty string. Every part is added only
            ' when it is non-blank.
            ls_temp = dr("CSalt") & ""
            If ls_temp.Trim <> "" Then
                ls_name = ls_temp & " "
            End If


            ' Example: parts "Dr", "A", "B", "C" build "Dr A B. C". The middle initial gets a
            ' period, and the trailing space is trimmed below.
            ls_temp = dr("cFName") & ""
            If ls_temp.Trim <> "" Then
                ls_name &= ls_temp & " "
            End If


            ls_temp = dr("cMI") & ""
            If ls_temp.Trim <> "" Then
                ls_name &= ls_temp & ". "
            End If

            ls_temp = dr("cLName") & ""

            If ls_temp.Trim <> "" Then
                ls_name &= ls_temp
            End If

            ls_name &= ""
            ' The newline is added only when some name part exists, so a client with no name
            ' starts directly at the company line.
            If ls_name.Trim <> "" Then
                ls_name = Trim(ls_name) & vbLf
            End If


            ' The company line starts the address block. Street, street 2, city, state, country
            ' and zip are then added in that order.
            ls_add1 = dr("ClientCompany") & ""
            If ls_add1.Trim <> "" Then
                ls_Address = ls_add1 & vbLf
            End If

            ls_add1 = dr("ClientStreet") & ""
            ' The street test does not trim, so a street of spaces still adds a line. Street 2 is
            ' trimmed before its test.
            If ls_add1 <> "" Then
                ls_Address += dr("ClientStreet") & "" & vbLf
            End If

            ls_add1 = dr("ClientStreet2") & ""
            If ls_add1.Trim <> "" Then
                ls_Address &= ls_add1 & vbLf
            End If

            ' City and state are each followed by ", ". Country and zip are always added,
            ' separated by a space, even when empty.
            ls_add1 = dr("ClientCity") & ""
            If ls_add1 <> "" Then
                ls_Address += dr("ClientCity") & ", "
            End If

            ls_add1 = dr("ClientState") & ""
            If ls_add1 <> "" Then
                ls_Address += dr("ClientState") & ", "
            End If

            ls_Address += dr("ClientCountry") & " "

            ls_Address += dr("ClientZip") & ""

            ls_Address = ls_name & ls_Address

            txtAddress.Text = ls_Address

            ' Records which client the shown address belongs to. Page_PreRender's change-address
            ' link, the project-mode save and the print formula all read this value.
            HiddenFieldClientID.Value = pClientID
HasRecord:
            ' When several rows match, each one rebuilds and overwrites txtAddress, so the last
            ' row read is the one shown.
            If dr.Read = True Then GoTo NextRecord

        Catch ex As Exception
        Finally
            ' Closes whichever reader the earlier step left open.
            gp_CloseReader(dr)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the lookup list for the selected mode: active projects, active groups or active
    ''' clients. It sets the entry label and the full-list link script, and stores the list in
    ''' Session for the autocomplete script in Page_PreRender. Errors are swallowed, which keeps the
    ''' previous list.
    ''' </summary>
    Private Sub fp_FillProjectID()

        Dim ls_AddFilters As String
        Dim lt_Project As DataTable
        Dim ls_FullListType, ls_ReqObj As Integer
        Dim ls_Sql As String

        Try

            If ddRetainerInvoiceFor.SelectedIndex = 0 Then

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' Each mode returns the ID and an "ID |. name" display column. SQL
                    ' concatenates with + and coalesce; the other provider uses &.
                    ls_Sql = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    ls_Sql = "SELECT ProjectID, ProjectID & """ & " |. " & """ & ProjectName  as ID "
                End If

                ls_Sql &= " FROM Project "

                ' The project list is limited to projects assigned to the user in EmployeeControl.
                ' This happens only when security is on, the user is not SUPERVISOR and the
                ' session flag does not allow skipping that control.
                If Session("giRetainerInvoice_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    ls_Sql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    ls_Sql += " ON Project.ProjectID = EC.ControlID "

                End If
                ls_Sql &= " WHERE (ProjectStatus = 'Active') "

                Dim ls_projlist As String
                ' The per-user PROJ_FILTERS setting is put into IN(...) as it stands. It must
                ' already be a comma-separated SQL value list, and one trailing comma is removed
                ' first.
                ls_projlist = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                If ls_projlist.EndsWith(",") Then
                    ls_projlist = ls_projlist.Substring(0, ls_projlist.Length - 1)
                End If
                If ls_projlist <> "" Then
                    ls_Sql &= " AND ProjectID IN(" & ls_projlist & ") "
                End If
                ls_Sql &= " ORDER BY ProjectID;"
                ' These two values go unchanged into the GetFullList script built after the If
                ' block.
                ls_FullListType = 1
                ls_ReqObj = 1
                lblProject.Text = Session("gs_Project_CusLabels_0") & ":"

            ElseIf ddRetainerInvoiceFor.SelectedIndex = 1 Then

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Sql = "SELECT  PGID AS ProjectID, PGID + ' |. ' + coalesce(PGName,'')  as ID "
                Else
                    ls_Sql = "SELECT PGID AS ProjectID, PGID & """ & " |. " & """ & PGName  as ID "
                End If

                ls_Sql &= " FROM ProjectGroup WHERE IsInActive = 0;"
                ls_FullListType = 9
                ls_ReqObj = 0
                lblProject.Text = Session("gs_Project_CusLabels_0") & " Group:"


            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Sql = "SELECT  ClientID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                Else
                    ls_Sql = "SELECT ClientID, ClientID & """ & " |. " & """ & ClientFName  as ID "
                End If

                ls_Sql &= " FROM Client WHERE Status = 'Active';"
                ls_FullListType = 5
                ls_ReqObj = 0
                lblProject.Text = Session("Client_CustomLabel") & ":"

            End If


            ' The full-list popup gets the list type, request flag, target box and the ViewState
            ' employee-control flag as query-style parameters.
            lnkList.Attributes.Add("onclick", "javascript:GetFullList('txtBx=" & ls_FullListType & "&ReqObj=" & ls_ReqObj & "&reqtextbxName=txtProjectID&flts=True&SkipEmployeeControl=" & Me.ViewState("giRetainerInvoice_SkipEmployeeControl") & "&ShowActiveClientsOnly=True','divFullList','txtProjectID');swapDivFullList('#txtProjectID');")

            lt_Project = gf_GetDataTable(Session("CnGlobal"), ls_Sql, 1, 10, Session("MaximumRecords"))

            ' The session key matches the one named in txtProjectID's onkeyup script.
            Session("RetainerInvoiceTableAjax") = lt_Project


        Catch ex As Exception
        Finally

        End Try


    End Sub
    ''' <summary>
    ''' Sets three ViewState permission flags, all True by default. The delete flag and the
    ''' employee-control flag are cleared from slots 0 and 1 of the module security string. The
    ''' payment flag is cleared when the payment module or the session payment flag denies access.
    ''' Restrictions apply only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean

        Dim ii_pos As Int16
        Dim ls_Security As String
        Dim lb_HasSecurity As Boolean
        Dim ib_UserSecurity(2) As Byte
        Dim ii_Series As Int16


        Me.ViewState("giRetainerInvoice_AllowDelete") = True
        Me.ViewState("giRetainerInvoice_SkipEmployeeControl") = True
        Me.ViewState("giRetainerInvoice_Payment") = True

        For ii_pos = 0 To 2
            ' Every slot starts at 1, meaning allowed, so a slot that is missing or unreadable
            ' grants the right.
            ib_UserSecurity(ii_pos) = "1"
        Next

        ls_Security = gf_GetSecuritySettings(39, Session("gs_UserID"), Session("cnGlobal"))
        ' Empty slots become "1". Repeated passes handle runs: "0|||" becomes "0|1||" after one
        ' pass and "0|1|1|" after two.
        ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ii_pos = 0
        ' Only every second character is read, so each slot is one digit. Example: "0|1|1" gives
        ' slots 0, 1 and 1.
        For ii_Series = 0 To Len(Trim(ls_Security)) - 1 Step 2

            Try
                ' A character that is not a digit, or a slot past index 2, throws inside the Try.
                ' The slot then keeps its default value.
                ib_UserSecurity(ii_pos) = CByte(ls_Security.Substring(ii_Series, 1))
            Catch
            End Try
            ii_pos += 1

        Next


        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If ib_UserSecurity(0) = 0 Then Me.ViewState("giRetainerInvoice_AllowDelete") = False
            If ib_UserSecurity(1) = 0 Then Me.ViewState("giRetainerInvoice_SkipEmployeeControl") = False

            ' Payment needs both the payment module setting and the session flag. Either one being
            ' false hides payment.
            If gf_GetSingleSecuritySetting(SecurityModuleID.Payment, 0) = False Or CBool(Session("MainSecurity_PAYMENT")) = False Then Me.ViewState("giRetainerInvoice_Payment") = False

        End If


        Return lb_HasSecurity

    End Function

    ''' <summary>
    ''' Fills the grid with two kinds of rows in one table, "RetRec". First come payments applied to
    ''' retainers, from TransactionTable joined to Payment, with invoice number '0'. Then come the
    ''' retainer invoices from RetainerHistory. With a project it filters on that project. Otherwise
    ''' it shows the client-level rows. With neither an ID nor a client it returns without binding,
    ''' so the grid keeps its old rows.
    ''' </summary>
    Private Sub fp_BindGrid(ByRef ClientID As String, Optional ByVal pSortField As String = "")
        Try
            Dim ls_ProjID As String = ""
            Dim ls_ClientID As String = ""
            Dim lo_DataAdap As OleDbDataAdapter
            Dim ls_RetainerCombined As String

            Dim dr As IDataReader = Nothing
            ' Only project mode filters by project. In client mode ls_ProjID stays empty, so the
            ' client-level filters apply.
            If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                ls_ProjID = txtProjectID.Text.Trim()
            End If
            ls_ClientID = ClientID.Trim()

            If ls_ProjID = "" And ls_ClientID = "" Then
                Exit Sub
            End If

            Dim lo_ds As New DataSet
            gp_cnGlobal(True)

            ls_RetainerCombined = "SELECT Payment.PayDate, TransactionTable.TransactionPayAmtApplied, TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionID, TransactionTable.ProjectID, TransactionTable.ClientID,TransactionTable.TransactionMemo "
            ls_RetainerCombined &= ", TransactionTable.TransactionInvNum FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "

            ls_RetainerCombined &= "WHERE (((TransactionTable.TransactionPayAmtApplied)<>0) "
            ls_RetainerCombined &= "AND ((TransactionTable.ClientID)='" & fp_SqlText(ls_ClientID) & "') AND "
            ls_RetainerCombined &= "((TransactionTable.TransactionInvNum)='0'))"

            If ls_ProjID <> "" Then
                ls_RetainerCombined &= " AND (TransactionTable.ProjectID = '" & fp_SqlText(ls_ProjID) & "')"
            Else
                ' Client-level payments carry the ProjectID '{CLIENT RETAINER}', while
                ' client-level invoices have an empty or null ProjectID, as saved by
                ' fp_ProcessRetainerHistory in client mode.
                ls_RetainerCombined &= " AND (TransactionTable.ProjectID = '{CLIENT RETAINER}')"
            End If

            ls_RetainerCombined &= ";"

            ' The session connection must be an OleDbConnection. Otherwise the cast throws and the
            ' outer Catch leaves the grid unbound.
            lo_DataAdap = New OleDbDataAdapter(ls_RetainerCombined, CType(Session("cnGlobal"), OleDbConnection))
            If Not lo_ds.Tables("RetRec") Is Nothing Then lo_ds.Tables("RetRec").Clear()
            ' Fill creates the RetRec columns from the payment query. The invoice rows below must
            ' use those column names, so InvoiceDate is placed in the PayDate column.
            lo_DataAdap.Fill(lo_ds, "RetRec")

            dr = Nothing
            ls_RetainerCombined = "SELECT TransactionID, ProjectID, ClientID, InvoiceDate, TransactionInvBillAmt, TransactionMemo,TransactionInvNum FROM RetainerHistory "
            ls_RetainerCombined &= "WHERE (ClientID = '" & fp_SqlText(ls_ClientID) & "') "

            If ls_ProjID <> "" Then
                ls_RetainerCombined &= "AND (ProjectID = '" & fp_SqlText(ls_ProjID) & "')"
            Else
                ls_RetainerCombined &= "AND (ProjectID IS NULL OR ProjectID = '')"
            End If

            ' pSortField is added as it stands before the semicolon, so it must be empty or a
            ' complete clause such as " ORDER BY InvoiceDate".
            ls_RetainerCombined &= pSortField & ";"

            Try
                dr = gf_ExecuteReader(ls_RetainerCombined, Session("cnGlobal"))

                ' Invoice rows are added after the payment rows. TransactionPayAmtApplied stays
                ' null for them.
                While dr.Read
                    Dim ldr_row As DataRow
                    ldr_row = lo_ds.Tables("RetRec").NewRow
                    ldr_row("TransactionID") = dr("TransactionID")
                    ldr_row("ProjectID") = dr("ProjectID")
                    ldr_row("ClientID") = dr("ClientID")
                    ldr_row("PayDate") = dr("InvoiceDate")
                    ldr_row("TransactionInvBillAmt") = dr("TransactionInvBillAmt")
                    ldr_row("TransactionMemo") = dr("TransactionMemo")
                    ldr_row("TransactionInvNum") = dr("TransactionInvNum")

                    lo_ds.Tables("RetRec").Rows.Add(ldr_row)
                End While

            Catch ex As Exception
                ' A failure here still binds the grid with the payment rows and any invoice rows
                ' added before the error.
                gp_ExceptionHandler(ex)
            Finally
                gp_CloseReader(dr)
            End Try


            gridRI.DataSource = lo_ds.Tables("RetRec")
            gridRI.DataBind()

        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Saves a new retainer invoice after checks in this order: amount present, amount above zero,
    ''' entry present, invoice number present, number not yet used. Project and client modes insert
    ''' one row. Group mode inserts one row per project in the group, each with its own number. It
    ''' then stores the sequence, logs and resets to new mode.
    ''' </summary>
    Protected Sub fp_ProcessRetainerHistory()

        Dim ls_Sql As String = ""
        Dim lo_result As Object = Nothing


        If txtRetainerAmount.Text.Trim = "" Then
            Alert.Show("Please enter a retainer amount prior to saving a new retainer invoice.", "", False, "", Me.Page.Title) ' Alerts
            txtRetainerAmount.Text = ""
            Exit Sub
        End If

        ' The text is converted to a number for this comparison, so non-numeric text throws
        ' instead of showing an alert.
        If txtRetainerAmount.Text <= 0 Then
            Alert.Show("Retainer amount can not be less or equal to zero.", "", False, "", Me.Page.Title) ' Alerts
            Exit Sub
        End If

        If txtProjectID.Text.Trim = "" Then     'if empty, let user pick a value
            If ddRetainerInvoiceFor.SelectedIndex = 1 Then
                Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & " Group.", "", False, "", Me.Page.Title) ' Alerts
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 0 Then
                Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & ".", "", False, "", Me.Page.Title) ' Alerts
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                Alert.Show("Please select a " & Session("Client_CustomLabel") & ".", "", False, "", Me.Page.Title) ' Alerts
            End If
            Exit Sub
        Else
            ' After this check, ff_checkDuplicateRInvNum stops the save when the typed number
            ' already exists in RetainerHistory.
            If txtInvoiceNo.Text.Trim = "" Then
                Alert.Show("Please enter Retainer Invoice number.", "", False, "", Me.Page.Title) ' Alerts
                Exit Sub
            End If

        End If

        '  check duplicate invoice number.
        If ff_checkDuplicateRInvNum Then Exit Sub

        Dim ls_ProjectID() As String
        Dim ls_ClientID() As String
        Dim ii_cnt As Integer

        If ddRetainerInvoiceFor.SelectedIndex = 0 Then
            ' In project mode the client ID comes from the address lookup, not from the entry box.
            Call fp_saveRetainerHistory(txtProjectID.Text.Trim(), HiddenFieldClientID.Value)

            Call fp_BindGrid(HiddenFieldClientID.Value)

        ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
            ' An empty project ID marks the invoice as client-level, which fp_BindGrid's
            ' client-level filter matches.
            Call fp_saveRetainerHistory("", txtProjectID.Text.Trim())
            Call fp_BindGrid(txtProjectID.Text.Trim())
        Else
            ' Splitting an empty list gives one empty element, and a failed lookup keeps these
            ' one-element arrays. Either way the loop runs at least once.
            Dim ls_ProjArr() As String = {""}
            Dim ls_ClientArr() As String = {""}
            fp_GetProjectList(ls_ProjArr, ls_ClientArr)

            'loop through all projects from a group
            For ii_cnt = 0 To ls_ProjArr.Length - 1
                'we need to pass filled in client id for all the project. As client id was different for all project
                Call fp_saveRetainerHistory(ls_ProjArr(ii_cnt).Trim(), ls_ClientArr(ii_cnt).Trim())
                ' The number typed or previewed goes to the first project. Each later project gets
                ' a fresh number that is written to the stored sequence at once. Example: starting
                ' at R-1006 with three projects, the saves use R-1006, R-1007 and R-1008.
                If ii_cnt < ls_ProjArr.Length - 1 Then
                    txtInvoiceNo.Text = fp_getRetainerInvNum()
                End If
            Next

        End If

        ' Stores the number from the latest fp_getRetainerInvNum call kept in ViewState. It is not
        ' parsed from the invoice box.
        gf_WriteSettings(Session("cnGlobal"), "RETAINER_INV_NUMBER", Me.ViewState("ls_RetainerNumber"), False)

        WriteToEventLogFile(Session("gs_UserID").ToString, "Retainer History", "New", txtProjectID.Text.Trim & " Amount = " & txtRetainerAmount.Text.Trim)
        fp_NewMode()

    End Sub


    ''' <summary>
    ''' Changes the amount, memo and both dates of the row selected in the grid, keyed by its
    ''' TransactionID in cell 0. The invoice number and the project are left unchanged. A row must
    ''' be selected, as gridRI_SelectedIndexChanged ensures by setting NewMode to False.
    ''' </summary>
    Protected Sub fp_UpdateRetainerHistory()

        Dim ls_Sql As String = ""

        If txtRetainerAmount.Text.Trim = "" Then
            Alert.Show("Please enter a retainer amount prior to saving retainer invoice.", "", False, "", Me.Page.Title) ' Alerts
            Exit Sub
        End If

        If txtRetainerAmount.Text <= 0 Then
            Alert.Show("Retainer amount can not be less or equal to zero.", "", False, "", Me.Page.Title) ' Alerts
            Exit Sub
        End If
        If txtProjectID.Text.Trim = "" Then
            If ddRetainerInvoiceFor.SelectedIndex = 1 Then
                Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & " Group.", "", False, "", Me.Page.Title) ' Alerts
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 0 Then
                Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & ".", "", False, "", Me.Page.Title) ' Alerts
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                Alert.Show("Please select a " & Session("Client_CustomLabel") & ".", "", False, "", Me.Page.Title) ' Alerts
            End If
            Exit Sub
        End If

        ' JET takes #-delimited date literals and a {guid {...}} key. The other branch quotes
        ' both. LastUpdated is always written in UTC.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_Sql = "UPDATE RetainerHistory SET TransactionInvBillAmt=" & gf_ConvertNumToUSDecimal(CStr(txtRetainerAmount.Text)) & ", TransactionMemo ='" & gf_CleanString(txtDescription.Text) & "', TransactionDate=#" & MakeUSDATE(CDate(txtDate.Text)) & "#, InvoiceDate=#" & MakeUSDATE(CDate(txtDate.Text)) & "#, LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE TransactionID= {guid {" & gridRI.SelectedItem.Cells(0).Text & "}}; "
        Else
            ls_Sql = "UPDATE RetainerHistory SET TransactionInvBillAmt=" & gf_ConvertNumToUSDecimal(CStr(txtRetainerAmount.Text)) & ", TransactionMemo ='" & gf_CleanString(txtDescription.Text) & "', TransactionDate='" & MakeUSDATE(CDate(txtDate.Text)) & "', InvoiceDate='" & MakeUSDATE(CDate(txtDate.Text)) & "', LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE TransactionID='{" & gridRI.SelectedItem.Cells(0).Text & "}';"
        End If

        gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Invoice Modified Successfully!','MID') ; </script>")
        WriteToEventLogFile(Session("gs_UserID").ToString, "Retainer History", "Modify", txtProjectID.Text.Trim & " Amount = " & txtRetainerAmount.Text.Trim & " Modified")
        fp_NewMode()

    End Sub
    ''' <summary>
    ''' Puts the editor into new-invoice mode: clears the fields and previews the next number
    ''' without using it up. In group mode it shows a fixed address text and hides the grid and
    ''' address link. In the other modes it looks up the client and contact, then reloads the
    ''' address and grid.
    ''' </summary>
    Private Sub fp_NewMode()

        Dim ls_ClientID As String = ""
        Dim ls_CliConID As String = ""

        Me.ViewState("NewMode") = True

        txtInvoiceNo.Enabled = True
        txtDescription.Text = ""
        txtRetainerAmount.Text = ""
        ' Clearing first means the address stays blank when the lookups below find nothing.
        txtAddress.Text = ""
        txtInvoiceNo.Text = fp_getRetainerInvNum(False)
        txtDate.Text = Date.Today

        If ddRetainerInvoiceFor.SelectedIndex = 1 Then

            If txtProjectID.Text.Trim <> "" Then
                txtAddress.Text = "Multiple " & Session("Client_CustomLabel") & " Addresses."
            End If
            gridRI.Visible = False
            lnkChangeClientAddress.Visible = False
            lnkPayment.Enabled = False
            lnkPrint.Enabled = False


        Else

            gridRI.Visible = True
            lnkChangeClientAddress.Visible = True
            lnkPayment.Enabled = CBool(Me.ViewState("giRetainerInvoice_Payment"))
            lnkPrint.Enabled = True
            Dim dr As IDataReader = Nothing
            Dim ls_sql As String = ""
            If ddRetainerInvoiceFor.SelectedIndex = 0 Then

                ' A project row gives both the client and the contact used for the address.
                ls_sql = "SELECT ClientID,CliConID FROM Project WHERE ProjectID='" & fp_SqlText(txtProjectID.Text.Trim) & "';"

            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                ' In client mode only the first contact row read for that client is used.
                ls_sql = "SELECT ClientID,CliConID FROM ClientContact WHERE ClientID='" & fp_SqlText(txtProjectID.Text.Trim) & "';"
            End If

            Try
                dr = gf_ExecuteReader(ls_sql, Session("cnGlobal"))

                If dr.Read = True Then

                    ls_ClientID = dr("ClientID") & ""

                    ls_CliConID = dr("CliConID") & ""

                End If

            Catch ex As Exception
            Finally
                gp_CloseReader(dr)
            End Try

            If ddRetainerInvoiceFor.SelectedIndex = 2 Then

                ' Client mode passes the entry box's client ID rather than the one read from
                ' ClientContact.
                fp_GetClientAddress(txtProjectID.Text.Trim, ls_CliConID)
                fp_BindGrid(txtProjectID.Text.Trim)

            Else
                fp_GetClientAddress(ls_ClientID, ls_CliConID)
                Call fp_BindGrid(ls_ClientID)

            End If

            ' Clears the selection so that Page_PreRender does not reload an old row into the
            ' fresh editor.
            gridRI.SelectedIndex = -1


        End If

        lnkEmail.Visible = False
        lnkPrint.Visible = False

        lnkPayment.Visible = False


    End Sub

    ''' <summary>
    ''' Returns two parallel arrays: project IDs and their client IDs, for projects of the group in
    ''' the entry box whose status is not Hold, Completed or Inactive. Employee control is applied
    ''' as in fp_FillProjectID. On an error the caller's arrays stay unchanged.
    ''' </summary>
    Private Sub fp_GetProjectList(ByRef pProjectArray() As String, ByRef pClientArray() As String)

        Dim ls_sql As String
        Dim lds_Project As DataSet
        Dim ldt_Group As OleDbDataAdapter
        Dim ls_PGIDList, ls_ClientList As String
        Dim ii_pos As Integer
        Try


            lds_Project = New DataSet

            ls_sql = ""

            ls_sql = "SELECT ProjectID,ClientID "
            ls_sql &= "FROM Project "
            If Session("giRetainerInvoice_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ls_sql += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                ls_sql += "ON Project.ProjectID = EC.ControlID "

            End If

            ls_sql &= "WHERE ProjectID IN (SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & fp_SqlText(txtProjectID.Text.Trim) & "') AND " & _
                    " ProjectStatus <> 'Hold' " & _
                    " AND  ProjectStatus <> 'Completed' " & _
                    " AND  ProjectStatus <> 'Inactive';"


            ldt_Group = New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If Not lds_Project.Tables("Groups") Is Nothing Then
                lds_Project.Tables("Groups").Rows.Clear()
            End If
            ldt_Group.Fill(lds_Project, "Groups")

            ls_sql = ""
            ls_PGIDList = ""
            ls_ClientList = ""
            For ii_pos = 0 To lds_Project.Tables("Groups").Rows.Count - 1

                ' Both lists are built in the same row order, so index i of each array refers to
                ' the same project. An ID containing a comma would break that alignment. A null
                ' client becomes an empty entry.
                ls_sql += lds_Project.Tables("Groups").Rows(ii_pos).Item(0) & ","
                ls_ClientList += lds_Project.Tables("Groups").Rows(ii_pos).Item(1) & ","

            Next

            ' Removes the trailing comma so Split does not create a final empty element.
            If ls_sql.Trim.Length > 0 Then
                ls_sql = ls_sql.Trim.Substring(0, ls_sql.Trim.Length - 1)
            End If

            If ls_ClientList.Trim.Length > 0 Then
                ls_ClientList = ls_ClientList.Trim.Substring(0, ls_ClientList.Trim.Length - 1)
            End If

            pProjectArray = Split(ls_sql, ",")
            pClientArray = Split(ls_ClientList, ",")


        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns True, after showing an alert, when RetainerHistory already holds the typed invoice
    ''' number. It uses the same count test as fp_getRetainerInvNum.
    ''' </summary>
    Private Function ff_checkDuplicateRInvNum() As Boolean

        Dim ls_sql As String
        Dim lo_result As Object = Nothing

        ls_sql = "SELECT COUNT(TransactionInvNum) FROM RetainerHistory WHERE TransactionInvNum='" & fp_SqlText(txtInvoiceNo.Text.Trim) & "';"


        lo_result = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))

        If lo_result.ToString <> "" And lo_result.ToString <> "0" Then
            Alert.Show(" This Retainer Invoice No. has been already used. Please try another Retainer Invoice No. ", "", False, "", Me.Page.Title) ' Alerts
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Inserts one RetainerHistory row with a new GUID key. TransactionDate and InvoiceDate both
    ''' come from txtDate, and LastUpdated is UTC now. Date and GUID syntax follow the provider, as
    ''' in the update. A failed insert is swallowed, so the caller still logs and resets.
    ''' </summary>
    Private Sub fp_saveRetainerHistory(ByVal pProjectID As String, ByVal pClientID As String)

        Dim ls_Sql As String = ""

        Try

            ls_Sql = "INSERT INTO RetainerHistory (ProjectID, ClientID, "
            ls_Sql &= "TransactionMemo, TransactionInvBillAmt, TransactionInvNum, "
            ls_Sql &= "TransactionID, TransactionDate, InvoiceDate, LastUpdated"
            ls_Sql &= " ) VALUES ("

            ls_Sql &= "'" & fp_SqlText(pProjectID) & "', "
            ls_Sql &= "'" & fp_SqlText(pClientID) & "', "
            ls_Sql &= "'" & gf_CleanString(txtDescription.Text) & "', "
            ls_Sql &= gf_ConvertNumToUSDecimal(CStr(txtRetainerAmount.Text)) & ", "
            ls_Sql &= "'" & fp_SqlText(txtInvoiceNo.Text) & "', "

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_Sql &= " {guid {" & Guid.NewGuid.ToString & "}}, "
                ls_Sql &= "#" & MakeUSDATE(CDate(txtDate.Text)) & "#,"
                ls_Sql &= "#" & MakeUSDATE(CDate(txtDate.Text)) & "#,"
                ls_Sql &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"

            Else
                ls_Sql &= " '{" & Guid.NewGuid.ToString & "}', "
                ls_Sql &= "'" & MakeUSDATE(CDate(txtDate.Text)) & "',"
                ls_Sql &= "'" & MakeUSDATE(CDate(txtDate.Text)) & "',"
                ls_Sql &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"

            End If


            gf_ExecuteQuery(Session("cnGlobal"), ls_Sql)


        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal. For example a'b
    ''' becomes a''b, and Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal pValue As String) As String
        Return (pValue & "").Replace("'", "''")
    End Function
    ''' <summary>
    ''' Replaces the client wording in the address label and link with the custom client label from
    ''' Session.
    ''' </summary>
    Protected Sub fp_CustomLabel()

        'form custom labels
        lblAddress.Text = Session("Client_CustomLabel") & " Address:"
        lnkChangeClientAddress.Text = "Change " & Session("Client_CustomLabel") & " Address"

    End Sub
    ''' <summary>
    ''' Opens the payment page for the entered project, or for the client in the other modes,
    ''' passing the amount in the box. Nothing opens when the entry is blank. The selected and
    ''' unselected branches differ only in the window's top position.
    ''' </summary>
    Protected Sub lnkPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPayment.Click

        If txtProjectID.Text.Trim <> "" Then
            If gridRI.SelectedIndex <> -1 Then
                If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pProjectID=" & Server.UrlEncode(txtProjectID.Text.Trim) & _
                                                    "&pPayAmount=" & txtRetainerAmount.Text & _
                                                    "','Payment','status=0,top=200,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")

                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pClientID=" & Server.UrlEncode(txtProjectID.Text.Trim) & _
                                                    "&pPayAmount=" & txtRetainerAmount.Text & _
                                                    "','Payment','status=0,top=200,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")

                End If
            Else
                If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pProjectID=" & Server.UrlEncode(txtProjectID.Text.Trim) & _
                                                      "&pPayAmount=" & txtRetainerAmount.Text & _
                                                      "','Payment','status=0,top=10,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pClientID=" & Server.UrlEncode(txtProjectID.Text.Trim) & _
                                                      "&pPayAmount=" & txtRetainerAmount.Text & _
                                                      "','Payment','status=0,top=10,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Page closing is left to the client-side LogoutNavigator script.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")


    End Sub

    ''' <summary>
    ''' Each print link passes a report name. fpPrintRetainerInvoice turns it into a .rpt file name
    ''' under ReportsPath\Payment.
    ''' </summary>
    Protected Sub lnkRetainerInvoice1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoice1.Click
        Call fpPrintRetainerInvoice("Retainer Invoice")
    End Sub

    Protected Sub lnkRetainerInvoice2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoice2.Click
        Call fpPrintRetainerInvoice("Retainer Invoice with memo")
    End Sub

    Protected Sub lnkRetainerInvoice3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoice3.Click
        Call fpPrintRetainerInvoice("Retainer Invoice (Template-2)")
    End Sub

    ''' <summary>
    ''' Shared by the three email links. The clicked link's upper-cased ID picks the report name,
    ''' falling back to the plain retainer invoice.
    ''' </summary>
    Protected Sub lnkRetainerInvoiceEmail1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoiceEmail1.Click, lnkRetainerInvoiceEmail2.Click, lnkRetainerInvoiceEmail3.Click

        Dim lnk As LinkButton = CType(sender, LinkButton)

        Dim ls_RetainerInvPrint As String
        Dim ls_LinkID As String = lnk.ID.ToUpper

        If ls_LinkID = "LNKRETAINERINVOICEEMAIL1" Then
            ls_RetainerInvPrint = "Retainer Invoice"
        ElseIf ls_LinkID = "LNKRETAINERINVOICEEMAIL2" Then
            ls_RetainerInvPrint = "Retainer Invoice with memo"
        ElseIf ls_LinkID = "LNKRETAINERINVOICEEMAIL3" Then
            ls_RetainerInvPrint = "Retainer Invoice (Template-2)"
        Else
            ls_RetainerInvPrint = "Retainer Invoice"
        End If

        Call fpPrintRetainerInvoice(ls_RetainerInvPrint, True)

    End Sub

    ''' <summary>
    ''' Builds the report path, a record selection formula and three formula-field values from the
    ''' editor, then prints or emails the report. The selection matches the client shown in the
    ''' address and the invoice number in the box. An empty amount or date leaves that value
    ''' Nothing.
    ''' </summary>
    Private Sub fpPrintRetainerInvoice(ByVal retInvPrint As String, Optional ByVal pIsEmail As Boolean = False)
        'Purpose    : For printing Retainer Invoice 1
        'Parameters : Reports name
        'Returns    : none


        Dim ls_appPath As String
        Dim ls_formula As String
        Dim ls_Description As String

        ls_appPath = CStr(Session("ReportsPath")) & "\Payment\" & retInvPrint & ".rpt"

        ls_formula = ""
        ls_formula = "({Client.ClientID}='" & fp_SqlText(HiddenFieldClientID.Value) & "' AND " &
            "{RetainerHistory.TransactionInvNum}='" & fp_SqlText(txtInvoiceNo.Text) & "')"


        Dim lsa_formulaFields(2), lsa_formulaValues(2) As String
        lsa_formulaFields(0) = "retainer_amount_due"
        If txtRetainerAmount.Text <> "" Then
            ' The amount is wrapped as CCur("...") with any double quotes doubled, so the report
            ' receives it as a currency expression.
            lsa_formulaValues(0) = "CCur(""" & txtRetainerAmount.Text.Replace("""", """""") & """)"
        End If

        lsa_formulaFields(1) = "InvDate"
        If txtDate.Text <> "" Then
            ' The date is reformatted as Date(yyyy,MM,dd), independent of the culture used in
            ' txtDate.
            lsa_formulaValues(1) = "Date(" & Format(CDate(txtDate.Text), "yyyy,MM,dd") & ")"
        End If

        lsa_formulaFields(2) = "RetInvMemo"
        ls_Description = ""
        ls_Description = txtDescription.Text
        ' Line breaks are removed and single quotes doubled, so the memo fits on one line inside
        ' the single-quoted literal below.
        ls_Description = ls_Description.Replace(vbLf, "")
        ls_Description = ls_Description.Replace(vbCr, "")
        ls_Description = ls_Description.Replace(vbCrLf, "")
        ls_Description = ls_Description.Replace("'", "''")
        lsa_formulaValues(2) = "'" & ls_Description & "'"

        If Not pIsEmail Then
            gp_PrintReportWithFilters(ls_appPath, ls_formula, lsa_formulaFields, lsa_formulaValues)
        Else
            ' The field count passed is the array length, which is three.
            gp_PrintReportNET("EMAIL", ls_appPath, ls_formula, lsa_formulaFields.Length, lsa_formulaFields, lsa_formulaValues, "", True)
        End If

    End Sub
    ''' <summary>
    ''' A change of mode empties the entry box, reloads the lookup list for the new mode and then
    ''' resets the editor. fp_NewMode needs the list label and mode in place first.
    ''' </summary>
    Private Sub ddRetainerInvoiceFor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRetainerInvoiceFor.TextChanged
        txtProjectID.Text = ""
        fp_FillProjectID()
        fp_NewMode()

    End Sub

End Class
