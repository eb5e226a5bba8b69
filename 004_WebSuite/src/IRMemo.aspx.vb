Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Web.UI
Partial Public Class IRMemo
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Shows and edits the two memo fields of the invoice transaction whose ID is held in
    ''' Session("IR_TransID"). Page_Load checks the session and the user's permission, then on the
    ''' first request reads both memos, converting them with CRTF2Text. For a void invoice it reads
    ''' them from TransactionArchive and disables saving. For a joint invoice,
    ''' fp_HandleMemoForJointInvoices lists every transaction sharing the invoice number and reloads
    ''' the memos for the selected one through cmbProjectID_TextChanged. lnkSave_Click writes both
    ''' boxes back through fp_UpdateMemo, and every step uses the OleDbConnection kept in
    ''' Session("cnGlobal").
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The client attributes and sizes are set on every request, postbacks included, and before the
    ''' checks below, so they are in place even if a check ends the response.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LnkClose.Attributes.Add("href", "javascript:window.close()")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMemo2.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMemo.Style.Add("width", "416px")
        txtMemo2.Style.Add("width", "416px")
        txtMemo.Style.Add("height", "74px")
        txtMemo2.Style.Add("height", "56px")

        'Validate Session
        If Session("ID") <> Session.SessionID Then
            ' The session counts as valid only while Session("ID") equals the current SessionID.
            ' Otherwise the expiry message is written and Response.End stops all further
            ' processing.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Check User Permissions for Viewing this page
        If Session("AllowEditMemo_IR") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
            Exit Sub
        End If

        ' Memos are loaded only on the first request, so a postback (such as Save) keeps the text
        ' the user typed rather than reloading it from the database.
        If Not Page.IsPostBack Then
            If Session("IR_TransID") Is Nothing Then
                lblTop.Text = "No Invoice Selected for viewing Memo"
                lblTop.ForeColor = Color.Red
                Exit Sub
            End If

            Dim GetMemo As OleDbDataAdapter
            Dim DtSet As DataTable
            Dim StrSql, Memo As String

            DtSet = New DataTable
            Memo = ""
            StrSql = "SELECT TransactionTable.TransactionMemo, TransactionTable.TransactionMemo2 From TransactionTable WHERE "
            StrSql &= "TransactionTable.TransactionID IN ('" & Session("IR_TransID").ToString & "');"
            ' For a void invoice, every occurrence of TransactionTable in the query becomes
            ' TransactionArchive, giving for example "SELECT TransactionArchive.TransactionMemo
            ' ...". Saving is then disabled.
            If Session("IsVoidInv") Is Nothing = False AndAlso Session("IsVoidInv") = True Then
                StrSql = StrSql.Replace("TransactionTable", "TransactionArchive")
                lnkSave.Enabled = False
            End If
            GetMemo = New OleDbDataAdapter(StrSql, CType(Session("cnGlobal"), OleDbConnection))
            Try
                GetMemo.Fill(DtSet)
                If DtSet.Rows.Count > 0 Then
                    ' Appending "" turns a DBNull memo into an empty string, so the Length check
                    ' skips the conversion and the box stays blank.
                    Memo = DtSet.Rows(0).Item("TransactionMemo") & ""
                    If Memo.Length > 0 Then
                        txtMemo.Text = CRTF2Text(Memo)
                    End If
                    Memo = DtSet.Rows(0).Item("TransactionMemo2") & ""
                    If Memo.Length > 0 Then
                        txtMemo2.Text = CRTF2Text(Memo)
                    End If
                End If
                ' This runs after the memos above are filled, so for a joint invoice it replaces
                ' them with the memos of the first transaction in the project list.
                Call fp_HandleMemoForJointInvoices()
            Catch ex As Exception
                Response.Write("An Error Occurred while initializing page. <br>Error Details:<br>" & ex.Message)
                Exit Sub
            Finally
                ' The Finally block disposes the adapter and table even when the Catch exits
                ' early.
                GetMemo.Dispose()
                DtSet.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The project selector and its label follow Session("IR_IsJointInv"). This is called after
    ''' binding and after each memo reload.
    ''' </summary>
    Sub fp_ShowHideControls()
        If CBool(Session("IR_IsJointInv")) Then
            cmbProjectID.Visible = True
            lblProjectID.Visible = True
        Else
            cmbProjectID.Visible = False
            lblProjectID.Visible = False
        End If
    End Sub

    Private Sub fp_HandleMemoForJointInvoices()
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        If Session("IR_IsJointInv") IsNot Nothing AndAlso CBool(Session("IR_IsJointInv")) Then
            Dim StrInvoice As String
            Dim StrSql As String = ""
            StrSql = "SELECT MAX(TransactionTable.TransactionInvNum) From TransactionTable WHERE "
            ' The GUID literal syntax depends on gs_DataProvider. For an ID abc, "SQL" produces
            ' '{abc}' and any other provider produces {guid {abc}}.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                StrSql = StrSql & "  (TransactionTable.TransactionID IN ('{" & Session("IR_TransID").ToString & "}')); "
            Else
                StrSql = StrSql & "  (TransactionTable.TransactionID IN ({guid {" & Session("IR_TransID").ToString & "}})); "
            End If
            StrInvoice = gf_ExecuteQueryScalar(StrSql, Session("cnGlobal"))
            ' ProjectID is shown as the item text and TransactionID becomes the item value. That
            ' value is the GUID later read for loading and saving. The inner join keeps only
            ' transactions whose project exists.
            StrSql = "SELECT DISTINCT TransactionTable.ProjectID AS ID,TransactionTable.TransactionID AS NAME"
            StrSql &= " FROM TransactionTable INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE "
            StrSql &= "TransactionTable.TransactionInvNum  ='" & StrInvoice & "';"
            cmbProjectID.DataSource = gf_GetDataTable(Session("cnGlobal"), StrSql, 0, 0, 100, True)
            cmbProjectID.DataTextField = "ID"
            cmbProjectID.DataValueField = "NAME"
            cmbProjectID.DataBind()
            ' The first item is preselected, then the handler is called directly so the memos
            ' match it. With an empty list, SelectedValue is "" and New Guid throws, which the
            ' handler catches by clearing the boxes and disabling Save.
            If cmbProjectID.Items.Count > 0 Then cmbProjectID.Items(0).Selected = True
            fp_ShowHideControls()
            cmbProjectID_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub fp_UpdateMemo()
        Dim StrSql, PostValue, TransID As String
        If Session("IR_TransID") Is Nothing Then
            lblTop.Text = "No Invoice Selected for viewing Memo"
            lblTop.ForeColor = Color.Red
            Exit Sub
        End If
        ' OleDb parameters are positional. The Add calls below must follow the order of the ?
        ' marks (Memo, Memo2, TransID), and their names are ignored.
        StrSql = "UPDATE TransactionTable SET TransactionTable.TransactionMemo= ? ,TransactionTable.TransactionMemo2= ? "
        StrSql &= " WHERE  (TransactionTable.TransactionID = ?); "
        Try
            Dim cn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
            ' For a joint invoice the save targets the transaction chosen in the list, not the
            ' session ID.
            If CBool(Session("IR_IsJointInv")) Then
                TransID = cmbProjectID.SelectedItem.Value
            Else
                TransID = Session("IR_TransID").ToString
            End If
            Using UpdCmd As New OleDbCommand(StrSql, cn)
                ' Trimmed text that ends up empty is stored as DBNull rather than an empty string.
                PostValue = txtMemo.Text.Trim()
                If PostValue = "" Then
                    UpdCmd.Parameters.Add("@Memo", OleDbType.LongVarWChar).Value = DBNull.Value
                Else
                    UpdCmd.Parameters.Add("@Memo", OleDbType.LongVarWChar).Value = PostValue
                End If
                PostValue = txtMemo2.Text.Trim()
                If PostValue = "" Then
                    UpdCmd.Parameters.Add("@Memo2", OleDbType.LongVarWChar).Value = DBNull.Value
                Else
                    UpdCmd.Parameters.Add("@Memo2", OleDbType.LongVarWChar).Value = PostValue
                End If
                ' A value that is not a GUID makes New Guid throw. The Catch below shows that
                ' error in lblTop and no confirmation is registered.
                UpdCmd.Parameters.Add("@TransID", OleDbType.Guid).Value = New Guid(TransID)
                ' The shared connection is opened only if it was closed and is closed again
                ' afterwards, so a connection that was already open stays open.
                Dim WasClosed As Boolean = (cn.State = ConnectionState.Closed)
                If WasClosed Then cn.Open()
                Try
                    UpdCmd.ExecuteNonQuery()
                Finally
                    If WasClosed Then cn.Close()
                End Try
            End Using
            Page.ClientScript.RegisterClientScriptBlock(GetType(IRMemo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Memo Saved Successfully','MID'); </script>")
        Catch ex As Exception
            lblTop.Text = "An Error Occurred while saving Memo. Error Details: " & ex.Message
            lblTop.ForeColor = Color.Red
        End Try
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_UpdateMemo()
    End Sub

    ''' <summary>
    ''' This reloads both memos for the selected transaction. It also runs on list changes and
    ''' directly from fp_HandleMemoForJointInvoices with Nothing arguments.
    ''' </summary>
    Private Sub cmbProjectID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProjectID.TextChanged
        Try
            Dim StrSql As String
            Dim Memo As String = ""
            Dim dt As DataTable
            StrSql = "SELECT TransactionTable.TransactionMemo, TransactionTable.TransactionMemo2 From TransactionTable "
            StrSql = StrSql & " WHERE (TransactionTable.TransactionID = ?); "
            dt = New DataTable
            Using SelCmd As New OleDbCommand(StrSql, CType(Session("cnGlobal"), OleDbConnection))
                SelCmd.Parameters.Add("@TransID", OleDbType.Guid).Value = New Guid(cmbProjectID.SelectedValue.ToString)
                Using SelAdapter As New OleDbDataAdapter(SelCmd)
                    SelAdapter.Fill(dt)
                End Using
            End Using
            If dt.Rows.Count > 0 Then
                ' If CRTF2Text throws, the raw stored value is shown instead, so the memo still
                ' appears.
                Try
                    Memo = dt.Rows(0).Item("TransactionMemo") & ""
                    txtMemo.Text = CRTF2Text(Memo)
                Catch ex As Exception
                    txtMemo.Text = dt.Rows(0).Item("TransactionMemo") & ""
                End Try
                Try
                    Memo = dt.Rows(0).Item("TransactionMemo2") & ""
                    txtMemo2.Text = CRTF2Text(Memo)
                Catch ex As Exception
                    txtMemo2.Text = dt.Rows(0).Item("TransactionMemo2") & ""
                End Try
            End If
            ' Save is enabled unless Session("IsVoidInv") is True, the same rule Page_Load
            ' applies.
            lnkSave.Enabled = Not (Session("IsVoidInv") Is Nothing = False AndAlso Session("IsVoidInv") = True)
        Catch ex As Exception
            ' On any load failure both boxes are cleared and Save is disabled, so blank memos
            ' cannot be written back.
            txtMemo.Text = ""
            txtMemo2.Text = ""
            lnkSave.Enabled = False
            lblTop.Text = "An Error Occurred while loading Memo. Error Details: " & ex.Message
            lblTop.ForeColor = Color.Red
        End Try
        ' This runs after both success and failure, so selector visibility always follows the
        ' session flag.
        fp_ShowHideControls()
    End Sub
End Class
