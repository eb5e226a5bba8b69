' Writes per-module security rows for the employee whose ID is held in the session, and checks
' whether that ID already exists in Employee. gp_SaveEmployeeSecurity picks the source of settings
' from Session("ddEmpSecurity"): "Default" builds them per module through
' fp_AssignSecurityDefaults, and any other value copies the rows of that named template. Both
' paths pass each module's settings to ff_setSecuritySettings, which inserts or updates one
' SecurityTable row and returns 0 or 1. Failures only set a flag, so every module is still
' attempted and one report goes to gp_ExceptionHandler at the end. All queries run on the session
' connection Session("cnGlobal").
Imports System.Data.OleDb
Imports System.Web


Partial Public Class Vendor_VendorEdit
    Inherits BasePage

    Private Function ff_IsDuplicateVendorID(ByVal NewEmpID As String) As Boolean
        Dim nCount As Integer
        ' Counts Employee rows whose ID matches the trimmed session ID either upper-cased or as
        ' typed, with single quotes doubled so the value stays inside the SQL literal.
        Dim lsSQL As String = "SELECT Count(*) FROM Employee WHERE EmployeeID='" & Replace(Trim(Session("txtEmpID").ToUpper), "'", "''") & "' OR EmployeeID='" & Replace(Trim(Session("txtEmpID")), "'", "''") & "'"

        'Test first to see if the Vendor # has already been added.
        nCount = mdlGDataAccess.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"), "Double")

        ' Any match is treated as a duplicate: a client script shows a modal alert titled with the
        ' session's VNDRCustonLabel, and True is returned to the caller.
        If nCount > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")
            Return True
        Else
            Return False
        End If

    End Function

    Public Sub gp_SaveEmployeeSecurity()
        'save to security table
        Dim rdoFrom As OleDbDataAdapter
        Dim dtSecurityRecord As DataTable
        Dim sSQL As String
        Dim AlteredString As String
        Dim strExistingSettings As String
        Dim strExistingEmpSecurity As String
        Dim nRow As Integer

        If Session("ddEmpSecurity") = "Default" Then
            fp_AssignSecurityDefaults(Session("txtEmpID").ToString)
        Else
            strExistingSettings = String.Empty
            AlteredString = String.Empty
            sSQL = String.Empty
            strExistingEmpSecurity = String.Empty
            Dim bFailed As Boolean = False
            dtSecurityRecord = New DataTable
            rdoFrom = Nothing

            Try

                'Update the Employee Security Records added in EmpSecurityTemplate table for the selected template

                'Retain existing password
                sSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = '" & Replace(Session("txtEmpID").ToString, "'", "''") & "'"
                strExistingEmpSecurity = mdlGDataAccess.gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))

                ' Module 0 settings start with a token before the first "|". If no module 0 row
                ' exists, the encrypted employee ID becomes that token. Otherwise only the
                ' existing token is kept, so "abc|x|y" becomes "abc|".
                If strExistingEmpSecurity.Trim = "" Then
                    strExistingEmpSecurity = mdlEncryption.DoEncrypt(Session("txtEmpID").ToString) & "|"
                Else
                    Dim astrTokens() As String
                    astrTokens = Split(strExistingEmpSecurity, "|")
                    strExistingEmpSecurity = astrTokens(0) & "|"
                End If

                sSQL = "SELECT ModuleID, Settings From EmpSecurityTemplate " & _
                       "Where SettingName='" & Replace(CStr(Session("ddEmpSecurity")), "'", "''") & "';"

                rdoFrom = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                rdoFrom.Fill(dtSecurityRecord)

                Dim strTempSettings As String
                For nRow = 0 To dtSecurityRecord.Rows.Count - 1
                    ' For the template's module 0 row, its own first token is replaced by the
                    ' retained one. For example, retained "abc|" and template "t|1|0" give
                    ' "abc|1|0". Other modules take the template settings unchanged.
                    If CShort(dtSecurityRecord.Rows(nRow)(0)) = 0 Then
                        strTempSettings = dtSecurityRecord.Rows(nRow)(1) & ""
                        strTempSettings = strTempSettings.Substring(strTempSettings.IndexOf("|") + 1)
                        strExistingSettings = strExistingEmpSecurity & strTempSettings & ""
                    Else
                        strExistingSettings = dtSecurityRecord.Rows(nRow)(1) & ""
                    End If

                    ' A failed module sets bFailed but the loop continues; AlteredString keeps
                    ' only the message from the most recent failure that wrote one.
                    If ff_setSecuritySettings(CInt(dtSecurityRecord.Rows(nRow)(0)), Session("txtEmpID").ToString, strExistingSettings, AlteredString) <> 0 Then bFailed = True
                Next
                If bFailed Then gp_ExceptionHandler(New Exception(AlteredString), False, "")

            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
                Exit Sub
            Finally
                ' Finally also runs after the Exit Sub in Catch, so disposal and the
                ' LastEmpSecurity update happen whether or not saving succeeded.
                If rdoFrom IsNot Nothing Then rdoFrom.Dispose()
                rdoFrom = Nothing
                dtSecurityRecord.Dispose() : dtSecurityRecord = Nothing

                Session("LastEmpSecurity") = Session("ddEmpSecurity")
            End Try
        End If
    End Sub

    Public Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        'Assign default emp security settings to Modules
        Dim strDefaultSettings As String = String.Empty
        Dim strErrMsg As String = String.Empty
        Dim nModuleID As Integer = 0
        Dim bFailed As Boolean = False

        ' Covers module IDs 0 through 74 inclusive, 75 modules, each built from the encrypted
        ' employee ID, "H" and the module number.
        Do
            strDefaultSettings = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", nModuleID)
            If ff_setSecuritySettings(nModuleID, ls_EmpID, strDefaultSettings, strErrMsg) <> 0 Then bFailed = True
            nModuleID = nModuleID + 1
        Loop Until nModuleID > 74
        ' A single report is raised after all modules; strErrMsg holds the last message written by
        ' ff_setSecuritySettings.
        If bFailed Then gp_ExceptionHandler(New Exception(strErrMsg), False, "")
    End Sub

    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        'If no record exists inserts it with supplied settings. Otherwise updates the settings with the supplied value
        Dim rdoSource As IDataReader = Nothing
        Dim sSQL As String = String.Empty
        Dim sInsertSQL As String = String.Empty
        Dim sUpdateSQL As String = String.Empty

        ' Stored settings always end in "|", so "abc|1" is saved as "abc|1|".
        If Not strSettings.EndsWith("|") Then
            strSettings = strSettings & "|"
        End If

        Dim sEmpIdSql As String = Replace(EmpId, "'", "''")
        Dim sSettingsSql As String = Replace(strSettings, "'", "''")

        ' The select, insert and update are all built up front with quotes doubled, and only one
        ' of insert or update runs, depending on whether the select returns a row.
        sSQL = "SELECT * FROM SecurityTable WHERE ModuleID="
        sSQL += CStr(moduleID)
        sSQL = sSQL & " and EmployeeId='" & sEmpIdSql & "'"

        sInsertSQL = "INSERT INTO SecurityTable(ModuleID,EmployeeID,Settings) VALUES("
        sInsertSQL = sInsertSQL & moduleID & ",'"
        sInsertSQL = sInsertSQL & sEmpIdSql & "','"
        sInsertSQL = sInsertSQL & sSettingsSql & "')"

        sUpdateSQL = "UPDATE SecurityTable SET Settings='"
        sUpdateSQL = sUpdateSQL & sSettingsSql & "' where EmployeeId='"
        sUpdateSQL = sUpdateSQL & sEmpIdSql & "' and ModuleID="
        sUpdateSQL = sUpdateSQL & moduleID & ""

        Try
            'Check to see if module record already exists. If so update the settings.
            rdoSource = gf_ExecuteReader(sSQL, Session("cnGlobal"))

            ' A row means the module record exists, so the reader is closed before the update runs
            ' on the same connection; no row leads to the insert.
            If rdoSource.Read = True Then
                gp_CloseReader(rdoSource)

                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sUpdateSQL)
                    Return 0
                Catch myException As Exception
                    ' The message and stack trace are HTML-encoded and returned through strErrMsg
                    ' together with result 1.
                    strErrMsg = myException.Message & vbNewLine & "(" & myException.StackTrace & ")" & vbNewLine
                    strErrMsg = Server.HtmlEncode(strErrMsg)
                    Return 1
                End Try

            Else
                gp_CloseReader(rdoSource)
                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sInsertSQL)
                    Return 0
                Catch myException As Exception
                    ' Insert failures are reported here directly and leave strErrMsg untouched, so
                    ' the caller's later summary may not describe them.
                    gp_ExceptionHandler(myException, False, "")
                    Return 1
                End Try

            End If
        Catch myException As Exception
            strErrMsg = myException.Message & vbNewLine & "(" & myException.StackTrace & ")" & vbNewLine
            strErrMsg = Server.HtmlEncode(strErrMsg)
            Return 1
        Finally
            ' Closes the reader on every exit, including the early returns and a failure of the
            ' select itself.
            gp_CloseReader(rdoSource)
        End Try
    End Function ' ff_setSecuritySettings

End Class
