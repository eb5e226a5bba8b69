Imports System.Data.OleDb

' A client's contacts (Client/ClientContact.aspx) over the ClientContact table: Client_Edit's
' contact buttons open it on ?cliID=, Find on ?cliID=&CliConID=, the menu and Client_Edit's
' LnkContact with no client (all contacts), the project page with ?pIsCallingPage=ProjectEdit
' (Close goes back there). The list, New/Save, a row opened in the form for Update, Delete, and
' Clone, which opens ClientContactClone on the contact in the form (Session mClientID, CliConID).
Partial Public Class Client_ClientContact
    Inherits BasePage

    ''' <summary>
    ''' Runs on every request. A session ID that does not match Session("ID") writes the expiry
    ''' message and ends the response. Security is checked only on the first load; postbacks rely on
    ''' the page having been allowed once.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The label defaults to "Client Contact" when unset, and stays in Session because the page
        ' title and the Save and Update alerts all read it.
        Session("ClientCon_CustomLabel") = IIf(IsNothing(Session("ClientCon_CustomLabel")), "Client Contact", Session("ClientCon_CustomLabel") & "")
        Me.Page.Title = Session("ClientCon_CustomLabel")
        gp_AddGlobalClientVar(Me.Page)

        If Not Page.IsPostBack Then
            gf_GetClientSecurity(Session("gs_UserID").ToString, Me)
            If Session("AllowToUse_ClientCon") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' The return address is kept in ViewState only on the first load. Later postbacks have
            ' the page itself as referrer, so lnkClose_Click must use this stored value.
            If Request.QueryString("pIsCallingPage") = "ProjectEdit" AndAlso Request.UrlReferrer IsNot Nothing Then ViewState("ReturnUrl") = Request.UrlReferrer.ToString
            ' The client ID must be set before fp_BindGrid, which filters on this text box. A
            ' missing cliID gives an empty box and so lists every contact.
            txtClientID.Text = Request.QueryString("cliID") & ""
            fp_BindGrid()
            ' The form is cleared first because fp_ShowContact leaves it untouched when the
            ' CliConID in the query string matches no row.
            fp_NewContact()
            If Request.QueryString("CliConID") & "" <> "" Then fp_ShowContact(Request.QueryString("CliConID"))
        ElseIf (Request.Form("__EVENTTARGET") & "").StartsWith("cmdRefresh_Click") Then
            ' The clone window refreshes its opener.
            fp_BindGrid()
        End If
    End Sub

    ' The form's text boxes and the columns they hold.
    Private Function ff_TextFields() As Dictionary(Of String, TextBox)
        ' One map drives clearing in fp_NewContact, loading in fp_ShowContact and saving in
        ' fp_SaveRow, so a field added here is handled by all three. Every key must be a
        ' ClientContact column, or indexing the row throws.
        Return New Dictionary(Of String, TextBox) From {
            {"CliConFName", txtFName}, {"CliConLName", txtLName}, {"CliConMI", txtMI}, {"CliConSalt", txtSalutation},
            {"CliConTitle", txtTitle}, {"CliConCompany", txtCompany}, {"CliConDept", txtDept},
            {"CliConStreet", txtStreet}, {"CliConStreet2", txtStreet2}, {"CliConCity", txtCity},
            {"CliConState", txtState}, {"CliConZip", txtZip}, {"CliConCountry", txtCountry},
            {"CliConWPhone", txtWPhone}, {"CliConExt", txtExt}, {"CliConWFax", txtWFax},
            {"CliConHPhone", txtHPhone}, {"CliConHFax", txtHFax}, {"CliConMobile", txtMobile},
            {"CliConPager", txtPager}, {"CliConEmail", txtEmail},
            {"Other1", TxtOther1}, {"Other2", TxtOther2}, {"Other3", TxtOther3}}
    End Function

    ' The contacts of the client in txtClientID, or all contacts when it is empty.
    Private Sub fp_BindGrid()
        ' OleDb parameters are positional, so the same trimmed ID is added twice in order. With ""
        ' the second test is true and all rows return; with "C1" only rows whose ClientID is "C1"
        ' match.
        Dim lda As New OleDbDataAdapter("SELECT * FROM ClientContact WHERE ClientID = ? OR ? = '' ORDER BY CliConID;", CType(Session("cnGlobal"), OleDbConnection))
        lda.SelectCommand.Parameters.AddWithValue("@ClientID", txtClientID.Text.Trim)
        lda.SelectCommand.Parameters.AddWithValue("@AllClients", txtClientID.Text.Trim)
        Dim ldt As New DataTable
        lda.Fill(ldt)
        gridContact.DataSource = ldt
        gridContact.DataBind()
    End Sub

    Private Sub gridContact_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridContact.ItemDataBound
        ' Header, footer and pager items have no delete button, so FindControl would return
        ' Nothing for them.
        If e.Item.ItemType <> ListItemType.Item And e.Item.ItemType <> ListItemType.AlternatingItem Then Exit Sub
        Dim lnkDelete As LinkButton = CType(e.Item.FindControl("imgDeleteButton"), LinkButton)
        lnkDelete.Enabled = CBool(Session("AllowDelete_ClientCon"))
        ' The confirm returns false on Cancel, which stops the postback, so DeleteRow never
        ' reaches the server.
        lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
    End Sub

    Private Sub gridContact_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridContact.ItemCommand
        If e.CommandName = "SelectRow" Then
            fp_ShowContact(CStr(e.CommandArgument))
        ElseIf e.CommandName = "DeleteRow" Then
            ' The delete is logged only when gf_DeleteRecord returns 0. The grid is rebound and
            ' the form reset whatever the result.
            If gf_DeleteRecord(CStr(e.CommandArgument), "CliConID", "ClientContact", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection)) = 0 Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Client Contact", "Delete", CStr(e.CommandArgument))
            End If
            fp_BindGrid()
            fp_NewContact()
        End If
    End Sub

    ' The contact's row, through an adapter whose command builder writes it back.
    Private Function ff_ContactAdapter(ByVal psCliConID As String, ByVal pdt As DataTable) As OleDbDataAdapter
        Dim lda As New OleDbDataAdapter("SELECT * FROM ClientContact WHERE CliConID = ?;", CType(Session("cnGlobal"), OleDbConnection))
        lda.SelectCommand.Parameters.AddWithValue("@CliConID", psCliConID)
        ' The builder is not referenced again. It attaches to lda and supplies the INSERT and
        ' UPDATE commands that Update runs in fp_SaveRow.
        Dim lcb As New OleDbCommandBuilder(lda)
        ' A CliConID with no row leaves pdt empty. fp_SaveContact relies on this as its duplicate
        ' test, and fp_ShowContact and fp_UpdateContact treat it as nothing to do.
        lda.Fill(pdt)
        Return lda
    End Function

    Private Sub fp_NewContact()
        ' With no ID in ViewState, fp_UpdateContact exits at once. Update therefore works only
        ' after a contact has been shown.
        ViewState("CliConID") = Nothing
        txtCliConID.Text = ""
        ' The ID can be typed only for a new contact. A shown contact locks it, because Update
        ' writes the row named in ViewState.
        txtCliConID.Enabled = True
        For Each ltxt As TextBox In ff_TextFields().Values
            ltxt.Text = ""
        Next
        chkMain.Checked = False
        lnkSave.Enabled = CBool(Session("AllowAddNew_ClientCon"))
        lnkUpdate.Enabled = False
        lnkClone.Enabled = False
    End Sub

    Private Sub fp_ShowContact(ByVal psCliConID As String)
        Dim ldt As New DataTable
        ff_ContactAdapter(psCliConID, ldt)
        If ldt.Rows.Count = 0 Then Exit Sub
        Dim lrw As DataRow = ldt.Rows(0)
        ' ViewState holds the key across postbacks. Update reads it rather than the disabled text
        ' box.
        ViewState("CliConID") = lrw("CliConID") & ""
        txtCliConID.Text = lrw("CliConID") & ""
        txtCliConID.Enabled = False
        txtClientID.Text = lrw("ClientID") & ""
        For Each lkv As KeyValuePair(Of String, TextBox) In ff_TextFields()
            lkv.Value.Text = lrw(lkv.Key) & ""
        Next
        ' AndAlso stops CBool from being called on DBNull, and a null flag shows as unchecked.
        chkMain.Checked = Not IsDBNull(lrw("CliConMain")) AndAlso CBool(lrw("CliConMain"))
        lnkSave.Enabled = False
        lnkUpdate.Enabled = CBool(Session("AllowUpdate_ClientCon"))
        ' ClientContactClone copies this contact to the client given here.
        Session("CliConID") = ViewState("CliConID")
        ' These Session values are what the clone window reads. They are overwritten each time a
        ' contact is shown, so they name the last contact shown.
        Session("mClientID") = txtClientID.Text
        lnkClone.Enabled = CBool(Session("AllowAddNew_ClientCon"))
    End Sub

    ' The form's values into the contact's row; a main contact is the client's only one.
    Private Sub fp_SaveRow(ByVal pdt As DataTable, ByVal pda As OleDbDataAdapter, ByVal prw As DataRow)
        ' The client ID comes from the text box, so an update can move a contact to another
        ' client.
        prw("ClientID") = txtClientID.Text.Trim
        For Each lkv As KeyValuePair(Of String, TextBox) In ff_TextFields()
            prw(lkv.Key) = lkv.Value.Text.Trim
        Next
        ' A checked box is stored as -1 and an unchecked one as 0.
        prw("CliConMain") = If(chkMain.Checked, -1, 0)
        prw("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
        ' The builder's commands insert an Added row (from Save) or update a Modified row (from
        ' Update).
        pda.Update(pdt)
        If chkMain.Checked Then
            Dim oCn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
            ' This must run after Update so the saved row exists. For client C1 with contact A as
            ' main, saving B as main sets A's flag to 0, and B is spared by its CliConID.
            Using oCmd As New OleDbCommand("UPDATE ClientContact SET CliConMain = 0 WHERE ClientID = ? AND CliConID <> ?;", oCn)
                oCmd.Parameters.AddWithValue("@ClientID", txtClientID.Text.Trim)
                oCmd.Parameters.AddWithValue("@CliConID", prw("CliConID"))
                ' The shared session connection is opened only if it was closed, and closed again
                ' afterwards, so its earlier state is kept.
                Dim bWasClosed As Boolean = (oCn.State = ConnectionState.Closed)
                If bWasClosed Then oCn.Open()
                Try
                    oCmd.ExecuteNonQuery()
                Finally
                    If bWasClosed Then oCn.Close()
                End Try
            End Using
        End If
    End Sub

    Private Sub fp_SaveContact()
        If txtCliConID.Text.Trim = "" Or txtClientID.Text.Trim = "" Then
            Alert.Show(Session("Client_CustomLabel") & " ID and " & Session("ClientCon_CustomLabel") & " ID are required fields.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        Try
            Dim ldt As New DataTable
            ' Any row returned means the typed ID is taken. Otherwise the empty table and adapter
            ' are reused to insert the new row.
            Dim lda As OleDbDataAdapter = ff_ContactAdapter(txtCliConID.Text.Trim, ldt)
            If ldt.Rows.Count > 0 Then
                Alert.Show("You have entered a duplicate " & Session("ClientCon_CustomLabel") & " ID." & Session("ClientCon_CustomLabel") & " ID must be a unique value.", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            ' NewRow plus Rows.Add leaves the row Added, which makes Update issue an INSERT.
            Dim lrw As DataRow = ldt.NewRow
            lrw("CliConID") = txtCliConID.Text.Trim
            ldt.Rows.Add(lrw)
            fp_SaveRow(ldt, lda, lrw)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Client Contact", "New", txtCliConID.Text.Trim)
            fp_BindGrid()
            ' Reloading from the table switches the form to update mode with the stored, trimmed
            ' values.
            fp_ShowContact(txtCliConID.Text.Trim)
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub fp_UpdateContact()
        If ViewState("CliConID") & "" = "" Then Exit Sub
        If txtClientID.Text.Trim = "" Then
            Alert.Show(Session("Client_CustomLabel") & " ID and " & Session("ClientCon_CustomLabel") & " ID are required fields.", "", False, "", Me.Page.Title)
            Exit Sub
        End If
        Try
            Dim ldt As New DataTable
            Dim lda As OleDbDataAdapter = ff_ContactAdapter(CStr(ViewState("CliConID")), ldt)
            ' If the row was deleted since it was shown, nothing is saved and no message is given.
            If ldt.Rows.Count = 0 Then Exit Sub
            fp_SaveRow(ldt, lda, ldt.Rows(0))
            WriteToEventLogFile(Session("gs_UserID").ToString, "Client Contact", "Modify", CStr(ViewState("CliConID")))
            fp_BindGrid()
            fp_ShowContact(CStr(ViewState("CliConID")))
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewContact()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveContact()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateContact()
    End Sub

    ' Another client's contacts.
    Private Sub txtClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClientID.TextChanged
        ' Only the grid is rebound. The form keeps whatever contact it held.
        fp_BindGrid()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Response.Redirect with one argument ends the response, so the close script is reached
        ' only when no return address was stored.
        If ViewState("ReturnUrl") & "" <> "" Then Response.Redirect(CStr(ViewState("ReturnUrl")))
        ' Opened from a client's page it is a window of its own.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Close Window", "<script language=Javascript> LogoutNavigator(" & IIf(Request.QueryString("cliID") Is Nothing, "", "true") & "); </script>")
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after the click handlers, so Enabled already reflects this postback. The
        ' script returns false, so Clone opens the window without a postback, and the window reads
        ' the Session values set by fp_ShowContact.
        If lnkClone.Enabled Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContactClone.aspx','ClientContactClone','status=0,top=300,left=250,toolbar=0,height=250,scrollbars=0,resizable=0, width=437'); Nwnd.focus();return false;")
        End If
    End Sub

End Class
