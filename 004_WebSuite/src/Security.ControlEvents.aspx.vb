' Handles the events of a security page where a user picks an employee or profile name, sees its
' module rights in one grid and the access rights of the selected module in a second grid, then
' edits and saves them, changes passwords or saves the shown rights as a named template. Picking a
' name runs txtEmployee_TextChanged. It reads the stored settings, binds the module grid from f_DV
' (built by fp_CreateleftGrid), and fills the access grid through fp_CreateAccessSettings for the
' selected or first module. Selecting a module later refills the access grid the same way. Rights
' travel as pipe-separated strings whose empty fields are read as "1" before use. State shared
' across postbacks lives in Session: the sort order, the shown name in "SUser", the view mode, and
' a flag from the profile pop-up that makes PreRender replay the name selection.
#Region " Imports "

Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.IO.Path
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Web

#End Region

Partial Public Class Security
    Inherits System.Web.UI.Page

#Region " Tables and Fields "

#Region "Web Form Designer Generated Code"

#End Region

#End Region

#Region " ControlWrite "

    '***************************************************************
    '       Prepare the SQL to be executed *
    '*************************************************************** 

    '***************************************************************
    '       DataTable variable *
    '*************************************************************** 

    '***************************************************************
    '       DataView variable *
    '*************************************************************** 

#End Region

#Region "INITIALIZE CONTROLS"

    Protected Sub lnkChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkChange.Click
        ' The confirm handler added in AddControlAttributes writes the user's yes or no answer
        ' into HiddenField3 on the client before this postback arrives.
        Call fp_Change()
    End Sub 'lnkChange_Click


    Protected Sub grdAccessName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdAccessName.SelectedIndexChanged
        ' Colors the module row that is currently selected, using the same color value that
        ' GrdModule_ItemDataBound gives rows whose ID cell is "1".
        GrdModule.SelectedItem.BackColor = Color.FromArgb(0, 128, 128, 128)
    End Sub 'grdAccessName_SelectedIndexChanged

    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' NSS's Load stored a profile's rights for the shown name and posts the page back: after the
        ' postback's own events, the grids show the rights now stored for the selected module.
        If Page.IsPostBack AndAlso Session("SecurityRefreshedByNSS") = True Then
            ' The flag is cleared before the replay, so one refresh from the pop-up triggers at
            ' most one re-read of the grids. The handler is called with Nothing arguments because
            ' it does not read them.
            Session("SecurityRefreshedByNSS") = Nothing
            txtEmployee_TextChanged(Nothing, Nothing)
        End If

        ' Each keyup asks the client GetItems function to match the typed text against the list
        ' named 'SecManagerData'. cmdTemplateNameOk_Click reloads the Session value with that same
        ' key after a template is saved.
        txtEmployee.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'SecManagerData',true)")
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtEmployee.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmployee')")
        ' On the client, template names are cleaned on blur and limited to letters and digits on
        ' keypress. cmdTemplateNameOk_Click then checks them again on the server.
        txtTemplateName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtTemplateName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")


        ' Only users whose Session("AllowUpdate_Sec") is True get handlers on the profile and copy
        ' links. For anyone else those links keep whatever client behavior they already had.
        If Session("AllowUpdate_Sec") = True Then
            lnkReportSecurity.Attributes.Add("onclick", "javascript:return resetConfirm();")
            ' The profiles and copy pop-ups (NSS reads the shown name from Session("SUser") and the view from its query string).
            lnkNss.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../NSS.aspx?ddShowList=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(ddShowList.SelectedValue)) & "','NSS','status=0,top=200,left=250,toolbar=0,height=250,scrollbars=0,resizable=0,width=442');Nwnd.focus();return false;")
            ' Returning false from the handler stops the link from also posting the page back
            ' after the copy pop-up opens.
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('CopyTo.aspx','CopyTo','status=0,top=300,left=250,toolbar=0,height=250,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false;")
        End If
        ' Case is ignored here, so any casing of the supervisor name gets the alert instead of the
        ' report pop-up.
        If txtEmployee.Text.ToUpper() <> "SUPERVISOR" Then

            ' An empty selection counts as the profile view, so Session("IsViewByProfile") is True
            ' even before the list has a value.
            If ddShowList.SelectedValue = "" Or ddShowList.SelectedValue = "Security Profiles" Then
                Session("IsViewByProfile") = True
            Else
                Session("IsViewByProfile") = False
            End If
            ' Both query values are URL-encoded and then escaped for a JavaScript string literal.
            ' For example, the name "A B&C" is sent as "A+B%26C", so an ampersand cannot split the
            ' query string.
            lnkReportSecurity.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ReportList/ReportSecurity.aspx?VWBY=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtEmployee.Text.Trim())) & "&Label=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(ddShowList.SelectedItem.Text)) & "','ReportSecurity','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
        Else
            lnkReportSecurity.Attributes.Add("onclick", "JavaScript:alert('Report security for supervisor cannot be changed.'); ")
        End If

        ' This check runs after the one above, so in host mode an owner looking at their own user
        ' ID gets this alert whichever handler was set before. Session("gs_UserID") must be
        ' present, or ToString throws.
        If HttpContext.Current.Session("Mode") = "HOST" AndAlso HttpContext.Current.Session("IsOwner") = "-1" AndAlso txtEmployee.Text.Trim().ToUpper() = Session("gs_UserID").ToString().ToUpper() Then
            lnkReportSecurity.Attributes.Add("onclick", "JavaScript:alert('Report security for owner account cannot be changed.'); ")
        End If

        'Set Hidden Field 4 every time the page is executed
        HiddenField4.Value = 0

        If Request.Browser.Browser.ToString().ToUpper() <> "IE" AndAlso Not imgList.Enabled Then
            ' For browsers other than IE, a disabled image loses its client onClick handler, so
            ' clicking it does nothing on the client.
            imgList.Attributes.Remove("onClick")
        End If
    End Sub 'Page_PreRender


    ''' <summary>
    ''' The module check boxes set HiddenField4 to 1 on the client when clicked (see
    ''' GrdModule_ItemDataBound). PreRender and Unload both put it back to 0 on every request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        'Set Hidden Field 4 every time the page is executed
        HiddenField4.Value = 0
    End Sub

    ''' <summary>
    ''' Closing the template-name panel turns the main area back on and empties the name box, so the
    ''' next save starts from a blank name.
    ''' </summary>
    Private Sub cmdTemplateNameCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTemplateNameCancel.Click
        pnlTemplateName.Visible = False
        mainDiv.Enabled = True
        txtTemplateName.Text = ""
    End Sub

    Private Sub lnkTemplateNameCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTemplateNameCancel.Click
        ' The link and the image button share one cancel path. The handler ignores its arguments,
        ' so Nothing is passed.
        Call cmdTemplateNameCancel_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdTemplateNameOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTemplateNameOk.Click
        Dim Sql As String
        Dim templateName As String

        ' The reserved-name check uses the upper-cased, trimmed name, so "  default " matches
        ' "DEFAULT". The duplicate query below uses the typed case, trimmed, with single quotes
        ' doubled.
        templateName = txtTemplateName.Text.ToUpper().Trim()

        If templateName = "" Then
            ' A blank name does nothing and leaves the panel open for another try.
            Exit Sub
        End If
        If (templateName = "BILLING ONLY" OrElse templateName = "DEFAULT" OrElse templateName = "FULL ACCESS" OrElse templateName = "MANAGER LEVEL ACCESS" OrElse templateName = "PRINCIPAL" OrElse templateName = "TIME AND EXPENSE ONLY" OrElse templateName = "TIME ENTRY ONLY" OrElse templateName = "BILLING AND AP" OrElse templateName = "CUSTOM") Then

            ' Reserved names are rejected in any casing, and the panel stays open so the user can
            ' type a different name.
            Alert.Show("This is a reserved template name. Please use a different name.", "", False, "", Me.Page.Title)

        ElseIf gf_ExecuteQueryScalar("Select Count(*) From EmpSecurityTemplate WHERE SettingName='" & txtTemplateName.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal"), "") > 0 Then


            Alert.Show("Template with same name already exists. Please use a different name.", "", False, "", Me.Page.Title)

        Else
            ' After the save, the name list behind the keyup autocomplete is reloaded so the new
            ' template appears in it. 'Billing and AP' is left out of that list. The cancel path
            ' then hides the panel and clears the box.
            Call fp_SaveTemplate()
            Sql = "SELECT DISTINCT SettingName AS ID FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP' ORDER BY SettingName;"
            Session("SecManagerData") = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), Sql, True)
            Call cmdTemplateNameCancel_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub lnkTemplateNameOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTemplateNameOk.Click
        ' Shares the OK path with the image button; the arguments are not used.
        Call cmdTemplateNameOk_Click(Nothing, Nothing)
    End Sub

    Private Sub AddControlAttributes()

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/security.htm','false')")
        ' The value written is the confirm result, true or false. fp_changePassword puts
        ' HiddenField3 back to 0 and adds this same handler again when it finishes.
        lnkChange.Attributes.Add("onclick", "javascript:document.getElementById('HiddenField3').value=confirm('Are you sure you want to change the user password?' );")
    End Sub

    Private Sub ApplyToolTips()
        chkSecurity.ToolTip = "Is Security ON"
        lnkClone.ToolTip = "Click to Copy"
        lnkChange.ToolTip = "Click to Change the password"
        lnkSave.ToolTip = "Save Security Setting"
    End Sub

#Region " fp_changePassword "

    '*************************************************************************************************************
    ' Procedure:            fp_changePassword
    ' Description:          This procedure changes the password
    '*************************************************************************************************************

    Private Sub fp_changePassword(ByVal isSup As Boolean)
        Dim lo_DBCommand As OleDbCommand
        Dim lsPassword As String
        Dim lsRetype As String
        Dim Sql As String

        Dim ldrUser As DataRow()
        Dim liCnt As Int16

        Try
            lo_DBCommand = Nothing
            lsPassword = String.Empty
            lsRetype = String.Empty
            Sql = ""

            ' Both boxes are trimmed before use, so leading and trailing spaces never become part
            ' of the stored password or affect the match.
            lsPassword = txtPassword.Text.Trim
            lsRetype = txtReType.Text.Trim
            If txtPassword.Text.Trim = "" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('Security','Password cannot be blank. Please enter a valid password.'); </script>")

                txtPassword.Focus()
                ' Leaving here also skips the HiddenField3 reset that follows the Try block.
                Exit Sub
            End If

            ' When strong passwords are required, the client's strength result in
            ' hdnPasswordStrengthResult must read "STRONG" in any case. Otherwise both boxes are
            ' cleared and the method leaves without a message of its own.
            If ViewState("SetStrongPassword") IsNot Nothing AndAlso ViewState("SetStrongPassword") = True AndAlso hdnPasswordStrengthResult.Value.ToUpper() <> "STRONG" Then
                txtPassword.Text = ""
                txtReType.Text = ""
                txtPassword.Focus()
                Exit Sub
            End If

            ' Trimmed values are compared, so "abc " and "abc" match. On a mismatch only the
            ' password box is cleared; the retype box keeps its text.
            If lsPassword <> lsRetype Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>BRINOMEXShowModalAlert('Security','ReType password does not match the actual password. Please enter the password again.'); </script>")
                txtPassword.Text = ""
                txtPassword.Focus()
                Exit Sub
            End If

            If isSup = True Then
                ' The lookup is done in the cached f_dsSecurity table. If the supervisor row is
                ' missing there, nothing is written and no success message is shown.
                ldrUser = f_dsSecurity.Tables("Security").Select("EmployeeID='SUPERVISOR' and ModuleID=0")
                If ldrUser.Length > 0 Then
                    Dim lsStg As String = String.Empty

                    ' The supervisor row is rebuilt whole: the encrypted password, the 1 or 0 from
                    ' chkSecurity, then 73 fields of "1", each followed by "|". That makes 75
                    ' fields, shaped like "X|1|1|...|1|".
                    lsStg = DoEncrypt(lsPassword.Trim)
                    lsStg += "|"
                    If chkSecurity.Checked = True Then
                        lsStg += "1|"
                    Else
                        lsStg += "0|"
                    End If
                    '73 set to 1
                    For liCnt = 0 To 72
                        lsStg += "1|"
                    Next

                    f_sSQl = String.Empty
                    ' Single quotes in the settings are doubled so the string stays one SQL
                    ' literal.
                    f_sSQl = "UPDATE SecurityTable SET Settings='" & lsStg.Replace("'", "''") & "' "
                    ' LastUpdated is taken from the current UTC time. For the SQL provider it is
                    ' stored as quoted ISO text; for other providers it is stored as an unquoted
                    ' decimal date value.
                    If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                        f_sSQl = f_sSQl + ",LastUpdated = '" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) + "'"
                    Else
                        f_sSQl = f_sSQl + ",LastUpdated = " + gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
                    End If
                    f_sSQl = f_sSQl + " WHERE ModuleID=0 AND EmployeeID='" & txtEmployee.Text.ToUpper().Replace("'", "''") & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)
                    Call gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_SP_PWD_CHANGE", Today, False, "")
                End If
            Else
                ' The name is trimmed and upper-cased for the lookup, and its quotes are doubled
                ' for the DataTable Select filter.
                Dim lsEmp As String = txtEmployee.Text.Trim.ToUpper

                ldrUser = f_dsSecurity.Tables("Security").Select("EmployeeID='" & lsEmp.Replace("'", "''") & "' and ModuleID=0")
                If ldrUser.Length > 0 Then
                    Dim lsSettings As String = ldrUser(0)("Settings")
                    Dim larrSettings As String() = lsSettings.Split("|")
                    If larrSettings.Length > 0 Then
                        ' Only field 0, the password, is replaced. All other rights fields keep
                        ' their values and order.
                        larrSettings(0) = DoEncrypt(lsPassword)
                        lsSettings = String.Empty


                        Dim intCnt As Integer
                        ' Split on a string that ends in "|" leaves a final empty element, and the
                        ' loop skips that final empty element. For example, "A|1|0|" gives
                        ' {"A","1","0",""} and is rebuilt as "X|1|0|" with the new encrypted
                        ' password X. Empty fields before the end are written back as they are.
                        For intCnt = 0 To larrSettings.Length - 1
                            If intCnt = larrSettings.Length - 1 AndAlso larrSettings(intCnt) = "" Then
                                Exit For
                            End If
                            lsSettings += larrSettings(intCnt) & "|"
                        Next

                        f_sSQl = String.Empty
                        f_sSQl = "UPDATE SecurityTable SET Settings='" & lsSettings.Replace("'", "''") & "' "

                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                            f_sSQl = f_sSQl + ",LastUpdated = '" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) + "'"
                        Else
                            f_sSQl = f_sSQl + ",LastUpdated = " + gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
                        End If
                        f_sSQl = f_sSQl + " WHERE ModuleID=0 AND EmployeeID='" & txtEmployee.Text.ToUpper().Replace("'", "''") & "';"
                        gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)

                        ' The employee record's LastModifiedOn is updated as well. The SQL
                        ' provider gets a quoted date; other providers get a date literal between
                        ' # delimiters.
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                            f_sSQl = "UPDATE Employee SET LastModifiedOn='" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) + "' WHERE EmployeeID='" + txtEmployee.Text.Trim().Replace("'", "''") + "'"
                        Else
                            f_sSQl = "UPDATE Employee SET LastModifiedOn=#" + MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) + "# WHERE EmployeeID='" + txtEmployee.Text.Trim().Replace("'", "''") + "'"
                        End If

                        gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)

                    End If
                End If
            End If

            ' The success message depends on the row lookup alone. A name with no module-0 row in
            ' the cache finishes silently.
            If ldrUser.Length > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Confirmation Message", _
"<script language=Javascript> gf_DisplayUpdateAddMessage('Password changed successfully','MID'); </script>")
            End If

        Catch ex As Exception
            ' Any exception in the steps above shows one generic alert. The HiddenField3 reset
            ' after the Try block still runs in that case.
            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('ERROR.'); </script>")

        End Try

        '- Reset In hidden field
        HiddenField3.Value = 0
        lnkChange.Attributes.Add("onclick", "javascript:document.getElementById('HiddenField3').value=confirm('Are you sure you want to change the user password?' );")
    End Sub

#End Region

    ''' <summary>
    ''' Builds the module table from two ";"-separated lists, IDs and names, plus a "|"-separated
    ''' list of on/off flags. Item i of each list belongs to the same module, and the flags default
    ''' to all "1".
    ''' </summary>
    Private Sub fp_CreateleftGrid(ByVal pModIDs As String, ByVal pModules As String, Optional ByVal pSettingValue As String = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1")
        Dim ldrModule As DataRow
        Dim intModCnt As Integer
        Dim larrModIds As String()
        Dim larrModules As String()
        Dim larrModSetting As String()
        Try

            ' Short settings are padded with "1|" until they reach at least 148 characters, so
            ' modules beyond the stored fields count as on. For example, a 145-character string
            ' gets two "1|" pairs and ends at 149. A Nothing value skips the padding and then
            ' fails at Split; the empty Catch leaves f_DtModule and f_DV as they were.
            If Not pSettingValue Is Nothing AndAlso pSettingValue.Length < 148 Then
                Do Until pSettingValue.Length >= 148
                    pSettingValue += "1|"
                Loop
            End If


            larrModIds = pModIDs.Split(";")
            larrModules = pModules.Split(";")
            larrModSetting = pSettingValue.Split("|")

            f_DtModule.Rows.Clear()
            For intModCnt = 0 To larrModIds.Length - 1
                ldrModule = f_DtModule.NewRow()
                ldrModule(0) = larrModIds(intModCnt)
                ldrModule(1) = larrModules(intModCnt)
                ' CBool turns "1" into True and "0" into False. A field that is neither a number
                ' nor True/False throws, and the empty Catch keeps only the rows added so far.
                ldrModule(2) = CBool(larrModSetting(intModCnt))
                f_DtModule.Rows.Add(ldrModule)
            Next

            ' For the supervisor, f_DV is not rebuilt here and keeps its previous view.
            ' Session("fs_SecSortOrder") must be set; any value other than "ASC" sorts by name
            ' descending.
            If txtEmployee.Text.Trim <> "SUPERVISOR" Then
                If Not f_DV Is Nothing Then
                    f_DV = Nothing
                End If
                f_DV = f_DtModule.DefaultView
                If Session("fs_SecSortOrder").ToString().Trim() = "ASC" Then
                    f_DV.Sort = "MODNAME ASC "
                Else
                    f_DV.Sort = "MODNAME DESC "
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs when the name box changes, and also when PreRender replays it after the profile pop-up
    ''' reloads stored rights.
    ''' </summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmployee.TextChanged
        Dim lsSettings As String

        If txtEmployee.Text <> "SUPERVISOR" Then
            chkSecurity.Style.Add("display", "none")
            ' The grids that the supervisor's view locks (below) open again for another employee.
            GrdModule.Enabled = True
            grdAccessName.Enabled = True
            chkSelect.Enabled = True
        End If
        ' The module grid shows the chosen name's module rights, as the list's load binds them.
        fp_ReadShownSettings(True)
        ' When f_DV is Nothing, the module grid keeps its earlier binding and rows.
        If Not f_DV Is Nothing Then
            GrdModule.DataSource = f_DV
            GrdModule.DataBind()
        End If

        If txtEmployee.Text.ToUpper() = "SUPERVISOR" Then
            GrdModule.Enabled = False
            grdAccessName.Enabled = False
            chkSelect.Enabled = False
            chkSecurity.Style.Add("display", "inline-block")

            Dim lsSupSettings As String = String.Empty
            ' Reads the supervisor's module-0 settings, turns empty fields into "1", then removes
            ' everything up to the first "|". For example, "X|0|1|" becomes "0|1|", so the string
            ' starts at the security flag.
            lsSupSettings = gf_GetSecuritySettings(0, txtEmployee.Text.Trim, Session("cnGlobal"), False, False)
            lsSupSettings = lsSupSettings.Replace("||", "|1|").Replace("| |", "|1|").Replace("|  |", "|1|")
            lsSupSettings = lsSupSettings.Remove(0, lsSupSettings.IndexOf("|") + 1)

            ' The check box is reloaded from storage only when HiddenField1 is not 1. When it is
            ' 1, what the user has on screen is kept.
            If txtEmployee.Text = "SUPERVISOR" AndAlso Val(HiddenField1.Value) <> 1 Then
                chkSecurity.Checked = lsSupSettings.IndexOf(0) <> 0
            End If
        End If

        ' The trimmed name is stored in Session before the box itself is trimmed on the next line.
        Session("SUser") = txtEmployee.Text.Trim
        txtEmployee.Text = Trim(txtEmployee.Text)
        lsSettings = String.Empty


        If ddShowList.SelectedValue = "Security Profiles" Then
            ' If no module row is selected, the first row is selected, so SelectedItem exists for
            ' the reads below.
            If GrdModule.SelectedIndex = -1 Then
                GrdModule.SelectedIndex = 0
            End If
            lsSettings = gf_GetSecuritySettings(GrdModule.SelectedItem.Cells(1).Text, txtEmployee.Text.Trim, Session("cnGlobal"), False, True)
        Else
            If Session("FromEmployeeSecurityLink") IsNot Nothing AndAlso Session("FromEmployeeSecurityLink") = True Then
                ' When the user came from the employee security link, the first module row is used
                ' whatever row is selected.
                lsSettings = gf_GetSecuritySettings(GrdModule.Items(0).Cells(1).Text, txtEmployee.Text.Trim, Session("cnGlobal"), True, False)
            Else
                If GrdModule.SelectedIndex = -1 Then
                    GrdModule.SelectedIndex = 0
                End If
                lsSettings = gf_GetSecuritySettings(GrdModule.SelectedItem.Cells(1).Text, txtEmployee.Text.Trim, Session("cnGlobal"), True, False)
            End If
        End If
        ' Empty fields are read as "1". For example, "A||0| |1" becomes "A|1|0|1|1".
        lsSettings = lsSettings.Replace("||", "|1|").Replace("| |", "|1|").Replace("|  |", "|1|")
        If Session("FromEmployeeSecurityLink") IsNot Nothing AndAlso Session("FromEmployeeSecurityLink") = True Then
            fp_CreateAccessSettings(GrdModule.Items(0).Cells(1).Text, GrdModule.Items(0).Cells(3).Text, lsSettings.Trim)
        Else
            fp_CreateAccessSettings(GrdModule.SelectedItem.Cells(1).Text.Trim, GrdModule.SelectedItem.Cells(3).Text.Trim, lsSettings.Trim)
        End If
    End Sub


    Protected Sub GrdModule_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GrdModule.ItemDataBound
        ' Only on the first load, rows whose ID cell is "1" get the gray color.
        If Me.Page.IsPostBack = False Then
            If e.Item.Cells(1).Text = "1" Then
                e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
            End If
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem AndAlso Not e.Item.FindControl("CheckBox1") Is Nothing Then
            ' Each module check box marks HiddenField4 as 1 on the client when clicked.
            CType(e.Item.FindControl("CheckBox1"), CheckBox).Attributes.Add("onclick", "javascript:document.getElementById('HiddenField4').value=1; ")
        End If
    End Sub

    Protected Sub GrdModule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrdModule.SelectedIndexChanged
        Try
            If Not Session("AccessName") Is Nothing Then
                Dim ldt As DataTable = CType(Session("AccessName"), DataTable)

                Dim ldv As DataView = ldt.DefaultView
                ' The cached access-name table in Session is filtered to the rows of the selected
                ' module ID and bound to the access grid. The filter is left on the table's
                ' default view.
                ldv.RowFilter = "ID='" & GrdModule.SelectedItem.Cells(1).Text & "'"

                BindGrid(ldv)
            End If

            Dim lschkId As CheckBox
            Dim isPrevSettings As String = String.Empty
            If ddShowList.SelectedValue = "Security Profiles" Then
                isPrevSettings = gf_GetSecuritySettings(GrdModule.SelectedItem.Cells(1).Text, txtEmployee.Text.Trim, Session("cnGlobal"), True, True)
            Else
                isPrevSettings = gf_GetSecuritySettings(GrdModule.SelectedItem.Cells(1).Text, txtEmployee.Text.Trim, Session("cnGlobal"), True, False)
            End If

            isPrevSettings = isPrevSettings.Replace("||", "|1|").Replace("| |", "|1|").Replace("|  |", "|1|")
            ' The settings just read are kept in ViewState under "lsPrevSettingsRightGrid" across
            ' postbacks.
            ViewState("lsPrevSettingsRightGrid") = isPrevSettings
            fp_CreateAccessSettings(GrdModule.SelectedItem.Cells(1).Text.Trim, GrdModule.SelectedItem.Cells(3).Text.Trim, isPrevSettings.Trim)
            lschkId = CType(GrdModule.Items(GrdModule.SelectedIndex).FindControl("CheckBox1"), CheckBox)

            ' The select-all box is usable only for a name other than SUPERVISOR and only when the
            ' selected module's check box is ticked.
            If Not txtEmployee.Text = "SUPERVISOR" And lschkId.Checked Then
                chkSelect.Enabled = True
            Else
                chkSelect.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub chkSelect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelect.CheckedChanged
        Dim intCnt As Int16
        Dim ldtChk As CheckBox
        ' Every CheckBox2 in the access grid is set to match chkSelect, checked or cleared.
        If chkSelect.Checked = True Then
            For intCnt = 0 To grdAccessName.Rows.Count - 1
                ldtChk = CType(grdAccessName.Rows(intCnt).FindControl("CheckBox2"), CheckBox)
                ldtChk.Checked = True
            Next
        Else

            For intCnt = 0 To grdAccessName.Rows.Count - 1
                ldtChk = CType(grdAccessName.Rows(intCnt).FindControl("CheckBox2"), CheckBox)
                ldtChk.Checked = False
            Next
        End If
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        ' In the profile view the rights are saved as the template. In any other view they are
        ' saved for the employee.
        If ddShowList.SelectedValue = "Security Profiles" Then
            fp_SaveUpdateTemplate()
        Else
            ' Only the user logged in as SUPERVISOR may save the supervisor's row; anyone else
            ' leaves here with no message.
            If txtEmployee.Text.Trim().ToUpper() = "SUPERVISOR" AndAlso Session("gs_UserID").ToString() <> "SUPERVISOR" Then
                Exit Sub
            End If

            Call fp_Save(True)

            ' hddChangeUserSecurity holds a profile name, and "-1" means none. Other employees
            ' assigned that profile are counted, leaving out the shown employee.
            If hddChangeUserSecurity.Value <> "-1" Then
                If Not Session("Security_UpdateValues") Is Nothing Then
                    '''''''''''''''''''''''''''''''''''''''''''' Start of For Employee change when change security ''''''''''''''''''''''''''

                    'updating all employee who is same as this employee name
                    Dim returnvalue As Integer = gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE EmpNSS='" & hddChangeUserSecurity.Value.Replace("'", "''") & "' AND EmployeeID<>'" & txtEmployee.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal"), "")

                    If returnvalue > 0 Then

                        Dim messageText As String = ""

                        ' The wording follows the count: exactly one user gets the singular
                        ' sentence, two or more get the plural.
                        If returnvalue = 1 Then

                            messageText = "System has detected that there is a `1` user who has the `" & hddChangeUserSecurity.Value & "` profile assigned. Would you like to update his security too?"
                        Else
                            messageText = "System has detected that there are `" & returnvalue & "` users who have the `" & hddChangeUserSecurity.Value & "` profile assigned. Would you like to update their security too?"
                        End If


                        ' The question is escaped for a JavaScript string and handed to the client
                        ' UpdateEmployeeSecurity function with the SAVE_EMPLOYEE action.
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('SAVE_EMPLOYEE','" & HttpUtility.JavaScriptStringEncode(messageText) & "'); </script>")

                    End If
                End If
            End If
        End If
    End Sub

    Protected Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        ' Any edit of the password box sets Session("PwdChanged") to 1. Nothing in this code
        ' clears it again.
        Session("PwdChanged") = 1
    End Sub

    Protected Sub lnkReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkReset.Click
        Call fp_ReSet()
    End Sub

    Protected Sub GrdModule_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GrdModule.SortCommand
        ' Each sort click flips the order stored in Session, ASC to DESC and back. The value must
        ' already be set, or ToString throws.
        If Session("fs_SecSortOrder").ToString().Trim() = "ASC" Then
            Session("fs_SecSortOrder") = "DESC"
        Else
            Session("fs_SecSortOrder") = "ASC"
        End If
        ' The module grid is rebuilt from the module ID and name lists and fs_Settings, so the new
        ' sort order is applied when f_DV is rebound.
        fp_CreateleftGrid(GS_SEC_MODULE_IDS, GS_SEC_MODULE_NAMES, fs_Settings)
        GrdModule.DataSource = f_DV
        GrdModule.DataBind()
    End Sub

End Class
