' The page shows active clients in a grid of checkboxes and saves the ticked clients as a per-user
' filter setting. On the first request it checks the session, loads client permissions into
' session flags, and queries the clients. When security applies, that query keeps only clients
' linked to the user through projects; the page then binds the grid and re-ticks the saved
' clients. Saving and loading both find each row's checkbox by its generated name, and sorting
' rebuilds the same query before re-ticking. Closing either hands control back to the home page or
' opener, or redirects.
Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class filterPageClient
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration used by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Page Events "
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A session whose stored ID no longer matches the current session ID is treated as
        ' expired: the message is written and Response.End stops the request, so nothing below
        ' runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The grid is bound only on the first request; on postback it is rebuilt from view state,
        ' so the ticks the user posted are still there when the save handler reads them.
        If Page.IsPostBack = False Then
            ' Assign page title.
            Page.Title = Session("Client_CustomLabel") & " Filters"
            Label1.Text = Session("Client_CustomLabel") & " Filters"

            ' Must run before the query is built: it sets giClient_SkipEmployeeControl, which the
            ' join condition reads. It can also end the response when the user may not use
            ' clients.
            Call fp_GetClientSecurity(Session("gs_UserID").ToString())

            Dim dtClient As DataTable
            Dim sSQL As String
            ' With employee control active, security on and a user other than SUPERVISOR, the join
            ' keeps only clients owning a Project whose ProjectID is a ControlType 1 ControlID for
            ' this employee.
            sSQL = "SELECT Client.ClientID, ClientFName, ClientLName FROM Client "
            '-----------------------

            '-----------------------
            If CBool(Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                sSQL &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                sSQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ' Single quotes in the user ID are doubled so the literal stays closed, e.g. ab'c
                ' is sent as 'ab''c'.
                sSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                sSQL = sSQL & "ON Project.ProjectID = EC2.ControlID) EC "
                sSQL &= "ON Client.ClientID = EC.ClientID "
            End If
            ' Only active clients are listed, ordered by ClientID until the user sorts.
            sSQL = sSQL & "WHERE Status = 'Active' ORDER BY Client.ClientID;"

            dtClient = New DataTable
            dtClient.BeginLoadData()
            dtClient = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), True)
            gridClient.DataSource = dtClient
            dtClient.EndLoadData()

            gridClient.DataBind()
            ' Runs after DataBind because it reads the bound rows and their checkboxes.
            Call fp_LoadFilters()
            Label1.Text = Session("Client_CustomLabel").ToString + " Filters"
        End If

    End Sub

    ''' <summary>
    ''' Reads the user's CLIENT_FILTERS setting and ticks each row whose ID, taken from cell 1,
    ''' appears quoted in that text. The setting is keyed by the upper-cased user ID, as
    ''' fp_SaveFilters writes it.
    ''' </summary>
    Private Sub fp_LoadFilters()
        Dim i As Integer
        Dim sFilters As String
        Dim sID, sRowNum As String
        Dim grid As Web.UI.WebControls.CheckBox
        Dim iRowCount As Integer

        Dim sIndex As String = String.Empty

        iRowCount = gridClient.Items.Count()

        sFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))

        ' An empty setting leaves every checkbox unticked.
        If sFilters <> "" Then
            For i = 0 To iRowCount - 1
                sID = gridClient.Items(i).Cells(1).Text
                ' The saved setting is a quoted list such as 'C1','C2', and a row is checked when
                ' its quoted ID appears in that text.
                If sFilters.IndexOf("'" & sID & "'") >= 0 Then

                    ' Data row i has the naming container ctl(i+2), zero-padded to two digits. For
                    ' example, i = 3 gives gridClient$ctl05$chkClie and i = 8 gives
                    ' gridClient$ctl10$chkClie.
                    If i < 8 Then
                        sIndex = 0 & CStr(i + 2)
                        grid = CType(FindControl("gridClient$ctl" & sIndex & "$chkClie"), CheckBox)
                    Else
                        grid = CType(FindControl("gridClient$ctl" & i + 2 & "$chkClie"), CheckBox)
                    End If

                    ' If the generated name does not match a control, FindControl returns Nothing
                    ' and that row is left unticked.
                    If Not grid Is Nothing Then
                        grid.Checked = True
                    End If
                End If
            Next i
        End If
    End Sub

#End Region
#Region " Link/Button Events "

    'Save Button

    Private Sub lnkSaveClieFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveClieFilters.Click
        Call fp_SaveFilters()
    End Sub

    'Old code -starts

    Private Sub cmdSaveClieFilters_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Call fp_SaveFilters()
    End Sub


    ''' <summary>
    ''' Builds the quoted, comma-separated ID list that fp_LoadFilters searches, e.g. ticks on C1
    ''' and C3 give 'C1','C3'. It stores the list, shows a result label and keeps the label text in
    ''' the session.
    ''' </summary>
    Private Sub fp_SaveFilters()

        Try

            Dim i As Integer
            Dim sFilters As String
            Dim iRowCount As Integer
            Dim grid As CheckBox
            Dim sRowNum As String

            sFilters = String.Empty
            iRowCount = gridClient.Items.Count()
            sRowNum = String.Empty

            ' Uses the same ctl(i+2) naming rule as fp_LoadFilters, so both must change together
            ' if the grid layout changes.
            For i = 0 To iRowCount - 1
                If i < 8 Then
                    sRowNum = 0 & CStr(i + 2)
                    grid = CType(FindControl("gridClient$ctl" & sRowNum & "$chkClie"), CheckBox)
                Else
                    grid = CType(FindControl("gridClient$ctl" & i + 2 & "$chkClie"), CheckBox)
                End If

                If (Not grid Is Nothing) Then
                    If (grid.Checked = True) Then
                        sFilters = sFilters & "'" & gridClient.Items(i).Cells(1).Text & "',"
                    End If
                End If
            Next

            ' Only the trailing comma is removed. With nothing ticked, an empty string is written,
            ' which clears the saved filter.
            If sFilters <> "" Then
                sFilters = sFilters.TrimEnd(",")
            End If

            ' Written under the upper-cased user ID so that the read in fp_LoadFilters finds it.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_FILTERS", sFilters, True, Session("gs_UserID").ToUpper)

            Label2.Visible = True

            Dim iRandom As Integer
            ' Next is non-negative, so iRandom is 0 to 9 and the last colour argument ranges from
            ' 255 down to 165.
            iRandom = (New Random(Me.GetHashCode)).Next Mod 10
            Label2.ForeColor = Color.FromArgb(0, 0, 0, 255 - (iRandom * 10))

            Label2.Text = " " & "Changes Applied Successfully"

            Page.ClientScript.RegisterClientScriptBlock(GetType(filterPageClient), "Alert Message", "<script language=Javascript> window.status= 'Changes Applied Successfully.'; </script>")

        Catch ex As Exception
            Label2.Visible = True
            Label2.Text = " " & "Error Saving Data!" & ex.Message.ToString
            Page.ClientScript.RegisterClientScriptBlock(GetType(filterPageClient), "Alert Message", "<script language=Javascript> window.status= 'Error Saving Data!'; </script>")
        End Try

        ' This runs after the Try block, so the session keeps the label text for both success and
        ' failure.
        Session("showStatus") = "Client Filters:-" & Label2.Text


    End Sub

    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        Call fp_CloseFilterWindow()
    End Sub


    'Old code -starts

    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Call fp_CloseFilterWindow()
    End Sub


    ''' <summary>
    ''' Chooses one of three exits. From Home, it clears the flag and calls the page's
    ''' LogoutNavigator(false). With a ReturnURL, it redirects one folder up without ending the
    ''' response. Otherwise it records Control_ID for the opener, closes the window and asks the
    ''' opener to refresh.
    ''' </summary>
    Private Sub fp_CloseFilterWindow()

        Try
            MaintainScrollPositionOnPostBack = False
            If Session("FilterCalledFrom") = "Home" Then
                Session("FilterCalledFrom") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(filterPageClient), "1", "<script language=Javascript>  LogoutNavigator(false); </script>")
            ElseIf Session("ReturnURL") <> "" Then
                Response.Redirect("../" & Session("ReturnURL"), False)
            ElseIf Session("ReturnURL") = "" Then
                Session("FromFilterPage") = "True"
                ' A missing or empty Control_ID query value is stored as an empty string.
                If Request.QueryString("Control_ID") <> Nothing And Request.QueryString("Control_ID") <> "" Then
                    Session("Control_ID") = Request.QueryString("Control_ID")
                Else
                    Session("Control_ID") = ""
                End If

                Page.ClientScript.RegisterClientScriptBlock(GetType(filterPageClient), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")
            End If
        Catch ex As Exception
            ' On any error the hand-off flags are reset and the window is simply closed.
            Session("FromFilterPage") = "False"
            Session("Control_ID") = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(filterPageClient), "2", "<script language=Javascript>window.close();</script>")
        End Try

    End Sub

    ' Sort Grid

    Private Sub gridClient_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClient.SortCommand

        Dim dtClient As DataTable
        Dim sSortField As String

        ' The sort expression is appended into ORDER BY, so anything other than word characters
        ' makes the handler do nothing.
        If Not System.Text.RegularExpressions.Regex.IsMatch(e.SortExpression.ToString(), "^\w+$") Then
            Exit Sub
        End If

        ' Clicking the same column again flips the order, while a new column starts ascending. For
        ' example, ClientLName clicked twice gives "ClientLName ASC" and then "ClientLName DESC".
        If Session("fs_LastSortField") = e.SortExpression.ToString() Then
            If Session("fs_LastSortOrder") = "ASC" Then
                sSortField = e.SortExpression.ToString() & " DESC"
                Session("fs_LastSortOrder") = "DESC"
            Else
                sSortField = e.SortExpression.ToString() & " ASC"
                Session("fs_LastSortOrder") = "ASC"
            End If
        Else
            sSortField = e.SortExpression.ToString() & " ASC"
            Session("fs_LastSortOrder") = "ASC"
        End If
        Session("fs_LastSortField") = e.SortExpression.ToString()

        dtClient = New DataTable
        Dim sSQL As String
        sSQL = "SELECT Client.ClientID, ClientFName, ClientLName FROM Client "
        '-----------------------
        If CBool(Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
            sSQL &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
            sSQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
            sSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
            sSQL = sSQL & "ON Project.ProjectID = EC2.ControlID) EC "
            sSQL &= "ON Client.ClientID = EC.ClientID "
        End If
        ' The field is prefixed with "Client.", so the sort expression must name a column of
        ' Client.
        sSQL = sSQL & "WHERE Status = 'Active' ORDER BY Client." & sSortField & ";"

        dtClient = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), True)
        gridClient.DataSource = dtClient
        gridClient.DataBind()

        ' Rebinding creates fresh, unticked checkboxes, so the saved filter is re-applied and
        ' ticks not yet saved are replaced by the stored state.
        Call fp_LoadFilters()
    End Sub


    ''' <summary>
    ''' Header checkbox clicks call the client-side selectAllChk with the header's ClientID and the
    ''' same chkClie suffix and grid name that load and save rely on.
    ''' </summary>
    Private Sub gridClient_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClient.ItemDataBound

        Select Case e.Item.ItemType

            Case ListItemType.Header

                If Not e.Item.FindControl("chkHeader") Is Nothing Then

                    CType(e.Item.FindControl("chkHeader"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & CType(e.Item.FindControl("chkHeader"), CheckBox).ClientID & "','chkClie','gridClient',2);")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Sets every client permission flag to True, then narrows them for a secured user other than
    ''' SUPERVISOR. It reads a pipe-separated string of one-character values into btSecValues and
    ''' maps the slots onto session flags.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)

        Dim iRowPos As Short
        Dim sSecValues As String     ' Holds the User Settings as "1|1|"
        Dim btSecValues(16) As Byte         ' holds individual User settings as 0 or 1 in a Byte array
        Dim iOffSet As Short

        Try

            Session("AllowToUse_Client") = True
            Session("AllowUpdate_Client") = True
            Session("AllowDelete_Client") = True
            Session("AllowAddNew_Client") = True

            Session("AllowGroupToUse_Client") = True
            Session("AllowGroupUpdate_Client") = True
            Session("AllowGroupDelete_Client") = True

            Session("AllowAccessToAccTab_Client") = True
            Session("AllowAutoAddProject") = True
            Session("AllowClientHistory") = True
            Session("giClient_SkipEmployeeControl") = True

            Session("AllowToUse_ClientCon") = True
            Session("AllowUpdate_ClientCon") = True
            Session("AllowDelete_ClientCon") = True
            Session("AllowAddNew_ClientCon") = True


            ' All 17 slots start as 1, so a slot the string leaves out grants the permission.
            For iRowPos = 0 To 16
                btSecValues(iRowPos) = CByte("1")
            Next

            ' Get the Security Settings for this User & Object
            If (Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR") Then
                sSecValues = gf_GetSecuritySettings(SecurityModuleID.Client, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)

                ' An empty value between pipes counts as 1. Repeated passes handle runs of
                ' empties, since one pass turns "|||" into "|1||" and the next into "|1|1|".
                sSecValues = sSecValues.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' When the string starts with a pipe, Mid drops both the first and the last
                ' character, e.g. "|1|0|" becomes "1|0".
                If Left(sSecValues, 1) = "|" Then
                    sSecValues = Mid(sSecValues, 2, sSecValues.Length - 2)
                End If


                ' Stepping by 2 reads only the value characters: "1|0|1" gives slots 0, 1 and 2
                ' from positions 0, 2 and 4. iOffSet starts at 0.
                For iRowPos = 0 To Len(Trim(sSecValues)) - 1 Step 2

                    Try
                        btSecValues(iOffSet) = CByte("1")
                    Catch : End Try

                    Try
                        ' A non-digit character leaves the slot at 1. An offset past slot 16
                        ' throws, and the empty Catch ignores it.
                        btSecValues(iOffSet) = CByte(sSecValues.Substring(iRowPos, 1))
                    Catch : End Try

                    iOffSet = iOffSet + 1
                Next
                'Client Access Security
                If Not CBool(btSecValues(0)) Then
                    Session("AllowToUse_Client") = False
                End If
                ' Without use permission the page writes the message and ends the response here,
                ' before any other flag is read.
                If Session("AllowToUse_Client") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessageRoot)
                    Response.End()
                End If
                'Update Security
                If Not CBool(btSecValues(1)) Then
                    Session("AllowUpdate_Client") = False
                End If
                'Delete Security
                If Not CBool(btSecValues(2)) Then
                    Session("AllowDelete_Client") = False
                End If

                'Add New Client Security
                If Not CBool(btSecValues(3)) Then
                    Session("AllowAddNew_Client") = False
                End If

                'Allow to Use for Group Security
                If Not CBool(btSecValues(4)) Then
                    Session("AllowGroupToUse_Client") = False
                End If
                'Allow Update for Group Security
                If Not CBool(btSecValues(5)) Then
                    Session("AllowGroupUpdate_Client") = False
                End If
                'Allow Delete for Group Security
                If Not CBool(btSecValues(6)) Then
                    Session("AllowGroupDelete_Client") = False
                End If

                If Not CBool(btSecValues(12)) Then
                    Session("AllowAccessToAccTab_Client") = False
                End If

                If Not CBool(btSecValues(13)) Then
                    Session("AllowAutoAddProject") = False
                End If

                If Not CBool(btSecValues(14)) Then
                    Session("AllowClientHistory") = False
                End If
                ' LITE and BAS SKU's do not have restrictions
                If (TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE") Then
                    Session("giClient_SkipEmployeeControl") = True
                Else
                    ' Slot 15 set to 1 skips employee control; only a 0 there makes Page_Load and
                    ' the sort handler add the project join.
                    Session("giClient_SkipEmployeeControl") = CBool(btSecValues(15))
                End If

                If Not CBool(btSecValues(8)) Then
                    Session("AllowToUse_ClientCon") = False
                End If

                If Not CBool(btSecValues(9)) Then
                    Session("AllowUpdate_ClientCon") = False
                End If

                If Not CBool(btSecValues(10)) Then
                    Session("AllowDelete_ClientCon") = False
                End If

                If Not CBool(btSecValues(11)) Then
                    Session("AllowAddNew_ClientCon") = False
                End If

            End If

        Catch ex As Threading.ThreadAbortException
            ' Response.End raises ThreadAbortException. It is rethrown so that the general handler
            ' below does not treat a normal end as a failure.
            Throw
        Catch ex As Exception
            ' On any other error a secured user gets every flag set to False and the permission
            ' message. For other users the True defaults set above remain.
            If (Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR") Then
                Session("AllowToUse_Client") = False
                Session("AllowUpdate_Client") = False
                Session("AllowDelete_Client") = False
                Session("AllowAddNew_Client") = False

                Session("AllowGroupToUse_Client") = False
                Session("AllowGroupUpdate_Client") = False
                Session("AllowGroupDelete_Client") = False

                Session("AllowAccessToAccTab_Client") = False
                Session("AllowAutoAddProject") = False
                Session("AllowClientHistory") = False
                Session("giClient_SkipEmployeeControl") = False

                Session("AllowToUse_ClientCon") = False
                Session("AllowUpdate_ClientCon") = False
                Session("AllowDelete_ClientCon") = False
                Session("AllowAddNew_ClientCon") = False

                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If
        End Try

    End Sub
#End Region

End Class
