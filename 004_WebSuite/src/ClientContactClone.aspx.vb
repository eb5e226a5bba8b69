' Lets a user copy an existing client contact record under a new contact ID from a popup window.
' On first load the page checks the session, builds a combined ID/company/name list in session,
' prefills the source ID from session, and wires client-side script to the text boxes and links.
' Saving validates both IDs and rejects a new ID that already exists. It then reads the source row
' and adds a copy with the client, ID, main flag and timestamp replaced. On success the popup
' closes and asks its opener to refresh.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ClientContactClone
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private Sub fp_MacSettings()

    End Sub
    Private Sub fp_ControlAttributes()

        ' The clone ID box accepts only keys allowed by the client-side AlphaNumericOnly check,
        ' and Save is blocked client-side while the source ID box is empty.
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientConID')")

        ' Typing clears the box if it contains '[' before the client-side match list is requested,
        ' and browser autocomplete is turned off so it doesn't cover that list.
        txtcClientConID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        txtcClientConID.Attributes.Add("autocomplete", "off")
        txtcClientConID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientConID')")
        imgListCli.Attributes.Add("onclick", "javascript:GetFullList('txtBx=12&ReqObj=&CRul=True&reqtextbxName=txtcClientConID&flts=False','divFullList','txtcClientConID');")

    End Sub
    Private Sub fp_FillClientConID()
        Try
            Dim iStrSQL As String
            Dim oDt As DataTable
            ' On SQL providers '+' would make the whole string null if any column were null, so
            ' each optional column is wrapped in coalesce. For example, ID C1 with no company
            ' gives "C1 |.  |. Smith |. Ann". Other providers use '&' concatenation instead.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                iStrSQL = "SELECT  CliConID + ' |. ' + coalesce(CliConCompany,'')  + ' |. ' + coalesce(CliConLName,'')  + ' |. ' + coalesce(CliConFName,'') as ID "
            Else
                iStrSQL = "SELECT  CliConID & ' |. ' & CliConCompany  & ' |. ' & CliConLName  & ' |. ' & CliConFName as ID "
            End If
            iStrSQL += " FROM ClientContact ORDER BY CliConID;"
            ' Any failure here is swallowed, which leaves the session entry from an earlier load
            ' in place.
            oDt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), iStrSQL, 1, 10, CInt(Session("MaximumRecords")), True)
            Session("cClientConTableAjax") = oDt
        Catch ex As Exception
        Finally

        End Try
    End Sub
    Private Sub fp_CreateClone()
        Dim strSQL As String = String.Empty

        Try
            If txtcClientConID.Text.Trim & "" = "" Then
                Alert.Show("Invalid " & Session("ClientCon_CustomLabel") & " ID.", "", False, "", Me.Page.Title)
                txtcClientConID.Focus()
                Exit Sub
            End If
            If txtCloneID.Text.Trim & "" = "" Then
                Alert.Show("Clone to cannot be empty!", "", False, "", Me.Page.Title)
                txtCloneID.Focus()
                Exit Sub
            End If
            ' A clone ID containing a quote or a dot is refused silently, with focus returned but
            ' no message.
            If InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim = "" Then txtCloneID.Focus() : Exit Sub
            ' The duplicate check shows its own alert, so this line only needs to stop.
            If ff_IsDuplicateClientConID(txtCloneID.Text.Trim) Then txtCloneID.Focus() : Exit Sub

            strSQL = "SELECT ClientContact.* " &
                 "FROM ClientContact WHERE CliConID=?;"
            Dim mDataset As New DataTable
            Dim mDataAdapt = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            mDataAdapt.SelectCommand.Parameters.AddWithValue("@CliConID", txtcClientConID.Text)
            ' The command builder derives the INSERT from the SELECT's schema, which lets the
            ' Update call below write the added row.
            Dim mcmdbuilder = New OleDbCommandBuilder(mDataAdapt)
            mDataAdapt.Fill(mDataset)
            Dim dr As DataRow
            dr = mDataset.NewRow
            ' If the source ID matches no row, Rows(0) throws, and the Catch below reports the
            ' failure.
            dr.ItemArray = mDataset.Rows(0).ItemArray
            dr("ClientID") = Session("mClientID")
            dr("CliConID") = txtCloneID.Text.Trim
            ' A copy is never marked as the main contact, even when its source is.
            dr("CliConMain") = 0
            ' LastUpdated is stored as UTC converted from local server time.
            dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            mDataset.Rows.Add(dr)
            mDataAdapt.Update(mDataset)
            mDataset = Nothing
            ' The script closes the popup and asks the opener to refresh, ignoring any error if
            ' the opener lacks that function.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientContactClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewCCloneConID") = txtCloneID.Text.Trim

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientContactClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("ClientCon_CustomLabel") & "','Status: Clone not successfull!. ') </script>")
        Finally
            ' Finally also runs after each Exit Sub above, so the clone box is cleared even when
            ' validation fails.
            txtCloneID.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Returns True and queues an alert when the count is above zero; otherwise it falls through
    ''' and returns the Boolean default, False.
    ''' </summary>
    Private Function ff_IsDuplicateClientConID(ByVal NewCliConID As String) As Boolean
        Dim SqlQuery As String

        SqlQuery = "SELECT Count(*) FROM ClientContact WHERE CliConID=?;"
        Dim iCount As Double = 0
        Dim oCn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        Using oCmd As New OleDbCommand(SqlQuery, oCn)
            oCmd.Parameters.AddWithValue("@CliConID", Trim(NewCliConID))
            ' The connection is opened only when it was closed and is closed again afterward, so a
            ' shared open connection keeps its state.
            Dim bWasClosed As Boolean = (oCn.State = ConnectionState.Closed)
            If bWasClosed Then oCn.Open()
            Try
                Dim oResult As Object = oCmd.ExecuteScalar()
                If oResult IsNot Nothing AndAlso Not IsDBNull(oResult) Then iCount = Convert.ToDouble(oResult)
            Finally
                If bWasClosed Then oCn.Close()
            End Try
        End Using
        If iCount > 0 Then
            Me.Page.ClientScript.RegisterStartupScript(GetType(ClientContactClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("ClientCon_CustomLabel") & "','You have entered a duplicate " & Session("ClientCon_CustomLabel") & " ID." & Session("ClientCon_CustomLabel") & " ID must be a unique value.'); </script>")
            Return True
        End If
    End Function

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCancel.Click
        Session.Remove("cClientConTableAjax")

    End Sub
    Protected Sub RemoveAjaxTable()
        Session.Remove("cClientConTableAjax")
        Response.Write("<script>window.close();</script>")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If the session ID does not match the one recorded in session, the timeout message is
        ' written and the response ends.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Falls back to "Client Contact" when no custom label is set; this label is used in titles
        ' and alerts.
        Session("ClientCon_CustomLabel") = IIf(IsNothing(Session("ClientCon_CustomLabel")), "Client Contact", Session("ClientCon_CustomLabel") & "")
        Me.Page.Title = Session("ClientCon_CustomLabel")

        If Not Page.IsPostBack Then
            ' Without add-new rights, both the clone box and Save are disabled.
            txtCloneID.Enabled = CBool(Session("AllowAddNew_ClientCon"))
            lnkSave.Enabled = CBool(Session("AllowAddNew_ClientCon"))

            fp_MacSettings()
            fp_FillClientConID()
            Try
                ' A missing or unconvertible session value is ignored, leaving the source box
                ' empty.
                If Session("CliConID") <> "" Then
                    txtcClientConID.Text = CStr(Session("CliConID"))
                End If
            Catch ex As Exception
            End Try

        End If
        txtCloneID.Focus()
        ' Runs on every request, including postbacks.
        fp_ControlAttributes()
    End Sub


End Class
