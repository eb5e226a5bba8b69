Imports System.Data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic.ControlChars

''' <summary>
''' Module fields are shared by every request and session in the application, not kept per user. The
''' invoice routines therefore also copy their values into Session.
''' </summary>
Public Module mdlGProc

#Region "Security"

    ''' <summary>
    ''' Reads the pipe-separated flag string for one module and employee, falling back to built-in
    ''' defaults when no value is stored. Any exception returns "".
    ''' </summary>
    Public Function gf_GetSecuritySettings(moduleID As Integer, empID As String, Conn As OleDbConnection, Optional RemovePWDField As Boolean = True, Optional pIsSecurityProfile As Boolean = False) As String

        Dim sql As String : Dim SecuritySettings As String = "", pwd As String : Dim userName As String

        sql = "SELECT Settings FROM SecurityTable WHERE ModuleID=" & moduleID & " AND EmployeeID='" & Replace(empID, "'", "''") & "';"

        Try

            If pIsSecurityProfile Then
                ' A profile's rights stand in EmpSecurityTemplate under its name, where Security saves them.
                SecuritySettings = gf_ConvertNullToEmptyString(fp_RunWithParameters(True, Conn, "SELECT Settings FROM EmpSecurityTemplate WHERE ModuleID=? AND SettingName=?;", moduleID, empID))
            Else
                SecuritySettings = gf_ExecuteQueryScalar(sql, Conn)
            End If

            If SecuritySettings Is Nothing Then SecuritySettings = ""

            If SecuritySettings <> "" Then

                ' For module 0, the first field before the first "|" is passed through DoDecrypt
                ' and is not a flag. Callers that want only flags leave RemovePWDField True.
                If moduleID = 0 Then 'this is otherr settings. The password and UserID must be encrypted.

                    If RemovePWDField Then

                        ' Drops the first field and its "|". With no "|" at all, IndexOf is -1, so
                        ' Remove(0, 0) leaves the string unchanged.
                        SecuritySettings = SecuritySettings.Remove(0, SecuritySettings.IndexOf("|") + 1)

                    Else

                        ' With no "|" in the value, Substring gets a length of -1 and throws, so
                        ' the Catch returns "".
                        pwd = SecuritySettings.Substring(0, SecuritySettings.IndexOf("|"))

                        ' The rest is kept from the first "|" onward. A stored value ending
                        ' "|1|0|" yields the decrypted first field followed by "|1|0|".
                        userName = SecuritySettings.Remove(0, SecuritySettings.IndexOf("|"))

                        pwd = DoDecrypt(pwd)

                        SecuritySettings = pwd.Trim + userName.Trim

                    End If
                Else
                End If
            Else
                'if settings is blank. It may not existed
                If empID.Trim.ToUpper = "SUPERVISOR" Then
                    ' Only the exact name SUPERVISOR (after trim and uppercase) gets the "S"
                    ' table. Every other employee gets the "H" table.
                    SecuritySettings = gf_getDefaultSecuritySettings(empID, "S", moduleID)
                Else
                    SecuritySettings = gf_getDefaultSecuritySettings(empID, "H", moduleID)
                End If

                ' For module 0 this strips the employee ID that the default string starts with. An
                ' empty default has no "|", so it stays "".
                If RemovePWDField AndAlso moduleID = 0 Then SecuritySettings = SecuritySettings.Remove(0, SecuritySettings.IndexOf("|") + 1)

            End If

            Return SecuritySettings

        Catch
            Return ""
        Finally

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the built-in flag string for a level and module. Modules 0 to 46 are listed for "S"
    ''' and "H". Other modules, the "M" and "L" levels and any unknown level all return "".
    ''' </summary>
    Public Function gf_getDefaultSecuritySettings(empID As String, level As String, moduleID As Integer) As String

        Dim sSettings As String = String.Empty

        Select Case level.Trim.ToUpper

            Case "S"  'Supervisor
                Select Case moduleID


                    Case 0 ' Other Settings

                        ' Only module 0 starts with empID as its first field, which is why readers
                        ' strip the first field before reading flags.
                        Return empID & "|0|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"

                    Case 1 ' Project Ctrl

                        Return "1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 2 ' SF

                        Return "1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 3 ' EF
                        Return "1|1|1|"

                    Case 4 ' PJ

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 5 ' COA

                        Return "1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 6 ' SEC

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 7 ' CMP
                        Return "1|1|"
                    Case 8 ' EMP

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 9 ' CL

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 10 ' Timer

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 11 ' TE

                        Return "1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 12 ' EL

                        Return "1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 13 ' AC

                        Return "1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 14 ' EC

                        Return "1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 15 ' EC Cust
                        Return "1|1|"
                    Case 16 ' Activity Report

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 17 ' Activity Custom

                        Return "1|1|1|1|1|1|1|1|1|1|1|1|"

                    Case 18 ' EL CC

                        Return "1|1|1|1|"

                    Case 19 ' IR custom

                        Return "1|1|1|1|"

                    Case 20 ' EC Report

                        Return "1|1|1|1|"

                    Case 21 'AR

                        Return "1|1|1|1|1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK

                    Case 22
                        Return "1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK

                    Case 23
                        Return "1|1|1|1|1|1|1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK

                    Case 24
                        Return "1|0|" '  <-- last 0 SO THAT SUPERVISOR CAN NEVER UNCHECK
                    Case 25
                        Return "1|0|"
                    Case 26
                        Return "1|1|"
                    Case 27
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"

                    Case 28
                        Return "1|1|1|1|1|1|"
                    Case 29
                        Return "1|1|1|1|1|"
                    Case 30
                        Return "1|1|"
                    Case 31
                        Return "1|1|1|1|1|"
                    Case 32
                        Return "1|1|1|1|1|1|"
                    Case 33
                        Return "1|1|1|1|1|1|1|1|0|"
                    Case 34
                        Return "1|1|1|1|0|"
                    Case 35
                        Return "1|1|1|"
                    Case 36
                        Return "1|1|1|1|1|"
                    Case 37
                        Return "1|1"
                    Case 38
                        Return "1|1|1|1|1|"
                    Case 39
                        Return "1|0|"
                    Case 40
                        Return "1|"
                    Case 41
                        Return "1|1|1|1|1|0|"
                    Case 42
                        Return "1|1|1|1|1|"
                    Case 43
                        Return "1|1|1|1|1|1|1|1|"
                    Case 44
                        Return "1|1|1|1|1|1|0|"
                    Case 45
                        Return "1|1|1|1|1|"
                    Case 46
                        Return "1|1|1|1|1|0|"
                End Select

            Case "H"  'Master Account
                Select Case moduleID
                    Case 0

                        Return empID & "|1|1|1|0|1|1|1|0|1|1|1|1|1|1|1|1|1|1|0|0|0|1|0|1|0|0|0|1|1|1|0|0|0|1|1|1|1|1|1|1|1|1|1|1|"

                    Case 1

                        Return "1|1|1|1|1|1|1|1|1|1|1|0|"

                    Case 2
                        Return "1|1|1|1|1|0|"

                    Case 3
                        Return "1|1|1|"

                    Case 4
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|0|"

                    Case 5
                        Return "1|1|1|1|1|1|1|1|0|"

                    Case 6
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"

                    Case 7
                        Return "1|1|"

                    Case 8
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|"

                    Case 9
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"

                    Case 10
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|0|"

                    Case 11
                        Return "1|1|1|1|1|1|0|"

                    Case 12
                        Return "1|1|1|1|1|1|0|"

                    Case 13
                        Return "1|1|1|1|1|1|1|1|1|1|1|0|"

                    Case 14
                        Return "1|1|1|1|1|1|1|1|1|1|0|"

                    Case 15
                        Return "1|1|"
                    Case 16
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"

                    Case 17
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 18
                        Return "1|1|1|1|"
                    Case 19
                        Return "1|1|1|1|"

                    Case 20
                        Return "1|1|1|1|"
                    Case 21
                        Return "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 22

                        Return "1|1|1|1|1|1|1|1|"

                    Case 23
                        Return "1|1|1|1|1|1|1|0|"
                    Case 24
                        Return "1|0|"
                    Case 25
                        Return "1|0|"
                    Case 26
                        Return "1|1|"
                    Case 27
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 28 'EM RESET BUDGET
                        Return "0|1|1|1|1|1|"
                    Case 29 '  BUDGET 
                        Return "1|1|1|1|1|"
                    Case 30
                        Return "1|1|"
                    Case 31
                        Return "1|1|1|1|1|"

                    Case 32
                        Return "1|1|1|1|1|1|"

                    Case 33
                        Return "1|1|1|1|1|1|1|1|0|"
                    Case 34
                        Return "1|1|1|1|0|"
                    Case 35
                        Return "1|1|1|"
                    Case 36
                        Return "1|1|1|1|1|"
                    Case 37
                        Return "1|1"
                    Case 38
                        Return "1|1|1|1|1|"
                    Case 39
                        Return "1|0|"
                    Case 40
                        Return "1|"
                    Case 41
                        Return "1|1|1|1|1|0|"
                    Case 42
                        Return "1|1|1|1|1|"
                    Case 43
                        Return "1|1|1|1|1|1|1|1|"
                    Case 44
                        Return "1|1|1|1|1|1|0|"
                    Case 45
                        Return "1|1|1|1|1|"
                    Case 46
                        Return "1|1|1|1|1|0|"

                End Select

            Case "M"  'Level of access
                Select Case moduleID
                    Case Else

                End Select

            Case "L"
                Select Case moduleID
                    Case Else

                End Select


        End Select

        Return sSettings

    End Function

#End Region

#Region "Strings and Dates"

    Public Function gf_CleanString(sInput As String) As String
        Dim lIndexString As Integer, lCleaned As String = String.Empty

        ' Each ' becomes '' so the text can sit inside a quoted SQL literal. Nothing or blank
        ' input returns "".
        sInput = Trim(sInput)
        For lIndexString = 1 To Len(sInput)
            If Mid(sInput, lIndexString, 1) = "'" Then
                ' I will convert it to double single quote                
                lCleaned = lCleaned & "''"
            Else
                lCleaned = lCleaned & Mid(sInput, lIndexString, 1)
            End If
        Next lIndexString

        gf_CleanString = lCleaned
    End Function

#End Region

    Public Sub BindGrid(ByRef grid As System.Web.UI.WebControls.DataGrid, ByRef pTable As DataTable)

        grid.DataSource = Nothing
        grid.DataSource = pTable
        grid.DataBind()
    End Sub

    ''' <summary>
    ''' Names are stored uppercased, under the name gf_GetSettings reads: user preferences get
    ''' "BQWS2015_", UserID and "_" unless they start with GENERAL. For example, max_records
    ''' stays MAX_RECORDS, or becomes BQWS2015_U1_MAX_RECORDS for user U1.
    ''' </summary>
    Public Sub gf_WriteSettings(ByRef pcnGlobal As OleDbConnection, ByVal ParamName As String, ByVal pValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "")
        Dim pSQLCmd As String = String.Empty, pCount As Long = 0, SettingName As String

        SettingName = String.Empty
        If IsUserPref Then
            If ParamName.ToUpper.StartsWith("GENERAL") Then
                SettingName = ParamName.ToUpper
            Else
                SettingName = "BQWS2015_" & UserID & "_" & ParamName.ToUpper
            End If
        Else
            If ParamName.ToUpper.StartsWith("GENERAL") Then
                SettingName = ParamName.ToUpper
            Else
                SettingName = ParamName.ToUpper
            End If
        End If
        SettingName = Replace(SettingName, "'", "''")

        pSQLCmd = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & SettingName & "';"
        ' On Error Resume Next stays in force until the end of the Sub. A failed count leaves
        ' pCount at 0, which leads to the INSERT path, and errors from the final write are
        ' swallowed too.
        On Error Resume Next
        pCount = gf_ExecuteQueryScalar(pSQLCmd, pcnGlobal, "Integer")
        Err.Clear()

        ' Single quotes are doubled so the value can sit inside the quoted SQL literals below. A
        ' blank value is stored as NULL rather than an empty string.
        pValue = gf_CleanString(pValue)

        If pCount > 0 Then ' If the above query returned a row of data, value already exists in database
            ' So, just update
            If pValue <> "" Then
                pSQLCmd = "UPDATE BQSTable SET ParamValue ='" & pValue & "' WHERE ParamName = '" & SettingName & "'"
            Else
                pSQLCmd = "UPDATE BQSTable SET ParamValue = NULL WHERE ParamName = '" & SettingName & "'"
            End If
        Else ' The above query returned no data, so the value does not yet exist in database
            ' So, use INSERT SQL definition
            If pValue <> "" Then
                pSQLCmd = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ('" & pValue & "','" & SettingName & "')"
            Else
                pSQLCmd = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ( NULL ,'" & SettingName & "')"
            End If
        End If
        gf_ExecuteQuery(pcnGlobal, pSQLCmd)

    End Sub

    ''' <summary>
    ''' Same upsert as gf_WriteSettings, for the Main version key.
    ''' </summary>
    Public Sub gf_WriteSettingsMain(ByRef pcnGlobal As OleDbConnection, ByVal ParamName As String, ByVal pValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "")
        Dim pSQLCmd As String = String.Empty, pCount As Long = 0, SettingName As String

        SettingName = String.Empty

        'For most parameters we now use the BQWS2015_ prefix, but for Main which is the DB Version, we do not use this prefix

        If IsUserPref Then
            If ParamName.ToUpper.StartsWith("GENERAL") Then
                SettingName = ParamName.ToUpper
            Else
                SettingName = "BQWS2015_" & UserID & "_" & ParamName.ToUpper
            End If
        Else
            If ParamName.ToUpper.StartsWith("GENERAL") Then
                SettingName = ParamName.ToUpper
            Else
                SettingName = ParamName.ToUpper
            End If
        End If
        SettingName = Replace(SettingName, "'", "''")

        pSQLCmd = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & SettingName & "';"
        On Error Resume Next
        pCount = gf_ExecuteQueryScalar(pSQLCmd, pcnGlobal)
        Err.Clear()

        pValue = gf_CleanString(pValue)

        If pCount > 0 Then ' If the above query returned a row of data, value already exists in database
            ' So, just update
            If pValue <> "" Then
                pSQLCmd = "UPDATE BQSTable SET ParamValue ='" & pValue & "' WHERE ParamName = '" & SettingName & "'"
            Else
                pSQLCmd = "UPDATE BQSTable SET ParamValue = NULL WHERE ParamName = '" & SettingName & "'"
            End If
        Else ' The above query returned no data, so the value does not yet exist in database
            ' So, use INSERT SQL definition
            If pValue <> "" Then
                pSQLCmd = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ('" & pValue & "','" & SettingName & "')"
            Else
                pSQLCmd = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ( NULL ,'" & SettingName & "')"
            End If
        End If
        gf_ExecuteQuery(pcnGlobal, pSQLCmd)

    End Sub




#Region "Event Log File"

#End Region




    Public Function gf_GetGroupSettings(ByRef pcnGlobal As OleDbConnection, UserID As String, ByRef KeyName As String, defValue As String) As String

        Dim pSQLCmd As String, pValue As String
        On Error Resume Next

        ' Always reads the per-user key with the UserID uppercased. It never reads GENERAL or
        ' unprefixed names.
        Dim SettingName As String = "BQWS2015_" & UserID.ToUpper & "_" & KeyName.ToUpper

        pSQLCmd = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(SettingName, "'", "''") & "';"

        pValue = gf_ExecuteQueryScalar(pSQLCmd, pcnGlobal)

        If pValue.Trim = "" Then

            pValue = defValue

        End If

        gf_GetGroupSettings = pValue.Trim

    End Function








#Region "Extract custom labels from database"
#End Region











End Module
