' Backs the employee view page with required-field and project-link validation, the
' active-employee list, security settings, phone masks, custom-field checks, record navigation,
' date shortcuts and task links. Security is saved in two ways. fp_SecuritySave either writes
' per-module defaults through fp_AssignSecurityDefaults or copies a named template from
' EmpSecurityTemplate. Both routes write each module row through ff_setSecuritySettings, which
' updates an existing SecurityTable row or inserts a new one. Previous/Next move
' ViewState("rowIndex") over a session Hashtable keyed "EmpID" plus index and reload the employee
' through fp_ProcessSessionVariables.
Imports System.Data.OleDb
Imports System.Data
Imports System.Globalization
Imports Microsoft.Exchange.WebServices.Data
Imports System.Threading.Thread


Partial Public Class Employee_EmployeeView
    Inherits BasePage

    ''' <summary>
    ''' Name of the last security template applied by fp_SecuritySave; a save whose dropdown text
    ''' equals it is skipped unless the save is forced. It is stored trimmed but compared against
    ''' the untrimmed dropdown text.
    ''' </summary>
    Private fsLastNSS As String
#Region "Dimensions .."
    ''' <summary>
    ''' Read by the start and end date TextChanged handlers, which leave the shortcut dropdown alone
    ''' while it is True; the shortcut handler raises it around its own writes to the date boxes.
    ''' </summary>
    Private fSkipDDChange As Boolean
    ''' <summary>
    ''' Passed to gp_selStaticDate for the chosen shortcut, then copied into txtStartDate and
    ''' txtEndDate.
    ''' </summary>
    Private fs_StartDate As Date
    Private fs_EndDate As Date
#End Region
    '
    Private Function fp_IsNotReminder() As Boolean
        ' The result is False when ls_strRemindersFor contains the trimmed manager text, and True
        ' otherwise.
        If ls_strRemindersFor.Contains(txtMangr.Text.Trim()) = True Then
            Return False
        End If
        Return True
    End Function
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        'Validating General required fields Emp id, fname, lname 
        If Trim(txtEmpID.Text) = "" Or txtEmpFName.Text = "" Or txtEmpLName.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','" & Session("gs_Employee_CusLabels_0") & " ID ,Last Name, First Name are required field and cannot be left blank.'); </script>")
            Return False
        End If

        Return True
    End Function

    '
    '*****************************************************************
    ' 
    Private Function ff_IsEmployeeAssociatedWithProj() As Boolean
        Dim RetValueScalar As Double
        Dim CommandText As String

        'For Employee 

        CommandText = "SELECT COUNT(EmployeeID) FROM Project WHERE  EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
        RetValueScalar = gf_ExecuteQueryScalar(CommandText, Session("cnGlobal"), "Double")
        ' A True result means the employee must stay active; the alert is registered here, so
        ' callers only need to test the result.
        If RetValueScalar > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','" & Session("gs_Employee_CusLabels_0") & " cannot be set as inactive because it is associated to a Project.'); </script>")
            Return True
        Else
            Return False

        End If

    End Function
    '
    ' check for other projects and fill list box with values
    '
    Private Sub fp_FillList()

        Dim lcmd As OleDbCommand
        Dim ldr As OleDbDataReader
        Dim ls_sql As String
        Dim ls_SQL1 As String
        Dim ls_Filters As String

        Dim InsertedIndex As Integer

        Try

            ' Joins the ID, last name, first name, middle initial and title into one column named
            ' ID, separated by " |. ". The SQL branch wraps the name parts in coalesce, so a
            ' missing part becomes empty text, e.g. "E1 |. Smith |. Ann |.  |. Lead".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL1 = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ls_SQL1 = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' Only non-sub rows whose Status is empty or 'Active' are listed.
            ls_SQL1 += " FROM Employee WHERE ( IsSub <> -1 AND (Status IS NULL OR Status='Active')) "

            ' The per-user EMP_FILTERS setting is used as the body of an IN list; one trailing
            ' comma is dropped, so "A,B," becomes "A,B".
            ls_Filters = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If ls_Filters.EndsWith(",") Then ls_Filters = ls_Filters.Substring(0, ls_Filters.Length - 1)

            ' The filter applies only when the checkbox is ticked and the saved list is not empty;
            ' otherwise every active employee is listed.
            If chkFilters.Checked = True Then
                '   filters
                If ls_Filters <> "" Then
                    ls_SQL1 += "AND EmployeeID IN(" & ls_Filters & ") "
                End If
            Else
                '   current

            End If

            ls_SQL1 += " ORDER BY EmployeeID;"

            ' The table is kept in Session("EmpManagerData") for later use; on any error the
            ' session value is left as it was.
            Session("EmpManagerData") = gf_GetDataTable(Session("cnGlobal"), ls_SQL1, 1, 10, Session("MaximumRecords"), True)

        Catch myerror As Exception

            ' THIS CATCH IS THERE ONLY TO PREVENT THE BREAKING, BUT NOTHING TO DO IN CASE OF EXCEPTION. JUST ANY ERROR FOR NOT FINDING ANY EMPLOYEE

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' explicitlyUpdate forces a rewrite even when the dropdown still shows the last applied
    ''' template. EmpID is the key written to SecurityTable, while the default branch reads txtEmpID
    ''' instead.
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal explicitlyUpdate As Boolean, ByVal EmpID As String)

        Dim ll_rows As Integer
        Dim ls_strErrMsg As String
        Dim MySettingsObj As String
        Dim ls_SELECT As String
        Dim ls_SELECTData As String
        Dim adp_GData As OleDbDataAdapter
        Dim dt As System.Data.DataTable
        Dim Arr_SELECTData() As String
        Dim ls_String As String
        Dim ls_strEncData As String
        Dim MySettingsObjArr As String()

        If ddEmpSecurity.Text <> fsLastNSS Or explicitlyUpdate Then
            Select Case ddEmpSecurity.Text
                ' An empty or "Default" selection writes the built-in defaults for every module
                ' instead of a template.
                Case "Default", ""
                    fp_AssignSecurityDefaults(txtEmpID.Text.Trim())
                Case Else
                    Dim MySettingsObjEncrypted As String = String.Empty
                    Dim MySettingsObj_Temp As String = String.Empty
                    Dim lb_Failed As Boolean = False
                    Try
                        ls_strErrMsg = ""
                        Dim MySettingsObjDefault As String
                        Dim MySettingsObjDefaultArr As String()
                        ls_String = ""
                        dt = New Global.System.Data.DataTable
                        ' The first pipe field of the employee's existing module 0 row is kept as
                        ' a prefix. When there is no such row, the encrypted employee ID followed
                        ' by "|" is used instead.
                        ls_SELECT = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = '" & Replace(EmpID, "'", "''") & "'"
                        ls_String = gf_ExecuteQueryScalar(ls_SELECT, Session("cnGlobal"))
                        If ls_String.Trim() = "" Then
                            ls_String = DoEncrypt(EmpID) & "|"
                        Else
                            MySettingsObjArr = Split(ls_String, "|")
                            ls_String = MySettingsObjArr(0) & "|"
                        End If
                        ' Reads every module row of the chosen template. No ORDER BY is given, so
                        ' row positions follow the database's order.
                        ls_SELECT = "SELECT ModuleID, Settings FROM EmpSecurityTemplate WHERE SettingName='" & Replace(ddEmpSecurity.Text, "'", "''") & "';"

                        adp_GData = New OleDbDataAdapter(ls_SELECT, CType(Session("cnGlobal"), OleDbConnection))
                        adp_GData.Fill(dt)
                        For ll_rows = 0 To dt.Rows.Count - 1
                            ' For module 0 the template's own first field is replaced by the
                            ' employee prefix. Example: template "T|1|0|" with prefix "P|" gives
                            ' "P|1|0|". A template with no pipe has IndexOf -1, so the whole text
                            ' is kept after the prefix.
                            If CShort(dt.Rows(ll_rows).Item(0)) = 0 Then
                                MySettingsObjDefault = dt.Rows(ll_rows).Item(1) & ""
                                MySettingsObjDefault = MySettingsObjDefault.Substring(MySettingsObjDefault.IndexOf("|") + 1)
                                MySettingsObj_Temp = ls_String & MySettingsObjDefault & ""
                            Else
                                ' Only the second row read, when it is not module 0, gets "1|"
                                ' appended if it is shorter than 24 characters; all other rows are
                                ' copied as they are.
                                If ll_rows = 1 Then
                                    MySettingsObj_Temp = dt.Rows(ll_rows).Item(1) & ""
                                    If MySettingsObj_Temp.Length < 24 Then
                                        MySettingsObj_Temp = MySettingsObj_Temp & "1|"
                                    End If
                                Else
                                    MySettingsObj_Temp = dt.Rows(ll_rows).Item(1) & ""
                                End If
                            End If
                            ' A nonzero return aborts the loop through the Catch; rows already
                            ' written stay written, and later modules are not applied.
                            If Me.ff_setSecuritySettings(dt.Rows(ll_rows).Item(0), EmpID, MySettingsObj_Temp, ls_strErrMsg) <> 0 Then Throw New Exception(ls_strErrMsg)
                        Next
                    Catch ex As Exception
                        ' The failure flag keeps fsLastNSS unchanged in Finally, and the message
                        ' is shown to the user.
                        lb_Failed = True
                        ls_strErrMsg = ls_strErrMsg & ex.Message
                        Alert.Show(ex.Message, "", False, "", Me.Page.Title)
                    Finally
                        If adp_GData IsNot Nothing Then adp_GData.Dispose()
                        adp_GData = Nothing
                        If dt IsNot Nothing Then dt.Dispose()
                        dt = Nothing
                        ' This runs only when applying the template did not fail, so a
                        ' failed selection is retried on the next save.
                        If Not lb_Failed Then fsLastNSS = ddEmpSecurity.Text.Trim()
                    End Try
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Covers module IDs 0 through 74 inclusive, 75 rows. Each row's settings are built from the
    ''' encrypted ID with the "H" argument. Per-module errors are collected in ls_ErrorMessage but
    ''' not checked.
    ''' </summary>
    Private Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        Dim lnModule As Integer
        Dim ls_MySettings As String = String.Empty
        Dim ls_ErrorMessage As String = String.Empty
        For lnModule = 0 To 74
            ls_MySettings = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", lnModule)
            Call ff_setSecuritySettings(lnModule, ls_EmpID, ls_MySettings, ls_ErrorMessage)
        Next
    End Sub
    '
    '*****************************************************************
    ' SetSecuritySettings
    '*****************************************************************
    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        ' returns:
        '       0   success
        '       1   error
        Dim rd As IDataReader = Nothing
        Dim sqlCommand As String
        Dim sqlString As String
        Dim sqlInsertString As String
        Dim lboolInsert As Integer

        ' Every stored settings string ends with "|"; "1|0" is saved as "1|0|".
        If Not strSettings.EndsWith("|") Then
            strSettings += "|"
        End If

        ' Looks up the existing row for this module and employee; whether one exists decides
        ' between UPDATE and INSERT.
        sqlString = "Select * from SecurityTable where ModuleID="
        sqlString &= moduleID
        sqlString += " and EmployeeId='" & Replace(EmpId, "'", "''") & "'"

        sqlInsertString = "INSERT INTO SecurityTable(ModuleID,EmployeeID,Settings,LastUpdated) VALUES("
        sqlInsertString += moduleID & ",'"
        sqlInsertString += Replace(EmpId, "'", "''") & "','"
        sqlInsertString += Replace(strSettings, "'", "''") & "'"
        Try
            ' LastUpdated is the current time converted to UTC. For the SQL provider it is a
            ' quoted ISO text; for other providers it is an unquoted decimal date number.
            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                sqlInsertString = sqlInsertString & ",'" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                sqlInsertString = sqlInsertString & "," & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            sqlInsertString += ")"
        Catch ex As Exception

        End Try

        sqlCommand = "UPDATE SecurityTable SET Settings='"
        Try
            sqlCommand = sqlCommand & Replace(strSettings, "'", "''") & "'"
            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                sqlCommand = sqlCommand & ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                sqlCommand = sqlCommand & ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            sqlCommand = sqlCommand & " WHERE EmployeeId='"
        Catch ex As Exception

        End Try
        sqlCommand = sqlCommand & Replace(EmpId, "'", "''") & "' AND ModuleID="
        sqlCommand = sqlCommand & moduleID & ""

        Try
            ' When a row exists, the reader is closed before the UPDATE runs on the shared session
            ' connection, and the function returns from the inner Try.
            rd = gf_ExecuteReader(sqlString, Session("cnGlobal"))
            If rd.Read Then
                gp_CloseReader(rd)

                ' record exists - do an update

                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sqlCommand)
                    Return 0    ' success
                Catch ex As Exception
                    ' strErrMsg is overwritten, not appended, and carries the stack trace; callers
                    ' such as fp_SecuritySave put it into an exception message.
                    strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
                    Return 1    ' error
                End Try
            End If

            ' Reached only when no row was found, so the INSERT runs.
            gp_CloseReader(rd)

            Try

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sqlInsertString)
                Return 0    ' success

            Catch ex As Exception
                strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
                '-- Insert statement: Added on 20100318 for enhancement 3725

                Return 1    ' error

            End Try

        Catch ex As Exception
            ' for debugging only
            strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
            lboolInsert = 1
            Return 1    ' error
        Finally
            ' Runs on every return path, including the early UPDATE returns.
            gp_CloseReader(rd)
        End Try
    End Function
    '
    ' check if value in text box is of valid format
    '
    Private Sub fp_chkMask()
        ' Copies the Phone field mask from CustomLabel into the phone box. With several rows the
        ' last one read wins, with none the box is unchanged, and errors are ignored.
        Dim ldrPhone As IDataReader = Nothing
        Dim lstrPhoneSQL As String

        lstrPhoneSQL = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = 'Employee' and cFieldName='Phone'"

        Try
            ldrPhone = gf_ExecuteReader(lstrPhoneSQL, Session("cnGlobal"))

            While ldrPhone.Read
                txtEmpPhone.Text = ldrPhone("cFieldMask") & ""
            End While

        Catch myerror As Exception
        Finally
            gp_CloseReader(ldrPhone)
            lstrPhoneSQL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same as fp_chkMask but for the Mobile field mask and the mobile box.
    ''' </summary>
    Private Sub fp_chkMaskMob()
        Dim ldrMobile As IDataReader = Nothing
        Dim lstrMobileSQL As String

        lstrMobileSQL = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = 'Employee' and cFieldName='Mobile'"

        Try
            ldrMobile = gf_ExecuteReader(lstrMobileSQL, Session("cnGlobal"))

            While ldrMobile.Read
                txtMobNo.Text = ldrMobile("cFieldMask") & ""
            End While

        Catch myerror As Exception
        Finally
            gp_CloseReader(ldrMobile)
            lstrMobileSQL = Nothing

        End Try
    End Sub
    '
    Protected Sub lnkAssign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssign.Click
        ' Shows panel 0 and records the employee label in Session("ViewBYAssign") for the assign
        ' view.
        PanelToShow.Text = 0
        Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
    End Sub

    ''' <summary>
    ''' txtOther and othertype are parallel arrays: othertype(i) names the type of txtOther(i).
    ''' Blank boxes and types other than NUMERIC, DATE and CURRENCY are not checked. The first
    ''' invalid box is cleared, an alert is registered, and False is returned.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim lintTextBoxSize As Int16
        Try
            For lintTextBoxSize = 0 To txtOther.Length - 1
                If txtOther(lintTextBoxSize).Text <> "" Then
                    Select Case othertype(lintTextBoxSize).ToUpper()
                        Case "NUMERIC"

                            If IsNumeric(txtOther(lintTextBoxSize).Text.Trim) <> True Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','Please enter a valid Numeric Value for Custom fields.'); </script>")
                                txtOther(lintTextBoxSize).Text = ""
                                Return False
                            End If

                        Case "DATE"
                            If IsDate(txtOther(lintTextBoxSize).Text.Trim) <> True Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','Please enter a valid Date for Custom fields.'); </script>")
                                txtOther(lintTextBoxSize).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"

                            Try
                                ' Currency text is parsed with the current culture's currency
                                ' rules, then formatted back as currency; under an en-US culture
                                ' "$1,234.5" becomes "$1,234.50".
                                txtOther(lintTextBoxSize).Text = Convert.ToString(Double.Parse(txtOther(lintTextBoxSize).Text.Trim, NumberStyles.Currency))
                                txtOther(lintTextBoxSize).Text = Format(txtOther(lintTextBoxSize).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','Please enter a valid Currency Value for Custom fields. '); </script>")
                                txtOther(lintTextBoxSize).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch ex As Exception
            ' Errors other than a failed currency parse, such as othertype being shorter than
            ' txtOther, reach the caller.
            Throw ex
        End Try
    End Function
    '
    ' Click Event of Attach link button for filing Image 
    '
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        ' The employee ID text is URL-escaped into the attachment page query, along with the
        ' numeric Employee attachment type. The popup script is registered only when the ID is not
        ' empty.
        Dim lstrEncryptedEmployeeID As String
        Dim lstrScript As String
        lstrEncryptedEmployeeID = txtEmpID.Text

        lstrScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Uri.EscapeDataString(lstrEncryptedEmployeeID)
        lstrScript = lstrScript & "&Type=" & CInt(FileAttachmentEntryType.Employee) & "'"
        If lstrEncryptedEmployeeID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", lstrScript & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        End If
    End Sub

    ''' <summary>
    ''' Clears the return URL, then opens the employee filter window with txtMangr as its target
    ''' field.
    ''' </summary>
    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkEmpProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtMangr")

    End Sub
    ''' <summary>
    ''' rowIndex is decremented before any check. Example: from 1 it becomes 0, EmpID0 is loaded and
    ''' Previous is disabled; below 0 it is set back to 0. RowIndexForSelection is decremented on
    ''' every path that gets past the session check.
    ''' </summary>
    Protected Sub lnkPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        'This click event enabling or disabling the next or previous link button

        lnkNext.Enabled = True
        'Decreasing the ViewState by 1, so that we get the value of given row index
        ViewState("rowIndex") = ViewState("rowIndex") - 1

        Try
            If Session("hashtableEmpID").ToString = "" Then

            Else
                'Resetting the Next and Previous index so that it should not retain the earlier value
                If ViewState("rowIndex") >= 0 Then
                    ddEmpFedStatus.ClearSelection()
                    ddEmpLocalStatus.ClearSelection()
                    ddEmpStateStatus.ClearSelection()
                    ' Keys are "EmpID" followed by the index, e.g. "EmpID3". The ID is stored in
                    ' the session before the reload so other code sees the new employee.
                    Session("txtEmpID") = CType(Session("hashtableEmpID"), Hashtable)("EmpID" & ViewState("rowIndex"))
                    fp_ProcessSessionVariables(True, True, CType(Session("hashtableEmpID"), Hashtable)("EmpID" & ViewState("rowIndex")))

                    'Enabling or disabling the Previous or Next link button based upon the total count of hashtable
                    If ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    ViewState("rowIndex") = 0

                End If
            End If

            'set RowIndexForSelection with decremented RowIndex value in lnkPrevious_click function for highligthing the grid item

            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) - 1

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Example with 5 entries: rowIndex 3 becomes 4, EmpID4 is loaded, and since 4 ≥ 5 - 1 Next is
    ''' disabled. Past the end the increment is undone. RowIndexForSelection is incremented on every
    ''' path that gets past the session check.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNext.Click

        lnkPrevious.Enabled = True
        'Increasing the ViewState by 1, so that we get the value of next record
        ViewState("rowIndex") = ViewState("rowIndex") + 1
        Try
            If Session("hashtableEmpID").ToString = "" Then

            Else
                If ViewState("rowIndex") < CType(Session("hashtableEmpID"), Hashtable).Count Then
                    ddEmpFedStatus.ClearSelection()
                    ddEmpLocalStatus.ClearSelection()
                    ddEmpStateStatus.ClearSelection()
                    Session("txtEmpID") = CType(Session("hashtableEmpID"), Hashtable)("EmpID" & ViewState("rowIndex"))
                    fp_ProcessSessionVariables(True, True, CType(Session("hashtableEmpID"), Hashtable)("EmpID" & ViewState("rowIndex")))

                    'Enabling or Disabling the Previous and Next link button based upon the total count of hashtable
                    If ViewState("rowIndex") >= CType(Session("hashtableEmpID"), Hashtable).Count - 1 Then
                        lnkNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    ViewState("rowIndex") = ViewState("rowIndex") - 1
                End If
            End If
            'set RowIndexForSelection with incremented RowIndex value in lnkNext_click function for highligthing the grid item

            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) + 1

        Catch ex As Exception
        Finally

        End Try


    End Sub

    '
    Protected Sub cmbDateShortCuts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDateShortCuts.SelectedIndexChanged

        ' Any error in this handler is skipped, and execution moves to the next statement.
        On Error Resume Next
        ' A "Custom" choice keeps the dates typed by the user.
        If UCase(cmbDateShortCuts.Text) = "CUSTOM" Then
            Exit Sub
        End If
        Call gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)
        fSkipDDChange = True
        txtStartDate.Text = fs_StartDate
        txtEndDate.Text = fs_EndDate

        fSkipDDChange = False
        ' Shows panel 7 after the date boxes are filled.
        PanelToShow.Text = 7

    End Sub

    ''' <summary>
    ''' A date typed by hand selects the last dropdown item unless fSkipDDChange is set.
    ''' </summary>
    Protected Sub txtStartDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStartDate.TextChanged
        If fSkipDDChange = False Then
            cmbDateShortCuts.SelectedIndex = (cmbDateShortCuts.Items.Count - 1)
        End If
    End Sub

    Protected Sub txtEndDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEndDate.TextChanged
        If fSkipDDChange = False Then
            cmbDateShortCuts.SelectedIndex = (cmbDateShortCuts.Items.Count - 1)
        End If
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' After refreshing the totals, the filter is saved for the user and the session. "Custom" is
    ''' stored as "Custom|start|end" using the box texts; any other shortcut is stored by its text
    ''' alone.
    ''' </summary>
    Private Sub fp_Refresh()
        Dim ls_Dates As String
        ' activities cost/bill
        fp_RefreshEmployeeTotals()

        ls_Dates = ""
        If String.Equals(cmbDateShortCuts.SelectedItem.Text, "Custom") Then
            ls_Dates = cmbDateShortCuts.SelectedItem.Text + "|" + txtStartDate.Text + "|" + txtEndDate.Text
        Else
            ' save last dates used
            ls_Dates = cmbDateShortCuts.SelectedItem.Text
        End If
        Call gf_WriteSettings(Session("cnGlobal"), "LAST_FILTER_EMP_PERFORMANCE", ls_Dates, True, Session("gs_UserID").ToString)
        Session("LAST_FILTER_EMP_PERFORMANCE") = ls_Dates
    End Sub

    ''
    ' redirect to view tasks in view tasks page
    '
    Protected Sub lnkViewTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub
    Private Sub fp_RedirecttoToDo()
        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, 0) = True Then
            Response.Redirect("../ToDo/Tasks.aspx?EmployeeID=" + Server.UrlEncode(Session("txtEmpID")) + "&pParticularLinkedRecordID=" + Server.UrlEncode(txtEmpID.Text) + "&EntryType=" + CStr(ToDoTasks_EntryPoint.Team)) 'Code on 20110411 : Tasks are maintained in the browser for 4.30
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Me.Page.Title)
        End If

    End Sub
    '
    Protected Sub lnkTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTasks.Click
        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, 1) = False Then
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Me.Page.Title)
        End If
    End Sub

End Class
