Imports System.Data
Imports System.Web.UI
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.Configuration

Partial Public Class Groups
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the group list bound to the dropdown; fp_PopulateDD replaces it and also stores it in
    ''' Session("GrpsDtable"), and fp_CloneGroup uses its own local table instead.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' These four names are set only by fp_BindLst from the VWBY query string, and they are
    ''' instance fields, so they are empty again on each postback until fp_BindLst runs;
    ''' fp_CloneGroup builds its SQL from them.
    ''' </summary>
    Dim fs_DetailTable As String
    Dim fs_GID As String
    Dim fs_guidID As String
    Dim fs_ID As String

    ''' <summary>
    ''' Runs on every request: it checks the session, sets the title and list query, and reattaches
    ''' client script attributes. Security, list binding and dropdown filling happen only on the
    ''' first GET.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is expected to equal the current SessionID; any mismatch, including a
        ' missing value, writes the expiry message and ends the response so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'check the page title
        fp_CheckPageTitle()
        ' The first-load steps must stay in this order: fp_getUserSecurity fills the Groups_Allow*
        ' flags that fp_ImlementSecurities and fp_NewGroups read, and fp_PopulateDD needs the
        ' GSQLQ query that fp_CheckPageTitle has just stored.
        If Not Page.IsPostBack() Then
            ' Clears what a previous use of this page left in the session, so a stale parent page
            ' or form state is not reused.
            Session("FrmGroups") = Nothing
            Session("ParentPageGroups") = Nothing
            fp_getUserSecurity(Session("gs_UserID"))
            fp_ImlementSecurities()
            fp_BindLst()
            fp_PopulateDD(Session("GSQLQ"), "ORDER BY CGID;")
            Session("Grps_LastSortOrder") = "ASC"
            fp_NewGroups()

        End If
        fp_setControlAttributes()

    End Sub
    ''' <summary>
    ''' Maps the VWBY value to the detail table, group key column, row GUID column and member ID
    ''' column used when copying members from an existing group. An unknown or missing VWBY leaves
    ''' all four fields empty. Exceptions are swallowed.
    ''' </summary>
    Sub fp_BindLst()
        Try
            Dim fs_view As String
            fs_view = Request.QueryString("VWBY")
            Select Case fs_view

                Case "Client"
                    Session("ParentPageGroups") = "Client/ClientGroup.aspx"
                    fs_DetailTable = "ClientGroupDetail"
                    fs_GID = "CGID"
                    fs_guidID = "CGDetailID"
                    fs_ID = "ClientID"

                Case "Employee"
                    Session("ParentPageGroups") = "Employee/EmployeeGroup.aspx"
                    fs_DetailTable = "EmployeeGroupDetail"
                    fs_GID = "EGID"
                    fs_guidID = "EGDetailID"
                    fs_ID = "EmployeeID"

                ' Vendor groups are rows of EmployeeGroup with IsVendorGroup=-1 (see
                ' fp_CheckPageTitle), so their members are copied through the same
                ' EmployeeGroupDetail columns as employee groups.
                Case "Vendor"
                    Session("ParentPageGroups") = "Vendor/VendorGroup.aspx"
                    fs_DetailTable = "EmployeeGroupDetail"
                    fs_GID = "EGID"
                    fs_guidID = "EGDetailID"
                    fs_ID = "EmployeeID"

                Case "Project"
                    Session("ParentPageGroups") = "Project/ProjectGroup.aspx"
                    fs_DetailTable = "ProjectGroupDetail"
                    fs_GID = "PGID"
                    fs_guidID = "PGDetailID"
                    fs_ID = "ProjectID"

                Case "Activity"
                    Session("ParentPageGroups") = "Activity/ActivityGroup.aspx"
                    fs_DetailTable = "ActivityGroupDetail"
                    fs_GID = "AGID"
                    fs_guidID = "AGDetailID"
                    fs_ID = "ActivityID"

                Case "Expense"
                    Session("ParentPageGroups") = "ExpenseGroup.aspx"
                    fs_DetailTable = "ExpenseGroupDetail"
                    fs_GID = "XGID"
                    fs_guidID = "XGDetailID"
                    fs_ID = "ExpID"

            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Loads the group list with the given query and inserts a blank row at index 0, so the "based
    ''' on" dropdown starts with an empty choice rather than a real group. A failure is passed to
    ''' gp_ExceptionHandler and leaves the dropdown unbound.
    ''' </summary>
    Private Sub fp_PopulateDD(ByVal SSQL As String, Optional ByVal sortfield As String = "ORDER BY CGID;")
        Try
            dt = gf_GetDataTable(Session("cnGlobal"), SSQL, 0, 100, Session("MaximumRecords"), False)

            Dim NewRow As DataRow = dt.NewRow
            NewRow(0) = ""
            dt.Rows.InsertAt(NewRow, 0)
            Session("GrpsDtable") = dt
            ddBasedOnPrevGrps.DataSource = dt
            ddBasedOnPrevGrps.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Called on every load, after the postback check. The group ID box strips non-alphanumeric
    ''' keys as they are typed, and both text boxes are cleaned when they lose focus.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_group.htm',false);")

        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        txtGrpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtGrpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtGrpName.Attributes.Add("onblur", "javascript:CleanString(this)")


    End Sub
    ''' <summary>
    ''' Puts the form back into entry mode after the first load or a save. The Ok link follows the
    ''' AddNew permission even if fp_ImlementSecurities disabled it earlier.
    ''' </summary>
    Private Sub fp_NewGroups()
        txtGrpID.Enabled = True
        txtGrpID.Focus()
        lnkOk.Enabled = Session("Groups_AllowAddNew")

    End Sub
    ''' <summary>
    ''' Sets the page title and label from the session's custom label for the VWBY view. It also
    ''' stores in Session("GSQLQ") the query that fills the dropdown, whose GNAME column reads "ID
    ''' |. Name".
    ''' </summary>
    Sub fp_CheckPageTitle()
        Try
            txtGrpName.MaxLength = 35 ''For all the other sites the CGNAME maxLnegth is 35 
            ''It is changed to 50 for Activity
            Dim fs_view As String
            fs_view = Request.QueryString("VWBY")
            Select Case fs_view
                Case "Client"
                    Page.Title = Session("Client_CustomLabel") & " Groups"
                    lblTitle.Text = Session("Client_CustomLabel") & " Groups"
                    ' The SQL provider joins strings with +, and every other provider gets the
                    ' same query using the & operator. For example, group "A1" named "East"
                    ' becomes "A1 |. East" either way.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT CGID AS GID,CGID + ' |. ' + CGNAME AS GNAME,IsInActive from ClientGroup ;"
                    Else
                        Session("GSQLQ") = "SELECT CGID AS GID,CGID & "" |. ""  & CGNAME AS GNAME,IsInActive from ClientGroup ;"
                    End If
                Case "Employee"
                    Page.Title = Session("gs_Employee_CusLabels_0") & " Groups"
                    lblTitle.Text = Session("gs_Employee_CusLabels_0") & " Group"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' Employee and vendor groups share the EmployeeGroup table. They are split
                        ' by IsVendorGroup, 0 for employees and -1 for vendors, and these two
                        ' queries do not select IsInActive.
                        Session("GSQLQ") = "SELECT EGID AS GID, EGID + ' |. ' + EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=0;"
                    Else
                        Session("GSQLQ") = "SELECT EGID AS GID, EGID & "" |. ""  & EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=0;"
                    End If
                Case "Vendor"
                    Page.Title = Session("VNDRCustonLabel") & " Groups"
                    lblTitle.Text = Session("VNDRCustonLabel") & " Groups"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT EGID AS GID, EGID + ' |. ' + EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=-1;"
                    Else
                        Session("GSQLQ") = "SELECT EGID AS GID, EGID & "" |. ""  & EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=-1;"
                    End If
                Case "Project"
                    Page.Title = Session("gs_Project_CusLabels_0") & " Groups"
                    lblTitle.Text = Session("gs_Project_CusLabels_0") & " Groups"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT PGID AS GID, PGID + ' |. ' + PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                    Else
                        Session("GSQLQ") = "SELECT PGID AS GID, PGID & "" |. ""  & PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                    End If
                Case "Activity"
                    txtGrpName.MaxLength = 50
                    Page.Title = Session("Activity_CustomLabel") & " Groups"
                    lblTitle.Text = Session("Activity_CustomLabel") & " Groups"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT AGID AS GID, AGID + ' |. ' + AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                    Else
                        Session("GSQLQ") = "SELECT AGID AS GID, AGID & "" |. ""  & AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                    End If
                Case "Expense"
                    Page.Title = Session("EC_CustomLabel") & " Groups"
                    lblTitle.Text = Session("EC_CustomLabel") & " Groups"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT XGID AS GID,XGID + ' |. ' + XGNAME AS GNAME,IsInActive from ExpenseGroup ;"
                    Else
                        Session("GSQLQ") = "SELECT XGID AS GID,XGID & "" |. ""  & XGNAME AS GNAME,IsInActive from ExpenseGroup ;"
                    End If


            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' A user without read permission gets the permission message and the response ends. Without
    ''' add permission, the Ok link is disabled.
    ''' </summary>
    Private Sub fp_ImlementSecurities()

        If Session("Groups_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("Groups_AllowUpdate") = False Then

        End If

        If Session("Groups_AllowDelete") = False Then

        End If

        If Session("Groups_AllowAddNew") = False Then
            lnkOk.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Starts every Groups flag at True, then lets fp_GetSecurity lower read, update, delete and
    ''' add-new for the module picked by VWBY. An unrecognised view keeps all flags True.
    ''' </summary>
    Private Function fp_getUserSecurity(ByVal UID As String) As Boolean
        Session("Groups_AllowRead") = True
        Session("Groups_AllowUpdate") = True
        Session("Groups_AllowDelete") = True
        Session("Groups_AllowAddNew") = True
        Session("Groups_AllowPrint") = True
        Dim fs_view As String
        fs_view = Request.QueryString("VWBY")
        Select Case fs_view
            Case "Client"
                fp_GetSecurity(6, 4, 5, 6, 7)
            Case "Employee"
                fp_GetSecurity(9, 5, 6, 7, 8)
            Case "Vendor"
                fp_GetSecurity(29, 5, 6, 7, 8)
            Case "Project"
                fp_GetSecurity(16, 5, 6, 7, 8)

            Case "Activity"
                fp_GetSecurity(1, 5, 6, 7, 8)

            Case "Expense"
                fp_GetSecurity(21, 5, 6, 7, 8)

        End Select

    End Function
    ''' <summary>
    ''' Parses the user's security string for a module into a 21-slot array. It then clears each of
    ''' the four session flags whose slot holds 0, but only when security is switched on.
    ''' </summary>
    Public Sub fp_GetSecurity(ByVal ModID As Integer, ByVal SecBit1 As Int16, ByVal SecBit2 As Int16, ByVal SecBit3 As Int16, ByVal SecBit4 As Int16)
        ' SecBit is 1 smaller than the array position.
        Dim i As Int16
        Dim SecArrPos As Int16
        Dim UsSec(20) As Byte
        Dim SecStr As String

        'Load array with full permissions.
        For i = 0 To 20

            ' The string "1" converts implicitly to the byte 1, so any slot the security string
            ' does not reach means permitted.
            UsSec(i) = "1"
        Next

        SecStr = gf_GetSecuritySettings(ModID, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' A single Replace pass misses back-to-back empty fields because the matches do not
        ' overlap. For example, "1|||0" becomes "1|1||0" after one pass and "1|1|1|0" after two,
        ' so the call is chained.
        SecStr = SecStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") 'handles missing 0 bit.

        SecArrPos = 0
        ' Reads one character every two positions, which assumes single-digit values separated by
        ' "|". For example, "1|0|1" gives slots 0=1, 1=0, 2=1.
        For i = 0 To Len(Trim(SecStr)) - 1 Step 2

            Try
                ' Resets the slot to permitted first, so a non-numeric character that makes CByte
                ' fail below leaves the slot at 1. An index past 20 throws here and is ignored.
                UsSec(SecArrPos) = "1"
            Catch Exc As Exception
            End Try 'defaults when bit is not available.
            Try
                UsSec(SecArrPos) = CByte(SecStr.Substring(i, 1))
            Catch Exc As Exception
            End Try
            SecArrPos += 1

        Next

        ' With security off, the array is built but ignored and all four flags stay True.
        If Session("gb_SecurityOn") = True Then
            If UsSec(SecBit1) = 0 Then Session("Groups_AllowRead") = False
            If UsSec(SecBit2) = 0 Then Session("Groups_AllowUpdate") = False
            If UsSec(SecBit3) = 0 Then Session("Groups_AllowDelete") = False
            If UsSec(SecBit4) = 0 Then Session("Groups_AllowAddNew") = False
        End If

    End Sub
    ''' <summary>
    ''' Records which Session entry holds the group list for this view, then saves using two
    ''' queries. The first is an always-empty SELECT that gives the adapter the table's schema; the
    ''' second counts existing rows with the same ID, quotes doubled. Exceptions are swallowed.
    ''' </summary>
    Sub fp_ChkAndSaveRec()
        Try
            Dim fs_view As String
            fs_view = Request.QueryString("VWBY")
            Select Case fs_view
                Case "Client"
                    ViewState("GroupDataTableSessionName") = "ClientGroupDataTable"
                    fp_saveRecord("SELECT * FROM ClientGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ClientGroup WHERE CGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
                Case "Employee"
                    ViewState("GroupDataTableSessionName") = "EmployeeGroupDataTable"
                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "' and IsVendorGroup=0;")
                Case "Vendor"
                    ViewState("GroupDataTableSessionName") = "VendorGroupDataTable"
                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "' AND IsVendorGroup=-1;")
                Case "Project"
                    ViewState("GroupDataTableSessionName") = "ProjGroupData"
                    fp_saveRecord("SELECT * FROM ProjectGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ProjectGroup WHERE PGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
                Case "Activity"
                    ViewState("GroupDataTableSessionName") = "ActivityGroupDataTable"
                    fp_saveRecord("SELECT * FROM ActivityGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ActivityGroup WHERE AGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
                Case "Expense"
                    ViewState("GroupDataTableSessionName") = "ExpenseGroupDataTable"
                    fp_saveRecord("SELECT * FROM ExpenseGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ExpenseGroup WHERE XGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")

            End Select


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the new group row through a command-built adapter, then appends a matching display
    ''' row to the session group table. If the box is checked, it copies members from the chosen
    ''' group, refreshes the dropdown and logs the action. Any failure marks the save as failed and
    ''' clears the CG* session values.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        Try
            If Session("Groups_AllowAddNew") = False Then
                Exit Sub
            End If
            ' "ALL" and "ALL VENDORS" are refused without any message, in any letter case.
            If txtGrpID.Text.Trim.ToUpper = "ALL" Or txtGrpID.Text.Trim.ToUpper = "ALL VENDORS" Then
                Exit Sub
            End If
            ' On a duplicate, ff_IsDuplicateID has already queued the alert; the ID box is cleared
            ' so the user can type another.
            If ff_IsDuplicateID(SQLCount) Then
                txtGrpID.Text = ""
                txtGrpID.Focus()
                Exit Sub
            End If

            Dim oDaUser As OleDbDataAdapter = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
            Dim oDt As DataTable = New DataTable

            Dim cmdb As OleDbCommandBuilder = New OleDbCommandBuilder(oDaUser)

            Dim tmprow As DataRow

            oDaUser.Fill(oDt)

            Dim oRow As DataRow = oDt.NewRow
            Dim oDtGroup As DataTable
            ' A missing session table makes NewRow below throw before the database update, so
            ' nothing is inserted and the catch marks the save as failed.
            oDtGroup = Session(Me.ViewState("GroupDataTableSessionName"))

            tmprow = oDtGroup.NewRow

            Dim fsTxnDes As String = String.Empty


            ' Columns 0 and 1 are taken to be the ID and name by position, while the remaining
            ' columns are set by name.
            oRow(0) = txtGrpID.Text.Trim
            ' The display row mirrors the dropdown's "ID |. Name" text with the inactive flag
            ' added. For example, ID "A1" and name "East" give "A1 |. East |. 0".
            tmprow(0) = oRow(0) & " |. "

            Session("CGID") = txtGrpID.Text.Trim
            oRow(1) = gf_ValidateConstraints(txtGrpName.Text.Trim, "String")
            tmprow(0) += oRow(1) & " |. "
            tmprow(1) = oRow(1)
            Session("CGNAME") = txtGrpName.Text.Trim
            oRow("IsInActive") = 0
            tmprow(0) += oRow("IsInActive").ToString
            Session("CGIsInActive") = "0"
            If Request.QueryString("VWBY") = "Employee" Then
                oRow("IsVendorGroup") = 0
            ElseIf Request.QueryString("VWBY") = "Vendor" Then
                oRow("IsVendorGroup") = -1
            End If
            oRow("IncludesAll") = 0
            ' The last-updated time is stored in UTC.
            oRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            oDt.Rows.Add(oRow)


            ' Sends the single added row as an INSERT generated by the command builder.
            oDaUser.Update(oDt)
            ' Fills the detail-table fields again, because they are lost between requests and
            ' fp_CloneGroup needs them just below.
            fp_BindLst()
            ' The flag is set before cloning, and fp_CloneGroup handles its own errors, so a
            ' failed member copy still counts as a created group.
            Session("New GrpCreated") = "True"

            oDtGroup.Rows.InsertAt(tmprow, oDtGroup.Rows.Count)
            Session(Me.ViewState("GroupDataTableSessionName")) = oDtGroup

            If chkBasedOn.Checked Then
                fp_CloneGroup()
            End If

            fp_PopulateDD(Session("GSQLQ"), "ORDER BY CGID;")

            WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") & " Group", "New", txtGrpID.Text.Trim)
            fp_NewGroups()
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
            Session("New GrpCreated") = "False"
            Session("CGID") = ""
            Session("CGNAME") = ""
            Session("CGIsInActive") = ""
        End Try
    End Sub

    ''' <summary>
    ''' Runs the count query; any count above zero queues a client alert and returns True.
    ''' </summary>
    Private Function ff_IsDuplicateID(ByVal SQLcount As String) As Boolean
        Dim iCount As Integer
        iCount = gf_ExecuteQueryScalar(SQLcount, Session("cnGlobal"), "Double")

        If iCount > 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Grouping','Group already exists.'); </script>")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies every member row of the group chosen in the dropdown into the detail table under the
    ''' new group ID, giving each copied row a fresh GUID. It depends on fp_BindLst having set the
    ''' fs_* fields in this request.
    ''' </summary>
    Sub fp_CloneGroup()
        Dim cmd As IDataReader = Nothing
        Dim dt As New DataTable
        Dim NewRow As DataRow
        Dim oDa As OleDbDataAdapter
        Dim strSQL As String

        ' WHERE 1=3 matches no rows, so Fill returns only the schema the command builder needs for
        ' the inserts.
        oDa = New OleDbDataAdapter("SELECT * FROM " & fs_DetailTable & " WHERE 1=3;", CType(Session("CnGlobal"), OleDbConnection))

        Try

            Dim cmdb As OleDbCommandBuilder = New OleDbCommandBuilder(oDa)
            oDa.Fill(dt)

            strSQL = "SELECT * FROM " & fs_DetailTable
            strSQL &= " WHERE " & fs_GID & " = '" & ddBasedOnPrevGrps.SelectedValue.Replace("'", "''") & "';"

            cmd = gf_ExecuteReader(strSQL, Session("cnGlobal"))
            While cmd.Read
                NewRow = dt.NewRow
                NewRow(fs_guidID) = System.Guid.NewGuid
                NewRow(fs_GID) = txtGrpID.Text.Trim
                NewRow(fs_ID) = cmd.Item(fs_ID)
                dt.Rows.Add(NewRow)
            End While
            ' The reader is closed before Update so the inserts do not run while the read is still
            ' open on the shared connection.
            gp_CloseReader(cmd)
            oDa.Update(dt)
            oDa.Dispose()
            dt.Dispose()
        Catch Exc As Exception
            gp_ExceptionHandler(Exc, False, "")
        Finally
            gp_CloseReader(cmd)
        End Try

    End Sub


    ''' <summary>
    ''' Resets the created flag before saving so that only a successful save in this request closes
    ''' the window. On success, the page closes and asks the opener to refresh, ignoring errors if
    ''' the opener has no RefreshOpener.
    ''' </summary>
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click


        'To check if any value is entered in the Grp ID textBox
        If txtGrpID.Text.Trim <> "" Then
            Session("New GrpCreated") = "False"
            fp_ChkAndSaveRec()
            If Session("New GrpCreated") = "True" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            End If
        ElseIf txtGrpID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Grouping','Blank GroupID can not be saved.'); </script>")
        End If

    End Sub

End Class
