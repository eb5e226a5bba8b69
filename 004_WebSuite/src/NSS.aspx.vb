''' <summary>
''' Manages named security profiles, stored as one EmpSecurityTemplate row per module under a
''' SettingName, for the user held in Session("SUser"). The page can list profiles, save the user's
''' current per-module settings as a profile, apply a profile to the user, or delete one. Page_Load
''' checks the session, binds the profile drop-down on first load and wires the client scripts; the
''' Save, Load and Delete links then run the matching routine. Each routine ends by rebinding the
''' list or closing the window. For module 0, an employee's text before the first "|" is kept, and
''' only the rest is taken from a profile.
''' </summary>
Public Class NSS
    Inherits System.Web.UI.Page

    Dim f_Reader As IDataReader = Nothing
    ''' <summary>
    ''' Page fields do not survive a postback, so Page_Load reloads this from Session("SUser") on
    ''' every request before any click handler reads it.
    ''' </summary>
    Dim f_user As String = String.Empty
    Dim fsTemp As String = String.Empty

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Kill the connectionin there is no valid session ID
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage("")
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The drop-down is bound only on first load; on a postback the list and its selection come
        ' back from view state, so the click handlers read what the user picked.
        If Not Page.IsPostBack Then
            'SetHelpAttributes
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Security_Profiles.htm',false)")
            f_user = CType(Session("SUser"), String)
            ' The text is appended, so it runs only on first load; lbl_three keeps its text
            ' through view state after that.
            lbl_three.Text += "  " + f_user

            fp_PopulateNSSCombo()
        Else
            f_user = CType(Session("SUser"), String)
        End If

        ' Runs on every request, so the client handlers are present whatever postback rendered the
        ' page.
        control_Attributes()

    End Sub


    ''' <summary>
    ''' Appending "" turns Nothing or DBNull into an empty string, then every single quote is
    ''' doubled for embedding in a quoted SQL literal; for example O'Brien becomes O''Brien.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal value As Object) As String
        Return CStr(value & "").Replace("'", "''")
    End Function


    Private Sub fp_PopulateCloneCombo()
        Dim ls_SQL As String = ""

        ' The provider string decides the concatenation syntax: "SQL" uses + and coalesce so a
        ' null name part gives '' rather than nulling the whole ID, while any other provider joins
        ' with &.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                ls_SQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
            Case Else
                ls_SQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End Select

        ls_SQL += " FROM Employee WHERE IsSub <>-1  "


        Session("EmpCloneData") = fp_GetDataTable(ls_SQL)

    End Sub


    ''' <summary>
    ''' Fills a new table from the session's global connection. If the fill throws, the exception is
    ''' swallowed and the function returns Nothing, so callers get Nothing instead of an error.
    ''' </summary>
    Private Function fp_GetDataTable(ByVal SQL As String) As DataTable

        Dim objDataAdapter As New OleDbDataAdapter(SQL, CType(Session("CnGlobal"), OleDbConnection))
        Dim objDatatable As New DataTable

        Try
            objDataAdapter.Fill(objDatatable)
            Return objDatatable

        Catch ex As Exception

        Finally
            objDataAdapter.Dispose()
            objDatatable.Dispose()

        End Try

    End Function


    Private Sub fp_SaveTemp()

        Dim dataAdapter As OleDbDataAdapter = Nothing
        Dim f_Reader As IDataReader = Nothing

        Dim str_SQL As String
        Dim builder As OleDbCommandBuilder
        Dim table1 As DataTable

        Dim b_All As Boolean


        Try

            ' A "1" comes from the Save link's onclick script, set when the typed name matches a
            ' listed profile and the user confirmed the replace. The old rows are deleted first so
            ' the inserts below do not add a second set under the same name.
            If hddOverwriteTemplate.Value = "1" Then
                str_SQL = "DELETE FROM EmpSecurityTemplate WHERE SettingName='" & fp_SqlText(txtTemplate.Text.Trim()) & "';"
                Call gf_ExecuteQueryScalar(str_SQL, CType(Session("cnGlobal"), OleDbConnection))
            End If

            str_SQL = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate"

            dataAdapter = New OleDbDataAdapter(str_SQL, CType(Session("CnGlobal"), OleDbConnection))
            table1 = New DataTable
            ' The command builder derives the INSERT from the SELECT * on the adapter, so the
            ' whole table is filled and new rows are added to it; Update then sends only the added
            ' rows.
            builder = New OleDbCommandBuilder(dataAdapter)
            b_All = False
            dataAdapter.Fill(table1)

            ' The comparison is case-insensitive through ToUpper; a missing query value leaves
            ' b_All False. The flag is passed straight to gf_GetSecuritySettings.
            If Not Request.QueryString("ddShowList") Is Nothing AndAlso Request.QueryString("ddShowList").ToUpper = "SECURITY PROFILES" Then
                b_All = True
            End If

            str_SQL = "SELECT DISTINCT ModuleId FROM SecurityTable;"
            f_Reader = gf_ExecuteReader(str_SQL, CType(Session("cnGlobal"), OleDbConnection))

            Dim li_app As Integer

            ' One profile row is built per distinct module in SecurityTable. A module whose
            ' settings for f_user come back empty gets no row, so the profile may hold fewer
            ' modules than exist.
            While f_Reader.Read
                li_app = CType(f_Reader("ModuleID"), Integer)

                Dim ls_Settings As String = gf_GetSecuritySettings(li_app, f_user, CType(Session("CnGlobal"), OleDbConnection), False, b_All)
                If ls_Settings = "" Then
                Else
                    Dim dRow As DataRow
                    dRow = table1.NewRow()
                    ' Columns are filled by position, in the order ModuleID, SettingName, Settings
                    ' and a UTC timestamp, so this relies on the column order of
                    ' EmpSecurityTemplate.
                    dRow(0) = f_Reader("ModuleID")
                    dRow(1) = txtTemplate.Text.Trim()
                    dRow(2) = ls_Settings
                    dRow(3) = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                    table1.Rows.Add(dRow)


                End If

            End While
            gp_CloseReader(f_Reader)

            dataAdapter.Update(table1)

            ' Rebinding makes the new name appear in the list before it is selected; setting
            ' SelectedValue first would target the old item list.
            fp_PopulateNSSCombo()
            cmdTemplate.SelectedValue = txtTemplate.Text.Trim

            'update Employees with this security profile
            If hddOverwriteTemplate.Value = "1" Then
                ' The stored value is the trimmed name three times joined by Chr(254), then
                ' Chr(251), then the same three-part group again; for "Sales" that is Sales,
                ' Chr(254), Sales, Chr(254), Sales, Chr(251), and so on.
                Session("Security_UpdateValues") = txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim
                Session("Security_UpdateValues") += Chr(251) & txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim

                ' Only on overwrite is the opening window told to refresh employees, through its
                ' UpdateEmployeeSecurity function. The name is JavaScript-string-encoded because
                ' it sits inside a quoted script argument.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> window.opener.UpdateEmployeeSecurity('SAVE_TEMPLATE','" & System.Web.HttpUtility.JavaScriptStringEncode(txtTemplate.Text.Trim) & "'); </script>")

            End If


        Catch exc As Exception
            gp_ExceptionHandler(exc, False, "")

        Finally

            If Not dataAdapter Is Nothing Then
                dataAdapter.Dispose()
            End If

            ' The finally block closes the reader again, so a reader left open by an exception
            ' inside the read loop is still closed.
            gp_CloseReader(f_Reader)

        End Try
    End Sub

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_SaveTemp()
    End Sub

    Sub control_Attributes()
        lnkClose.Attributes.Add("href", "javascript:window.close()")
        ' These two client handlers act on the template name as it is typed; the server still runs
        ' the name through fp_SqlText before building SQL.
        txtTemplate.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtTemplate.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' Save replaces a profile that the list holds only when the user agrees (hddOverwriteTemplate
        ' is 1, which fp_SaveTemp reads); each Save sets the field afresh.
        lnkSave.Attributes.Add("onclick", "javascript:var lo=document.getElementById('hddOverwriteTemplate'),ls=document.getElementById('txtTemplate').value.trim();" &
            "lo.value=[].some.call(document.getElementById('cmdTemplate').options,function(o){return o.value.toUpperCase()==ls.toUpperCase()})?'1':'0';" &
            "if(lo.value=='1'&&!confirm('The security profile `'+ls+'` already exists. Would you like to replace it?'))return false;")
    End Sub


    Private Sub fp_LoadSelectedSecurityProfile()
        ' SUPERVISOR, and a HOST-mode owner changing their own account, are refused: an alert and
        ' a logout script are registered and nothing is written.
        If f_user.ToString.ToUpper = "SUPERVISOR" Then
            Page.MaintainScrollPositionOnPostBack = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Security Profile','SUPERVISOR security cannot be changed.'); </script>")
            Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Logout Script", "<script language=Javascript> LogoutNavigator(); </script>")
            Exit Sub
        End If
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" AndAlso System.Web.HttpContext.Current.Session("IsOwner") = "-1" AndAlso f_user.ToString().ToUpper().ToUpper() = Session("gs_UserID").ToString().ToUpper() Then
            Page.MaintainScrollPositionOnPostBack = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('Security Profile','Owner account security cannot be changed.'); </script>")
            Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Logout Script", "<script language=Javascript> LogoutNavigator(); </script>")
            Exit Sub
        End If
        Dim l_security As String = String.Empty
        Dim l_FieldChanged As String = String.Empty
        Dim li_cnt As Integer
        Dim strSQL As String = ""
        Dim strEmp As String = ""
        Dim Split1() As String = Nothing
        Dim EmpData As New DataTable
        Dim dataAdapter As OleDbDataAdapter = Nothing

        Try
            'The code below is done to skip the user settings

            strSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = '" & fp_SqlText(f_user) & "';"
            ' Only the employee's module 0 prefix is kept. With "abc|x|y" stored, Split gives
            ' "abc" and strEmp becomes "abc|". With no row, the encrypted user id plus "|" takes
            ' its place.
            strEmp = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            If strEmp.Trim = "" Then
                strEmp = DoEncrypt(f_user) & "|"
            Else
                'we need to split the item
                Split1 = Split(strEmp, "|")
                strEmp = Split1(0) & "|"
            End If
            'end of getting the security name
            strSQL = "SELECT ModuleID, Settings FROM EmpSecurityTemplate WHERE SettingName='" & fp_SqlText(cmdTemplate.Text) & "';"
            dataAdapter = New OleDbDataAdapter(strSQL, CType(Session("CnGlobal"), OleDbConnection))
            dataAdapter.Fill(EmpData)

            'then we fix all the other values
            For li_cnt = 0 To EmpData.Rows.Count - 1
                ' For the module 0 template row, everything up to the first "|" is dropped and the
                ' user's prefix is put in front: "T|r1|r2" with prefix "abc|" gives "abc|r1|r2".
                ' If the row has no "|", IndexOf returns -1, so the whole string is kept.
                If CType(EmpData.Rows(li_cnt).Item(0), Short) = 0 Then
                    'We get security for USE NSS usage and get only the security info so we skip the user id bit
                    Dim l_secData As String = EmpData.Rows(li_cnt).Item(1) & ""
                    l_secData = l_secData.Substring(l_secData.IndexOf("|") + 1)
                    l_security = (strEmp) + (l_secData) + ""
                Else
                    l_security = EmpData.Rows(li_cnt).Item(1) & ""
                End If


                ' Other modules take the template settings unchanged. If no template rows match
                ' the chosen name, nothing is set here, but EmpNSS below is still updated.
                gf_setSecuritySettings(CType(EmpData.Rows(li_cnt).Item(0), Integer), f_user, l_security, l_FieldChanged)
            Next
            strSQL = String.Empty
            strSQL = "UPDATE Employee SET EmpNSS='" & fp_SqlText(cmdTemplate.Text.Trim) & "'"
            ' A "SQL" provider stores LastUpdated as a quoted ISO string; any other provider gets
            ' an unquoted decimal date. In both cases the value is the current UTC time.
            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                strSQL += ", LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                strSQL += ", LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            strSQL += " WHERE EmployeeID='" & fp_SqlText(f_user) & "';"
            gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), strSQL)


        Catch exc As Exception
            gp_ExceptionHandler(exc, False, "")

        Finally
            If Not dataAdapter Is Nothing Then
                dataAdapter.Dispose()
            End If
            dataAdapter = Nothing

            EmpData.Dispose()

            EmpData = Nothing


        End Try

        ' This sits outside the Try, so it runs even after a handled exception: it flags the
        ' refresh in session, closes the popup and asks the opener to refresh, ignoring a missing
        ' opener.
        Page.MaintainScrollPositionOnPostBack = False
        Session("SecurityRefreshedByNSS") = True
        Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

    End Sub


    Sub fp_deleteSecTempl()

        Dim strSQL As String
        Dim dataAdapter As OleDbDataAdapter
        Dim SecTempl As DataTable
        Dim UsersForTemp As DataTable
        Dim selectSettings As String
        Dim updateSettings As String
        Dim empSettings As String

        ' The comparison is case-insensitive. The standard profiles and an empty selection are
        ' refused with an alert before any database change is made.
        Select Case cmdTemplate.Text.Trim().ToUpper()
            Case "BILLING ONLY", "DEFAULT", "FULL ACCESS", "MANAGER LEVEL ACCESS", "PRINCIPAL", "TIME AND EXPENSE ONLY", "TIME ENTRY ONLY"
                Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Security Profile','Cannot delete the standard Security Template .'); </script>")

                Exit Sub
            Case String.Empty
                Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Security Profile','Please select a Security Template you want to delete.'); </script>")

                Exit Sub
        End Select
        SecTempl = New DataTable
        Dim StandardSec As String = "Default"

        Try

            ' The template rows go first; the employees still tagged with this name are then reset
            ' to the "Default" template's settings.
            strSQL = "DELETE FROM EmpSecurityTemplate WHERE SettingName='" & fp_SqlText(cmdTemplate.Text.Trim()) & "';"
            gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), strSQL)

            Dim usersSettings As String
            Dim l_security As String = String.Empty
            Dim l_FieldChanged As String = String.Empty
            empSettings = String.Empty
            usersSettings = String.Empty
            Dim li_cnt As Integer
            empSettings = ""
            Dim Split1() As String

            selectSettings = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName='" & StandardSec & "';"
            dataAdapter = New OleDbDataAdapter(selectSettings, CType(Session("cnGlobal"), OleDbConnection))
            dataAdapter.Fill(SecTempl)
            UsersForTemp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT EmployeeID FROM Employee WHERE EmpNSS = '" & fp_SqlText(cmdTemplate.Text.Trim) & "';", True)

            'get the values for each module
            For Each emp As DataRow In UsersForTemp.Rows
                'The code below is done to skip the user settings
                selectSettings = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = '" & fp_SqlText(emp(0)) & "'"
                empSettings = gf_ExecuteQueryScalar(selectSettings, CType(Session("cnGlobal"), OleDbConnection))
                If empSettings.Trim = "" Then
                    empSettings = DoEncrypt(emp(0).ToString()) & "|"
                Else
                    'we need to split the item
                    Split1 = Split(empSettings, "|")
                    empSettings = Split1(0) & "|"
                End If
                ' Each employee's settings are rebuilt per "Default" module with the same module 0
                ' prefix rule used on load. Only existing SecurityTable rows are changed, since
                ' this issues UPDATE and never INSERT.
                For li_cnt = 0 To SecTempl.Rows.Count - 1
                    If SecTempl.Rows(li_cnt).Item(0) = "0" Then
                        'We get security for USE NSS usage and get only the security info so we skip the user id bit
                        Dim l_secData As String = SecTempl.Rows(li_cnt).Item(1) & ""
                        l_secData = l_secData.Substring(l_secData.IndexOf("|") + 1)
                        usersSettings = (empSettings) + (l_secData) + ""
                    Else
                        usersSettings = SecTempl.Rows(li_cnt).Item(1) & ""
                    End If
                    updateSettings = String.Empty
                    updateSettings = "UPDATE SecurityTable SET Settings='" + fp_SqlText(usersSettings) + "' WHERE ModuleID=" & SecTempl.Rows(li_cnt).Item(0) & "  AND EmployeeID='" & fp_SqlText(emp(0)) & "';"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), updateSettings)
                Next
            Next

            'Now we need to update each employee that has this template as it's profile
            updateSettings = String.Empty
            ' This must run after the loop, because the loop finds affected employees by their old
            ' EmpNSS value; reassigning first would leave the loop with no rows.
            updateSettings = "UPDATE Employee SET EmpNSS='" & StandardSec & "' WHERE  EmpNSS='" & fp_SqlText(cmdTemplate.Text) & "';"
            gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), updateSettings)

            fp_PopulateNSSCombo()

        Catch exc As Exception
            gp_ExceptionHandler(exc, False, "")

        Finally
            dataAdapter = Nothing
            SecTempl.Dispose()
            SecTempl = Nothing

        End Try
    End Sub


    Sub fp_PopulateNSSCombo()
        Dim ls_SQL As String = ""
        Dim drRow As DataRow
        Dim dtTable As DataTable

        Try
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Both providers run the same query. "Billing and AP" is never listed, and
                    ' "Custom" is inserted at index 0 as the first item.
                    ls_SQL = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"
                Case Else
                    ls_SQL = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"
            End Select

            dtTable = fp_GetDataTable(ls_SQL)
            drRow = dtTable.NewRow
            drRow(0) = "Custom"

            dtTable.Rows.InsertAt(drRow, 0)
            ' The text and the value are both the profile name, so the SelectedValue assignments
            ' below and cmdTemplate.Text in the handlers work with names.
            cmdTemplate.DataSource = dtTable
            cmdTemplate.DataTextField = "myText"
            cmdTemplate.DataValueField = "myText"
            cmdTemplate.DataBind()

        Catch exc As Exception
            gp_ExceptionHandler(exc, False, "")
        End Try

        ' This second Try is separate, so a failed bind does not stop the selection step, and a
        ' selection failure leaves the bound list in place.
        Try
            ' SUPERVISOR always shows "Full Access", whatever is stored for it.
            If f_user.ToUpper.Trim = "SUPERVISOR" Then
                cmdTemplate.SelectedValue = "Full Access"
                Exit Sub
            End If
            ' In the "SECURITY PROFILES" list mode, f_user is taken as a profile name and selected
            ' directly; otherwise the employee's stored EmpNSS is selected. A value missing from
            ' the list makes the DropDownList throw, and the Catch below handles it.
            If Not Request.QueryString("ddShowList") Is Nothing AndAlso Request.QueryString("ddShowList").ToUpper = "SECURITY PROFILES" Then
                cmdTemplate.SelectedValue = f_user.Trim
                lbl_three.Text = "Selected Profile: " & f_user

            Else
                ls_SQL = "SELECT EmpNSS FROM Employee WHERE EmployeeID='" & fp_SqlText(f_user.Trim) & "'"

                Dim ls_profile As String = gf_ExecuteQueryScalar(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                cmdTemplate.SelectedValue = ls_profile

            End If

        Catch exc As Exception
            gp_ExceptionHandler(exc, False, "")
        End Try

    End Sub

    Protected Sub lnkDel_Click(sender As Object, e As EventArgs) Handles lnkDel.Click
        fp_deleteSecTempl()
    End Sub


    Protected Sub lnkLoad_Click(sender As Object, e As EventArgs) Handles lnkLoad.Click
        fp_LoadSelectedSecurityProfile()
    End Sub
End Class
