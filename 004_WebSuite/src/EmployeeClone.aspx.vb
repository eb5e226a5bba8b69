Imports System.Web.HttpContext

''' <summary>
''' Lets a user copy an existing employee record (the source) into a new employee with a new ID (the
''' target), then copy the group and security settings to the new ID. Page_Load checks the session,
''' caches the employee list for the client-side lookup, and may preset or lock the source box. The
''' save click runs fp_CreateClone. It validates the input and inserts a copy of the source row
''' through a data adapter. It then calls fp_SecuritySave, which picks one of three ways to write
''' SecurityTable rows based on the source's EmpNSS value. fp_AssignSecurityDefaults and the
''' template path both write each module row through ff_setSecuritySettings, which updates the row
''' if it exists and inserts it otherwise.
''' </summary>
Public Class EmployeeClone
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored ID does not match the current SessionID is treated as expired.
        ' The page writes the timeout message and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            ' The list is built only on the first load and kept in Session, so postbacks reuse the
            ' cached table.
            Call fp_PopulateCloneCombo()
            If Session("txtEmpID") <> "" Then
                ' The ID carried over in Session is used as the source only if that employee still
                ' exists. Otherwise the box is cleared.
                If CInt(gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID='" & Replace(Trim(Session("txtEmpID")), "'", "''") & "'", Session("cnGlobal"), "Double")) > 0 Then
                    Me.txtEmpClone.Text = Session("txtEmpID")
                Else
                    Me.txtEmpClone.Text = ""
                End If
            End If
        End If
        Me.txtCloneID.Focus()
        ' This runs on every load, postbacks included. A user without the read/update/delete-all
        ' right is always forced to clone their own record and cannot change the source.
        If Session("AllowReadUpdateDeleteAll_Emp") = False Then
            Me.txtEmpClone.Text = Session("gs_UserID")
            Me.txtEmpClone.Enabled = False
            Me.imgList.Enabled = False
        End If
        Call control_Attributes()
    End Sub

    Private Sub fp_PopulateCloneCombo()
        Dim strSQL As String
        ' The SQL provider joins strings with + and COALESCE, so a missing name does not blank the
        ' whole display text. Other providers use the & operator without that guard.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
        Else
            strSQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "

        End If

        ' Rows with IsSub = -1 are left out of the list.
        strSQL = strSQL & " FROM Employee WHERE IsSub <>-1  "
        ' The "EmpCloneData" Session key is the same name the onkeyup lookup passes in
        ' Page_PreRender. The ' |. ' separator matches the one given to gf_HideListBox.
        Session("EmpCloneData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call fp_CreateClone()
    End Sub

    ''' <summary>
    ''' Counts existing rows with the trimmed, quote-escaped ID. If any exist, it queues a modal
    ''' alert and returns True so the caller stops.
    ''' </summary>
    Private Function ff_IsDuplicateEmpID(ByVal NewEmpID As String) As Boolean
        Dim ln_EmpCount As Integer
        ln_EmpCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee WHERE EmployeeID='" & Replace(Trim(NewEmpID), "'", "''") & "'", Session("cnGlobal"), "Double")
        If ln_EmpCount > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','You have entered a duplicate " & Session("gs_Employee_CusLabels_0") & "  ID. " & Session("gs_Employee_CusLabels_0") & "  ID must be a unique value.'); </script>")
            Return True
        End If
        Return False
    End Function

    Private Sub fp_CreateClone()
        'This function clones the chosen record and creates a new record with the same information
        Dim NewEmpID As String

        Try

            ' The checks run in a fixed order: source present, target present, target not the
            ' reserved name, target not a duplicate, then the add permission. The first failure
            ' shows its message and stops.
            If String.Concat(Me.txtEmpClone.Text.Trim(), "") = "" Then
                Alert.Show("Invalid " & Session("gs_Employee_CusLabels_0") & " " & "ID.", "", False, "", Me.Page.Title)
                txtEmpClone.Focus()
                Exit Sub
            End If

            If String.Concat(Me.txtCloneID.Text.Trim(), "") = "" Then
                Alert.Show("Clone to cannot be empty!", "", False, "", Me.Page.Title)
                txtCloneID.Focus()
                Exit Sub
            End If
            ' The comparison is case-insensitive, so "supervisor" or "Supervisor" is also
            ' rejected.
            If Me.txtCloneID.Text.Trim().ToUpper() = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "", False, "", Me.Page.Title)
                txtCloneID.Focus()
                Exit Sub
            End If

            If ff_IsDuplicateEmpID(Trim(Me.txtCloneID.Text)) Then
                Exit Sub
            End If
            If Session("AllowAddNew_Emp") = False Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','You dont have security permission to Add New Employee.'); </script>")
                Exit Sub
            End If
            ' ----------Get clone material

            Dim sql As String
            NewEmpID = Me.txtEmpClone.Text
            sql = "SELECT Employee.* FROM Employee WHERE EmployeeID='" & Replace(NewEmpID, "'", "''") & "';"

            ' Create the data adapters and tables.
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, CType(Session("cnGlobal"), OleDbConnection))
            ' The command builder is tied to the adapter so that da.Update can generate the INSERT
            ' for the added row. Without it, Update has no insert command.
            Dim dt As DataTable = New DataTable()
            Dim cb As New OleDbCommandBuilder(da)
            da.Fill(dt)
            Dim NewRow As DataRow = dt.NewRow
            ' If the source ID matches no row, Rows(0) throws here. The outer Catch then reports
            ' the message in the alert.
            NewRow.ItemArray = dt.Rows(0).ItemArray
            NewRow("EmployeeID") = Me.txtCloneID.Text.Trim()
            ' The LoginID is derived from the new ID by gf_ValidateID, using a column width of 50.
            NewRow("LoginID") = gf_ValidateID("Employee", "LoginID", 50, String.Concat(Me.txtCloneID.Text.Trim(), ""), Session("cnGlobal"), True, Me.txtCloneID.Text.Trim())
            NewRow("BQUser") = False
            'When cloning the new employeee added in host cannot have online account,corresponding to its linkID               
            If (Current.Session.Item("Mode") = "HOST") Then
                NewRow("OnlineActID") = DBNull.Value
            End If
            ' The e-mail address and all four external link IDs are blanked, so the clone does not
            ' share these values with the source.
            NewRow("EmpEmail") = DBNull.Value
            NewRow("SBALinkID") = DBNull.Value
            NewRow("PTLinkID") = DBNull.Value
            NewRow("MYOBLinkID") = DBNull.Value
            NewRow("QBLinkID") = DBNull.Value
            dt.Rows.Add(NewRow)
            ' Only the newly added row is in the Added state, so Update writes just that one
            ' INSERT.
            da.Update(dt)
            da.Dispose()
            da = Nothing
            dt = Nothing
            cb.Dispose()
            cb = Nothing

            NewRow = Nothing
            ' Group membership and security are written only after the employee row exists. A
            ' failure in either step leaves the row in place and shows the failure alert.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Me.txtCloneID.Text.Trim(), "Employee", Session("gs_DataProvider"), "")
            '--------------------- Security Setup
            fp_SecuritySave(True, Me.txtCloneID.Text.Trim())
            ' On success, the page closes the popup and asks the opener to refresh. The try/catch
            ' in the script still closes the window if the opener has no RefreshOpener.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewECloneID") = Me.txtCloneID.Text.Trim()

            ' A failure to write the event log is swallowed so that it does not turn a successful
            ' clone into an error alert.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "Clone", Me.txtCloneID.Text)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' The exception text is JavaScript-encoded so that quotes or line breaks in it cannot
            ' end the alert string early.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','" & "Cloning the record failed." + ("\n") + "Reason:" + ("\n") & System.Web.HttpUtility.JavaScriptStringEncode(ex.Message.ToString()) + "'" + "); </script>")
        Finally
            ' This runs on every exit, including the early validation exits, so the target box is
            ' always emptied after a save attempt.
            Me.txtCloneID.Text = ""
        End Try
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Typing a '[' clears the box. Each keyup then requests matches from EmpVen_Engine against
        ' the cached "EmpCloneData" list.
        txtEmpClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsGeneral(this,event,'../TimeExpense/Script/EmpVen_Engine.aspx?','EmpCloneData',false);")
        txtEmpClone.Attributes.Add("autocomplete", "off")
        txtEmpClone.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpClone')")
    End Sub


    ''' <summary>
    ''' This is the handler wired to lnkSave by its Handles clause.
    ''' </summary>
    Protected Sub lnkSave_Click1(sender As Object, e As EventArgs) Handles lnkSave.Click
        Call fp_CreateClone()
    End Sub

    Sub control_Attributes()
        Me.imgList.Attributes.Add("onclick", "javascript:GetFullList('txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtEmpClone&flts=False','divFullList','txtEmpClone');")
        Me.txtCloneID.Attributes.Add("onblur", "javascript:CleanString(this)")
        Me.txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        Me.txtCloneID.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch',this.id,'EmployeeClone.aspx',' |. ');CleanString(this)")
        Me.lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub

    ''' <summary>
    ''' Writes default settings for module IDs 0 through 74, which is 75 rows. Each default is built
    ''' from the encrypted employee ID. The first failing module throws with its message, and rows
    ''' already written stay in place.
    ''' </summary>
    Private Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        Dim data As String
        Dim errMsg As String
        Dim counter As Integer
        data = String.Empty
        errMsg = String.Empty
        counter = 0

        Do
            data = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", counter)
            If ff_setSecuritySettings(counter, ls_EmpID, data, errMsg) <> 0 Then Throw New Exception(errMsg)
            counter = counter + 1
        Loop Until counter > 74

    End Sub
    ''' <summary>
    ''' Upserts one SecurityTable row for a module and employee. It returns 0 on success, or 1 with
    ''' the message and stack trace placed in strErrMsg.
    ''' </summary>
    Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        Dim strSQL As String = ""
        Dim stgInserSql As String = ""
        Dim strUpdSql As String = ""
        Dim rd As IDataReader = Nothing
        ' Settings are always stored with a trailing pipe. For example, "a|b" becomes "a|b|", and
        ' "a|b|" is left unchanged.
        If Not strSettings.EndsWith("|") Then
            strSettings += "|"
        End If
        strSQL = "SELECT * from SecurityTable WHERE ModuleID="
        strSQL = strSQL & moduleID
        strSQL = strSQL & " AND EmployeeId='" & Replace(EmpId, "'", "''") & "'"
        stgInserSql = "INSERT INTO SecurityTable(ModuleID,EmployeeID,Settings) values("
        stgInserSql = stgInserSql & moduleID & ",'"
        stgInserSql = stgInserSql & Replace(EmpId, "'", "''") & "','"
        stgInserSql = stgInserSql & Replace(strSettings, "'", "''") & "')"
        strUpdSql = "UPDATE SecurityTable set Settings='"
        strUpdSql = strUpdSql & Replace(strSettings, "'", "''") & "' WHERE EmployeeId='"
        strUpdSql = strUpdSql & Replace(EmpId, "'", "''") & "' AND ModuleID="
        strUpdSql = strUpdSql & moduleID & ""

        Try
            rd = gf_ExecuteReader(strSQL, Session("cnGlobal"))
            ' An existing row is updated. The reader is closed before the update runs on the same
            ' connection.
            If rd.Read Then

                gp_CloseReader(rd)
                Try
                    gf_ExecuteQuery(Current.Session.Item("cnGlobal"), strUpdSql)
                    Return 0
                Catch ex As Exception
                    strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
                    Return 1
                End Try
            End If
            gp_CloseReader(rd)
            Try
                gf_ExecuteQuery(Current.Session.Item("cnGlobal"), stgInserSql)
                Return 0
            Catch ex As Exception
                strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
                Return 1
            End Try
        Catch ex As Exception
            strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
            Return 1
        Finally
            gp_CloseReader(rd)
        End Try

    End Function

    Private Sub fp_SecuritySave(ByVal explicitlyUpdate As Boolean, ByVal EmpID As String)
        Dim stgUpdate As String = String.Empty
        Dim stgSecurityMode As String = String.Empty
        ' -------------------- Security Setup
        stgUpdate = "SELECT EmpNSS FROM Employee WHERE EmployeeID = '" & Replace(Me.txtEmpClone.Text, "'", "''") & "';"
        stgSecurityMode = gf_ExecuteQueryScalar(stgUpdate, Session("cnGlobal"))
        ' A source with an empty security mode gets no security rows for the clone.
        If stgSecurityMode = "" Then
            Exit Sub
        End If
        Select Case stgSecurityMode
            Case "Default", "" ' shouldn't be empty but just in case...
                Call fp_AssignSecurityDefaults(Me.txtCloneID.Text.Trim())
            Case "Custom"
                ' get the existing data from the source SecurityTable and save into the destination SecurityTable with Header filled in with destination employee's info (Start)
                Dim stgSource As String = String.Empty
                Dim stgDestination As String = String.Empty
                Try
                    stgSource = gf_GetSecuritySettings(enumSecurityModules.Header, Me.txtEmpClone.Text(), Session("cnGlobal"), False, False)
                    If stgSource.Trim() <> "" Then
                        ' Drops everything before the first pipe so that the new encrypted ID can
                        ' replace it. For example, "X|1|0" becomes "|1|0". A value with no pipe
                        ' makes Remove throw, which the handler below catches.
                        stgSource = stgSource.Remove(0, stgSource.IndexOf("|"))
                        stgDestination = DoEncrypt(Me.txtCloneID.Text.Trim()) & stgSource
                    End If
                    ' Only the Header module row is inserted here. If the source header was blank,
                    ' the clone gets an empty settings value.
                    stgUpdate = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values(" & enumSecurityModules.Header & ",'" & Replace(Me.txtCloneID.Text.Trim(), "'", "''") & "','" & Replace(stgDestination, "'", "''") & "')"
                    gf_ExecuteQuery(Session("cnGlobal"), stgUpdate)
                Catch Exp As Exception
                    gp_ExceptionHandler(Exp, True, "")
                End Try
                ' get the existing data from the source SecurityTable and save into the destination SecurityTable with Header filled in with destination employee's info (End)
            Case Else
                Dim stgModuleSecurity As String = String.Empty
                Dim strSetting As String = ""
                Dim dt As New DataTable
                Dim da As OleDbDataAdapter = Nothing
                Dim lnCount As Integer
                Dim lsSetting As String
                Try
                    stgUpdate = "SELECT Settings FROM SecurityTable WHERE ModuleID=" & enumSecurityModules.Header & " AND EmployeeID = '" & Replace(EmpID, "'", "''") & "'"
                    strSetting = gf_ExecuteQueryScalar(stgUpdate, Session("cnGlobal"))
                    ' The header prefix is the first pipe field of the employee's existing Header
                    ' row. For example, "K|a|b" gives "K|". If there is no row, the encrypted ID
                    ' followed by a pipe is used instead.
                    If strSetting.Trim() = "" Then
                        strSetting = DoEncrypt(EmpID) & "|"
                    Else
                        Dim ar As String() = Split(strSetting, "|")
                        strSetting = ar(0) & "|"
                    End If

                    'To get Templates Setting for each for each module
                    stgUpdate = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName='" & Replace(stgSecurityMode, "'", "''") & "';"
                    da = New OleDbDataAdapter(stgUpdate, CType(Session("cnGlobal"), OleDbConnection))
                    da.Fill(dt)
                    ' put security settings for each module from template into string to send to SecurityTable for updating
                    Dim strMsg As String = String.Empty
                    For lnCount = 0 To dt.Rows.Count - 1
                        ' For module 0, the template's own prefix is swapped for the employee's.
                        ' For example, with strSetting "K|" and template "T|x|y", the result is
                        ' "K|x|y".
                        If CShort(dt.Rows(lnCount)(0)) = 0 Then
                            lsSetting = dt.Rows(lnCount)(1) & ""
                            lsSetting = lsSetting.Substring(lsSetting.IndexOf("|") + 1)
                            stgModuleSecurity = strSetting & lsSetting & ""
                        Else
                            ' The row at index 1 gets "1|" appended when it is shorter than 24
                            ' characters. For example, a 20-character value becomes 22 characters.
                            If lnCount = 1 Then
                                stgModuleSecurity = dt.Rows(lnCount)(1) & ""
                                If stgModuleSecurity.Length < 3 * 8 Then
                                    stgModuleSecurity = stgModuleSecurity & "1" & "|"
                                End If
                            Else
                                stgModuleSecurity = dt.Rows(lnCount)(1) & ""
                            End If
                        End If
                        ' Each template row is written through the upsert. The first failure is
                        ' rethrown to fp_CreateClone, which shows it in the failure alert.
                        If ff_setSecuritySettings(dt.Rows(lnCount)(0), EmpID, stgModuleSecurity, strMsg) <> 0 Then Throw New Exception(strMsg)
                    Next
                Catch ex As Exception
                    Throw
                Finally
                    If da IsNot Nothing Then da.Dispose()
                    da = Nothing
                    dt.Dispose()
                    dt = Nothing
                End Try
        End Select
    End Sub

End Class
