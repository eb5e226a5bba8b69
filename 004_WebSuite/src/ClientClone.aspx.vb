' Copies one client record under a new client ID from a pop-up window. On first load the page
' builds a client lookup list and stores it in session for the autocomplete script on the source
' box. When security applies, that list is limited to clients the user can reach through their
' projects. Saving checks that the new ID is filled in and not already used, then reads the source
' row and copies it into a new row. The new row gets the new ID, a fresh UTC timestamp and cleared
' link columns, and is inserted through a command builder, after which the window closes and the
' opener is asked to refresh.
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI

Public Class ClientClone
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

#Region " User defined functions "

    Private Sub fp_MacSettings()
    End Sub

    Private Sub fp_ControlAttributes()
        ' The clone ID box accepts only letters and digits as typed, and the save link is blocked
        ' on the client while the source box is empty.
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkSaveClone.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientID')")
        ' Typing a '[' clears the box. Each key-up then queries the autocomplete engine against
        ' the session table that fp_FillClientID stores under cClientTableAjax, so that entry must
        ' exist before the user types.
        txtcClientID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/Proj_Engine.aspx?','cClientTableAjax',false);")
        txtcClientID.Attributes.Add("autocomplete", "off")
        txtcClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtcClientID')")
        ' The full-list request passes the session's skip-employee-control flag, so it follows the
        ' same filtering choice as fp_FillClientID.
        imgListCli.Attributes.Add("onclick", "javascript:GetFullList('txtBx=5&ReqObj=&CRul=True&reqtextbxName=txtcClientID&flts=False&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','divFullList','txtcClientID');")
    End Sub

    Private Sub fp_FillClientID()
        Dim stSQLStaff As String
        Try
            ' Each row becomes one string of ID, company, last name and first name joined by ' |.
            ' '. The SQL branch joins with + and coalesce so that a null name part does not null
            ' the whole string, while the other provider joins with &.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                stSQLStaff = "SELECT  Client.ClientID + ' |. ' + coalesce(ClientCompany,'')  + ' |. ' + coalesce(ClientLName,'')  + ' |. ' + coalesce(ClientFName,'') as ID "
            Else
                stSQLStaff = "SELECT  Client.ClientID & ' |. ' & ClientCompany  & ' |. ' & ClientLName  & ' |. ' & ClientFName as ID "
            End If

            stSQLStaff += " FROM CLIENT "
            ' Only non-supervisor users with security on and employee control not skipped are
            ' restricted. The joins keep clients that own a project listed for the user in
            ' EmployeeControl with ControlType 1, and DISTINCT stops a client repeating once per
            ' project.
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                stSQLStaff += " INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                stSQLStaff += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                stSQLStaff += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                stSQLStaff += "ON Project.ProjectID = EC2.ControlID) EC "
                stSQLStaff += "ON Client.ClientID = EC.ClientID "
            End If

            stSQLStaff += " ORDER BY Client.ClientID;"

            ' The result is capped by the session's MaximumRecords value and kept in session for
            ' the autocomplete calls.
            Dim dtMTable As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), stSQLStaff, 1, 10, Session("MaximumRecords"), True)
            Session("cClientTableAjax") = dtMTable
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Private Sub fp_CreateClone()
        Dim stSQL As String = String.Empty
        Dim MytblClone As DataTable
        Try
            ' Appending "" keeps the comparison a string test.
            If txtCloneID.Text.Trim & "" = "" Then
                Alert.Show("Clone to cannot be empty!", "", False, "", Page.Title)
                txtCloneID.Focus()
                Exit Sub
            End If

            ' The duplicate check shows its own alert, so this path only refocuses and returns.
            If ff_IsDuplicateClientID(txtCloneID.Text.Trim) Then
                txtCloneID.Focus()
                Exit Sub
            End If
            stSQL = "SELECT Client.* FROM Client WHERE ClientID=?;"
            Dim dtAdapter As New OleDbDataAdapter(stSQL, CType(Session("cnGlobal"), OleDbConnection))
            dtAdapter.SelectCommand.Parameters.AddWithValue("?", txtcClientID.Text)
            MytblClone = New DataTable
            ' The command builder derives the INSERT that Update runs from this SELECT.
            Dim cb As New OleDbCommandBuilder(dtAdapter)
            dtAdapter.Fill(MytblClone)
            Dim myRow As DataRow = MytblClone.NewRow
            ' Rows(0) throws when the source ID matches no row, and the catch below reports that
            ' case as a missing record. The copied values include the source ClientID, which is
            ' overwritten next.
            myRow.ItemArray = MytblClone.Rows(0).ItemArray
            myRow("ClientID") = txtCloneID.Text
            ' LastUpdated is stored in UTC, and the four link IDs are cleared so the clone does
            ' not share the source's external links.
            myRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            myRow("SBALinkID") = DBNull.Value
            myRow("PTLinkID") = DBNull.Value
            myRow("MYOBLinkID") = DBNull.Value
            myRow("QBLinkID") = DBNull.Value
            MytblClone.Rows.Add(myRow)
            ' Only the added row is pending, so Update sends a single insert and leaves the filled
            ' source row untouched.
            dtAdapter.Update(MytblClone)
            MytblClone = Nothing
            ' Closes the pop-up and asks the opener to refresh; any script error from the opener
            ' call is swallowed.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewCCloneID") = txtCloneID.Text.Trim
            ' Group tables are updated for the new ID only after the insert has succeeded.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text.Trim, "Client", Session("gs_DataProvider"), "")

            ' A failed log write must not turn a finished clone into a reported failure, so it is
            ' caught on its own.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Clone", myRow("ClientID"))
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' The source row is missing only when the table was filled and holds no row; any other
            ' failure, such as an insert the database refuses, is shown with its reason.
            If MytblClone IsNot Nothing AndAlso MytblClone.Rows.Count = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Status: Record used for Cloning is not available in the BillQuick Database. It may be deleted by another user.') </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','" & "Cloning the record failed." & "\n" & "Reason:" & "\n" & HttpUtility.JavaScriptStringEncode(ex.Message) & "'); </script>")
            End If
        Finally
            ' The clone box is cleared on every outcome, including the validation exits above,
            ' because Exit Sub still runs Finally.
            txtCloneID.Text = ""
        End Try
    End Sub

    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean
        ' Counts rows with the trimmed ID, with single quotes doubled inside the literal; any
        ' count above zero means the ID is taken.
        If (gf_ExecuteQueryScalar("SELECT Count(*) FROM Client WHERE ClientID='" & Replace(Trim(NewClientID), "'", "''") & "'", Session("cnGlobal"), "Double")) > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','You have entered a duplicate " & Session("Client_CustomLabel") & " ID." & Session("Client_CustomLabel") & " ID must be a unique value.'); </script>")
            Return True
        End If
        Return False
    End Function
#End Region

#Region " Control Events "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Session Time Out  Handles
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        Page.Title = Session("Client_CustomLabel") & "&nbsp;Clone"
        If Not Page.IsPostBack Then
            ' Both the new-ID box and the save link follow the add-new permission for clients.
            txtCloneID.Enabled = CBool(Session("AllowAddNew_Client"))
            lnkSaveClone.Enabled = CBool(Session("AllowAddNew_Client"))
            fp_MacSettings()
            fp_FillClientID()
            Try
                ' Pre-fills the source box with the client chosen on the calling page when one was
                ' stored.
                If Session("cClientID") <> "" Then
                    txtcClientID.Text = Session("cClientID")
                End If
            Catch ex As Exception

            End Try
        End If
        txtCloneID.Focus()
        fp_ControlAttributes()
    End Sub

    ''' <summary>
    ''' Drops the lookup table from session and closes the window from the server response.
    ''' </summary>
    Protected Sub RemoveAjaxTable()
        Session.Remove("cClientTableAjax")
        Response.Write("<script>window.close();</script>")
    End Sub
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCancel.Click
        ' The window closes on the client, so the server side only frees the session lookup table.
        Session.Remove("cClientTableAjax")
    End Sub
    Protected Sub lnkSaveClone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveClone.Click
        ' Repeats the empty-source check on the server in case the client-side check did not run.
        If txtcClientID.Text.Trim = "" Then
            Exit Sub
        Else
            fp_CreateClone()
        End If
    End Sub

#End Region

End Class
