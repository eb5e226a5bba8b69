' Provides the shared helpers of a web admin site: settings kept in the BQSTable table or in an
' INI-style file named by Session("gs_SettingPath"), pipe-delimited permission strings with
' built-in defaults, invoice numbers rewritten into a brace form, per-session labels and flags, an
' update check over HTTP, an append-only log file and file-system ACL grants. Most routines take
' their database connection from Session("cnGlobal"), so that key and gs_SettingPath must be set
' before they run. gp_GetWebiSettings drives gp_GetLastInvNum, which normalises through
' gp_AddCurlyBrackets, while gp_IsBQSecurityOn reads gf_GetSecuritySettings, which falls back on
' gf_getDefaultSecuritySettings.
Imports System.Data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic.ControlChars

Public Module mdlGProc
    ''' <summary>
    ''' Public fields of a Module exist once per application domain, so every session and request
    ''' shares them, unlike the Session values set by the routines below.
    ''' </summary>
    Public gb_CheckEmpty As Boolean = False
    Public gi_AutoProjectID As Short = 0
    Public gs_LastProjectID As String = ""
    Public AutoProjectID As Boolean = False
    ''' <summary>
    ''' Address of the plain-text manifest that gp_GetUpdates downloads and reads line by line.
    ''' </summary>
    Public Const gc_PatchUpdateURL As String = "https://updates.example/UserService/WS2015Updates.txt"
    Public gs_lastDraftInvNum As String
    ''' <summary>
    ''' Written by gp_UpdateInvoiceNum and gp_GetLastInvNum; being shared, a value stored while
    ''' serving one session is what every other session sees next.
    ''' </summary>
    Public gs_LastInvNum As String

#Region "Security"

    ''' <summary>
    ''' Returns the pipe-delimited flag string for one module and employee. A stored row wins; a
    ''' missing or blank row falls back on gf_getDefaultSecuritySettings with level S when the
    ''' trimmed, uppercased employee ID is SUPERVISOR and H for everyone else. Module 0 strings
    ''' begin with one extra field before the first pipe, which RemovePWDField strips. Any exception
    ''' raised inside the Try yields an empty string.
    ''' </summary>
    Public Function gf_GetSecuritySettings(moduleID As Integer, empID As String, Conn As OleDbConnection, Optional RemovePWDField As Boolean = True) As String

        Dim sql As String : Dim SecuritySettings As String = "", pwd As String : Dim userName As String

        ' The employee ID has its single quotes doubled before it goes into the literal; moduleID
        ' is an Integer and is concatenated as plain digits.
        sql = "SELECT Settings FROM SecurityTable WHERE ModuleID=" & moduleID & " AND EmployeeID='" & Replace(empID, "'", "''") & "';"

        Try

            SecuritySettings = gf_ExecuteQueryScalar(sql, Conn)

            ' A Nothing result is turned into an empty string so the blank test below sends it
            ' down the default path.
            If SecuritySettings Is Nothing Then SecuritySettings = ""

            If SecuritySettings <> "" Then

                If moduleID = 0 Then 'this is otherr settings. The password and UserID must be encrypted.

                    If RemovePWDField Then

                        ' Drops everything up to and including the first pipe, so a stored
                        ' "P|1|0|" reaches the caller as "1|0|". With no pipe, IndexOf gives -1,
                        ' zero characters are removed and the value comes back unchanged.
                        SecuritySettings = SecuritySettings.Remove(0, SecuritySettings.IndexOf("|") + 1)

                    Else

                        ' Keeps the field before the first pipe for DoDecrypt. With no pipe,
                        ' IndexOf returns -1 and Substring throws, which the Catch turns into an
                        ' empty result.
                        pwd = SecuritySettings.Substring(0, SecuritySettings.IndexOf("|"))

                        ' Remove(0, index) keeps the pipe itself, so the rejoined string still has
                        ' its separator: stored "P|1|0|" becomes the decrypted P followed by
                        ' "|1|0|".
                        userName = SecuritySettings.Remove(0, SecuritySettings.IndexOf("|"))

                        pwd = DoDecrypt(pwd)

                        ' Both parts are trimmed before joining, which drops spaces around the
                        ' decrypted field and after the last flag.
                        SecuritySettings = pwd.Trim + userName.Trim

                    End If
                Else
                End If
            Else
                'if settings is blank. It may not existed
                If empID.Trim.ToUpper = "SUPERVISOR" Then
                    ' Defaults for module 0 begin with the employee ID as their first field,
                    ' matching the stored layout, so the same pipe-stripping can apply to them
                    ' below.
                    SecuritySettings = gf_getDefaultSecuritySettings(empID, "S", moduleID)
                Else
                    SecuritySettings = gf_getDefaultSecuritySettings(empID, "H", moduleID)
                End If

                ' Only module 0 carries the leading field; for the supervisor default
                ' "SUPERVISOR|0|1|…" this leaves "0|1|…". Defaults for other modules are returned
                ' whole.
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
    ''' Returns a fixed string of 0 and 1 flags separated by pipes, chosen by level and module
    ''' number. Levels S and H each list modules 0 to 46, and for module 0 the employee ID is placed
    ''' ahead of the flags. Levels M and L, any other level and any module outside 0 to 46 fall
    ''' through to the empty string at the end. The level is trimmed and uppercased first, so " s "
    ''' selects S.
    ''' </summary>
    Public Function gf_getDefaultSecuritySettings(empID As String, level As String, moduleID As Integer) As String

        Dim sSettings As String = String.Empty

        Select Case level.Trim.ToUpper

            Case "S"  'Supervisor
                Select Case moduleID


                    Case 0 ' Other Settings

                        ' After gf_GetSecuritySettings strips the ID field, the first flag of this
                        ' string is the character gp_IsBQSecurityOn reads, which is 0 here and 1
                        ' in the H string for module 0.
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

                        ' Same layout as the S entry for module 0, one leading ID field and then
                        ' the flags, but with a different pattern of zeros.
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
                        ' Differs from the S string for module 8 only in the fourteenth position,
                        ' which is 0 here.
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|"

                    Case 9
                        Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"

                    Case 10
                        ' Position 15 is 0 here, while the S string for module 10 has 1 there;
                        ' both end in 0.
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

                        ' All eight flags are 1, whereas the S string for module 22 ends in 0.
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
                        ' The first flag is 0 here and 1 in the S string for module 28; the other
                        ' five match.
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

            ' Levels M and L have no entries, so their Select falls through to the empty default
            ' below.
            Case "M"  'Level of access
                Select Case moduleID
                    Case Else

                End Select

            Case "L"
                Select Case moduleID
                    Case Else

                End Select


        End Select

        ' Reached only when no Case returned; sSettings is never assigned, so the result is an
        ' empty string, which gf_GetSecuritySettings passes on unchanged because stripping up to a
        ' missing pipe removes nothing.
        Return sSettings

    End Function

#End Region

#Region "Strings and Dates"

    ''' <summary>
    ''' Trims spaces at both ends and doubles each single quote so the value can sit inside a quoted
    ''' SQL literal: " it's " becomes "it''s". A Nothing input returns an empty string, since VB
    ''' Trim and Len treat Nothing as empty.
    ''' </summary>
    Public Function gf_CleanString(sInput As String) As String
        Dim lIndexString As Integer, lCleaned As String = String.Empty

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

    ''' <summary>
    ''' Clears and reassigns the data source before DataBind, so the grid renders the rows pTable
    ''' holds at this call; later changes to the table show only after another DataBind.
    ''' </summary>
    Public Sub BindGrid(ByRef grid As System.Web.UI.WebControls.DataGrid, ByRef pTable As DataTable)

        grid.DataSource = Nothing
        grid.DataSource = pTable
        grid.DataBind()
    End Sub

    ''' <summary>
    ''' Upserts one row of BQSTable: counts rows with the mapped name, then issues UPDATE when any
    ''' exist or INSERT otherwise, storing an empty value as NULL. A key that starts with GENERAL,
    ''' in any case, is stored uppercased as is; any other key gets the fixed prefix below, plus the
    ''' user ID and an underscore when IsUserPref is set. For example, key "Max_Records" without
    ''' IsUserPref maps to the prefix followed by MAX_RECORDS.
    ''' </summary>
    Public Sub gf_WriteSettings(ByRef pcnGlobal As OleDbConnection, ByVal ParamName As String, ByVal pValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "")
        Dim pSQLCmd As String = String.Empty, pCount As Long = 0, SettingName As String

        SettingName = String.Empty
        If IsUserPref Then
            If ParamName.ToUpper.StartsWith("GENERAL") Then
                SettingName = ParamName.ToUpper
            Else
                ' The user ID goes in as given, while gf_GetSettings and gf_GetGroupSettings
                ' uppercase theirs when reading, so a stored name matches those readers only when
                ' the ID passed here is already upper case.
                SettingName = "BQWS2015_" & UserID & "_" & ParamName.ToUpper
            End If
        Else
            If ParamName.ToUpper.StartsWith("GENERAL") Then
                SettingName = ParamName.ToUpper
            Else
                SettingName = "BQWS2015_" & ParamName.ToUpper
            End If
        End If
        ' Quotes in the name are doubled for the SQL literal here; the value gets the same
        ' treatment separately through gf_CleanString below, which also trims it.
        SettingName = Replace(SettingName, "'", "''")

        pSQLCmd = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & SettingName & "';"
        ' On Error Resume Next covers only the count. A failed count is raised to the caller
        ' instead of taking the INSERT path, and errors from the final write reach the caller
        ' too.
        On Error Resume Next
        ' The count is requested with the "Integer" argument and held in the Long pCount.
        pCount = gf_ExecuteQueryScalar(pSQLCmd, pcnGlobal, "Integer")
        Dim pCountError As Exception = Err.GetException()
        Err.Clear()
        On Error GoTo 0
        If pCountError IsNot Nothing Then Throw pCountError

        ' Because gf_CleanString trims, a value of only spaces counts as empty and is stored as
        ' NULL.
        pValue = gf_CleanString(pValue)

        ' Any positive count updates every row carrying that name, so duplicate rows all receive
        ' the same value.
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
    ''' Same upsert as gf_WriteSettings, except that a key which is neither GENERAL-prefixed nor a
    ''' user preference is stored uppercased with no prefix, and the count runs without a type
    ''' argument. The On Error Resume Next below stays in force to the end, so a failed count leaves
    ''' pCount at 0 and takes the INSERT path, and a failed write is skipped without any error
    ''' reaching the caller.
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


    ''' <summary>
    ''' Rewrites an invoice number so its numeric part sits in braces, stores the result in
    ''' Miscellaneous.LastInvNum and returns it. It finds the first digit (1-based, 9999 when none)
    ''' and the first character with a code in 33 to 47, 65 to 90 or 97 to 126. When a digit comes
    ''' first, the text from the first such character on is kept as a suffix; otherwise the text
    ''' before the first digit is kept as a prefix. Any exception returns Nothing.
    ''' </summary>
    Friend Function gp_AddCurlyBrackets(Session As System.Web.SessionState.HttpSessionState, pLastInvNum As String) As String

        Dim pRow As DataRow
        Try

            Dim iPointer As Short, iFirstNum As Short, iPointer1 As Short

            Dim oTempLastInvNum As String, pSuffix As String
            Dim iFirstLetter As Short

            Dim oSQL As String

            Dim pNewInvNum As String

            'Format of invoice pLastInvNum is something like 10001
            'This function puts the numeric part of pLastInvNum in curly brackets

            'If blank, no need to work on it, just give a default starter - is a fresh one
            If Trim(pLastInvNum) = "" Then
                ' A blank input still reaches the UPDATE below, so the table is reset to "{1000}".
                gp_AddCurlyBrackets = "{1000}"
            Else

                pNewInvNum = Trim(pLastInvNum)

                iFirstNum = 9999    'we assume invoice can be 9999 digits?
                ' Takes the lowest InStr position over the ten digit characters; InStr returns 0
                ' when a digit is absent, so 0 is skipped and 9999 remains when there is no digit.
                For iPointer1 = 0 To 9
                    '0 to 9
                    iPointer = InStr(1, pNewInvNum, CStr(iPointer1))
                    'for 0 to 9, find lowest
                    If iPointer < iFirstNum And iPointer <> 0 Then
                        iFirstNum = iPointer
                    End If
                Next

                ' Test case: Last Invoice Number: X
                iFirstLetter = 9999
                ' Only these three code ranges are searched, so spaces and codes 48 to 64, such as
                ' ':', '?' and '@', never count as the first letter.
                For iPointer1 = 33 To 47
                    ' !>?@ and so on
                    iPointer = InStr(1, pNewInvNum, Chr(iPointer1))
                    If iPointer < iFirstLetter And iPointer <> 0 Then
                        iFirstLetter = iPointer
                    End If
                Next iPointer1

                For iPointer1 = 65 To 90
                    ' A to Z
                    iPointer = InStr(1, pNewInvNum, Chr(iPointer1))
                    If iPointer < iFirstLetter And iPointer <> 0 Then
                        iFirstLetter = iPointer
                    End If
                Next iPointer1

                For iPointer1 = 97 To 126
                    ' a to z and so on 
                    iPointer = InStr(1, pNewInvNum, Chr(iPointer1))
                    If iPointer < iFirstLetter And iPointer <> 0 Then
                        iFirstLetter = iPointer
                    End If
                Next iPointer1

                ' With no such character, Val reads the number and ignores spaces, so " 0042 "
                ' becomes "{42}" and "10001" becomes "{10001}".
                If iFirstLetter = 9999 Then
                    ' if no characters found
                    pLastInvNum = "{" & Val(pLastInvNum) & "}"
                Else

                    Select Case iFirstNum
                        ' Digit first: "123AB" has its first letter at 4, so the suffix is the
                        ' last 5-4+1 = 2 characters "AB", the numeric part is Left 3 = "123", and
                        ' the result is "{123}AB".
                        Case 1  'if the first character is a digit
                            pSuffix = Right(pNewInvNum, Len(Trim(pLastInvNum)) - iFirstLetter + 1)  'extract Remainder," "from the right
                            oTempLastInvNum = Left(pNewInvNum, iFirstLetter - 1)    'extract numeric part from left
                            oTempLastInvNum = Val(oTempLastInvNum)  'make sure that all leading zeros are taken out                    
                            pLastInvNum = "{" & oTempLastInvNum & "}" & pSuffix
                        Case Else
                            ' A value with letters but no digit gets a "0" appended, and its last
                            ' character becomes the first digit: "X" turns into "X0" with
                            ' iFirstNum 2.
                            If iFirstNum = 9999 Then 'if there are no digits at all, add 0 at end before proceeding
                                pNewInvNum = pNewInvNum & CStr("0")
                                pLastInvNum = pNewInvNum
                                iFirstNum = Len(pNewInvNum)
                            End If

                            ' Letter first: "INV0042" has its first digit at 4, giving "INV" in
                            ' pSuffix, a remainder of 7-4+1 = 4 characters "0042", and the result
                            ' "INV{42}". For "X0" the result is "X{0}".
                            pSuffix = Left(pNewInvNum, iFirstNum - 1)   'extract prefix
                            oTempLastInvNum = Right(pNewInvNum, Len(Trim(pLastInvNum)) - iFirstNum + 1)  'extract Remainder," "from the right
                            oTempLastInvNum = Val(oTempLastInvNum)  'make sure that all leading zeros are taken out
                            pLastInvNum = pSuffix & "{" & oTempLastInvNum & "}" 'Add prefix because that's the reason we're here

                    End Select
                End If

                pLastInvNum = Trim(pLastInvNum)

                gp_AddCurlyBrackets = pLastInvNum
            End If

            oSQL = String.Empty

            ' The UPDATE has no WHERE clause, so every row of Miscellaneous receives the value; an
            ' exception here also sends Nothing back through the Catch.
            gf_ExecuteQuery(Session("cnGlobal"), "UPDATE Miscellaneous SET LastInvNum = '" & Replace(gp_AddCurlyBrackets, "'", "''") & "';")
        Catch ex As Exception

            ' gp_GetLastInvNum stores this return value into the session as it is, Nothing
            ' included.
            gp_AddCurlyBrackets = Nothing
        Finally
            pRow = Nothing
        End Try

    End Function


#Region "Event Log File"

    ''' <summary>
    ''' Appends one line to a monthly text log when the LogEvents setting is present and true. Each
    ''' line holds the current time and the user, module, action and entry IDs, each followed by
    ''' "~ö~". The folder is LogPath when it exists, otherwise the application's physical path.
    ''' Every setting is reread from the INI-style file on each call, and failures while opening or
    ''' writing the file are swallowed.
    ''' </summary>
    Public Sub WriteToEventLogFile(strUserID As String, strModuleID As String, strActionType As String, strEntryID As String)

        Dim logFileName As String, logPath As String
        ' Checking verbose level & available folder to write to 
        If (String.IsNullOrEmpty(ff_GetSettings("APPSETTINGS", "LogEvents", HttpContext.Current.Session("gs_SettingPath")))) Then
            Exit Sub
        End If

        ' CBool accepts "True", "False" or a number; any other text throws out of this Sub,
        ' because this check sits outside the Try.
        If Not CBool(ff_GetSettings("APPSETTINGS", "LogEvents", HttpContext.Current.Session("gs_SettingPath"))) Then
            Exit Sub
        End If

        If (String.IsNullOrEmpty(ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath")))) Then
            logPath = My.Request.PhysicalApplicationPath
        Else
            logPath = ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))
        End If

        'Check if this folder exists. Default to the application's physical path if not
        If System.IO.Directory.Exists(logPath) = False Then
            logPath = My.Request.PhysicalApplicationPath
        End If

        ' Ensures a trailing backslash so the file name can be appended directly.
        If Not logPath.EndsWith("\") Then
            logPath = logPath & "\"
        End If

        If UCase(ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))) = "JET" Then
            logFileName = ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
            ' Dir returns just the file-name part when that database file exists and an empty
            ' string when it does not, in which case the log name starts with the suffix alone.
            logFileName = Dir(logFileName)
        Else
            logFileName = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
        End If

        ' Month and year are joined with no padding or separator, so month 3 gives "3" followed by
        ' the four-digit year and month 11 gives "11" followed by it.
        logFileName = logFileName & "_Log_WS2015_" & Month(Today) & Year(Today) & ".txt"
        Dim logWriter As System.IO.StreamWriter = Nothing
        Try
            Dim strLogEntry As String = strUserID & "~ö~" & strModuleID & "~ö~" & strActionType & "~ö~" & strEntryID

            ' Opened in append mode with the system's default ANSI encoding, so the "ö" in the
            ' separator is written in that code page.
            logWriter = New System.IO.StreamWriter(logPath & logFileName, True, System.Text.Encoding.Default)
            logWriter.WriteLine(System.DateTime.Now & "~ö~" & strLogEntry & "~ö~")
        Catch ex As Exception
        Finally
            ' Close sits in its own Try because logWriter is still Nothing when the constructor
            ' threw.
            Try
                logWriter.Close()
            Catch ex1 As Exception
            End Try
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Reads one ParamValue from BQSTable by mapped name and returns it trimmed, or defValue when
    ''' the stored value is blank. Keys starting with GENERAL are uppercased as is; user preferences
    ''' get the fixed prefix, the uppercased user ID and an underscore; other keys are uppercased
    ''' with no prefix. On Error Resume Next covers the whole body, so a failing step is skipped and
    ''' execution carries on with whatever pValue holds.
    ''' </summary>
    Public Function gf_GetSettings(ByRef pcnGlobal As OleDbConnection, ByRef KeyName As String, ByVal defValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "") As String
        Dim pSQLCmd As String, pValue As String
        On Error Resume Next

        pValue = defValue
        Dim SettingName As String

        If (IsUserPref) Then
            If KeyName.ToUpper.StartsWith("GENERAL") Then
                SettingName = KeyName.ToUpper
            Else
                SettingName = "BQWS2015_" & UserID.ToUpper & "_" & KeyName.ToUpper
            End If
        Else
            If KeyName.ToUpper.StartsWith("GENERAL") Then
                SettingName = KeyName.ToUpper
            ElseIf KeyName.ToUpper.StartsWith("MODULE") Then
                ' KeyName is ByRef, so the caller's variable loses its "MODULE_" text as well.
                ' Replace is case-sensitive, so only an upper-case "MODULE_" is removed even
                ' though the test above ignores case.
                KeyName = KeyName.Replace("MODULE_", "")
                SettingName = KeyName.ToUpper
            Else
                SettingName = KeyName.ToUpper
            End If
        End If

        pSQLCmd = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(SettingName, "'", "''") & "';"

        pValue = gf_ExecuteQueryScalar(pSQLCmd, pcnGlobal)

        ' A value that is blank after trimming selects defValue, and a Nothing defValue becomes an
        ' empty string so the Trim below has a string to work on.
        If (pValue.Trim = "" Or pValue Is Nothing) Then
            If defValue Is Nothing Then defValue = ""
            pValue = defValue
        End If

        gf_GetSettings = pValue.Trim

    End Function

    ''' <summary>
    ''' Formats as month/day/year with no zero padding: month 3, day 9 gives "3/9/" followed by the
    ''' year. Any error returns the fixed literal below instead.
    ''' </summary>
    Public Function MakeUSDATE(inDate As Date) As String
        On Error Resume Next
        MakeUSDATE = inDate.Month & "/" & inDate.Day & "/" & inDate.Year
        If Err.Number <> 0 Then MakeUSDATE = "01/01/100"
    End Function

    ''' <summary>
    ''' Returns the OLE Automation serial number of the date as text. The Double is turned into a
    ''' string under the current culture, so any comma is replaced by a period: "12,25" becomes
    ''' "12.25".
    ''' </summary>
    Public Function gf_GetDecimalDate(pDate As Date) As String

        gf_GetDecimalDate = ""

        On Error Resume Next
        Dim db1 As String = pDate.ToOADate()
        db1 = db1.Replace(Global.Microsoft.VisualBasic.ChrW(44), Global.Microsoft.VisualBasic.ChrW(46))
        gf_GetDecimalDate = db1
    End Function

    ''' <summary>
    ''' Reads a per-user setting whose name is always the fixed prefix, the uppercased user ID, an
    ''' underscore and the uppercased key, without the GENERAL exception gf_GetSettings makes. A
    ''' blank stored value returns defValue, trimmed in the same way.
    ''' </summary>
    Public Function gf_GetGroupSettings(ByRef pcnGlobal As OleDbConnection, UserID As String, ByRef KeyName As String, defValue As String) As String

        Dim pSQLCmd As String, pValue As String
        On Error Resume Next

        Dim SettingName As String = "BQWS2015_" & UserID.ToUpper & "_" & KeyName.ToUpper

        pSQLCmd = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(SettingName, "'", "''") & "';"

        pValue = gf_ExecuteQueryScalar(pSQLCmd, pcnGlobal)

        If pValue.Trim = "" Then

            pValue = defValue

        End If

        gf_GetGroupSettings = pValue.Trim

    End Function

    ''' <summary>
    ''' With UpdateType "PROJ", records InvNum as the last project ID in the session and in the
    ''' LAST_PROJECTID setting, which is stored under the prefixed name since it does not start with
    ''' GENERAL. Any other type writes InvNum to Miscellaneous.LastInvNum and mirrors it into the
    ''' shared gs_LastInvNum and the session. The comparison is case-sensitive, so "proj" takes the
    ''' invoice path.
    ''' </summary>
    Public Sub gp_UpdateInvoiceNum(ByVal session As System.Web.SessionState.HttpSessionState, Optional ByVal UpdateType As String = "INV", Optional ByVal InvNum As String = "")

        Dim SqlCmd As String

        If UpdateType = "PROJ" Then

            session("LastProjectID") = InvNum
            gf_WriteSettings(session("cnGlobal"), "LAST_PROJECTID", session("LastProjectID"), False)

        Else


            SqlCmd = "SELECT Count(VersionNum) FROM Miscellaneous;"

            ' The count is used as a Boolean: any non-zero count updates every row, since the
            ' UPDATE has no WHERE clause, and zero inserts a single row.
            If gf_ExecuteQueryScalar(SqlCmd, session("cnGlobal"), "Integer") Then
                SqlCmd = "UPDATE Miscellaneous SET LastInvNum ='" & Replace(InvNum, "'", "''") & "'"
            Else
                SqlCmd = "INSERT INTO Miscellaneous (LastInvNum) VALUES ('" & Replace(InvNum, "'", "''") & "')"
            End If

            gf_ExecuteQuery(session("cnGlobal"), SqlCmd)
            gs_LastInvNum = InvNum
            session("LastInvNum") = InvNum

        End If


    End Sub

    ''' <summary>
    ''' Loads the last invoice number into Session("LastInvNum") and gs_LastInvNum, converting it to
    ''' brace form when needed, then loads the last draft number into Session("LastDraftInvNum").
    ''' gp_cnGlobal(True) runs before the session connection is queried. A blank stored number
    ''' starts at "1000", which gp_AddCurlyBrackets turns into "{1000}" and writes back to the
    ''' table.
    ''' </summary>
    Public Sub gp_GetLastInvNum(ByVal session As System.Web.SessionState.HttpSessionState, ReadMiscTable As Integer)

        Dim InvNum As String = ""
        gs_LastInvNum = "1000"

        gp_cnGlobal(True)

        InvNum = gf_ExecuteQueryScalar("SELECT Miscellaneous.LastInvNum from Miscellaneous", session("cnGlobal"))
        If Trim(InvNum) = "" Then InvNum = "1000"
        gs_LastInvNum = InvNum

        ' IndexOf returns 0 when "}" is the first character, so such a value is still sent through
        ' gp_AddCurlyBrackets.
        If InvNum.IndexOf("}") > 0 Then
            ' no need to call Add curly funciton
        Else

            InvNum = gp_AddCurlyBrackets(session, InvNum)
        End If

        session("LastInvNum") = InvNum
        gs_LastInvNum = InvNum

        Dim LastDraftInvNum As String = "1000"
        ' Reading and then writing back the same value makes sure a GENERAL_LASTDRAFTINVNUM row
        ' exists; the first time it is created with "1000".
        LastDraftInvNum = gf_GetSettings(session("cnGlobal"), "GENERAL_LASTDRAFTINVNUM", "1000", False)
        gf_WriteSettings(session("cnGlobal"), "GENERAL_LASTDRAFTINVNUM", LastDraftInvNum, False)

        session("LastDraftInvNum") = LastDraftInvNum

    End Sub

    ''' <summary>
    ''' Downloads the update manifest, compares the version it lists with the running assembly's
    ''' file version and returns a message string. A newer version that is not mandatory returns an
    ''' availability message when MessageOnly is True; every other newer case returns empty. When
    ''' nothing newer is listed, a "latest version" message is returned if MessageOnly is False and
    ''' an empty string if it is True. Any exception, including a download that yields Nothing,
    ''' returns an empty string.
    ''' </summary>
    Public Function gp_GetUpdates(Optional MessageOnly As Boolean = False) As String

        Try
            Dim strTextUpdates As String = "", strMsg As String = "", NewContent As Boolean = False
            strTextUpdates = gf_GetWebDoc(gc_PatchUpdateURL, False)


            Do


                ' Line feeds are removed and the text is split on carriage returns, so CRLF and
                ' CR-only files both give one element per line, while an LF-only file becomes one
                ' line.
                strTextUpdates = strTextUpdates.Replace(Global.Microsoft.VisualBasic.ChrW(10), "")

                Dim arrLines() As String, ServerMajor As String, ServerMinor As String, ServerBuild As String, ServerInstallFile As String, ServerIsMandatory As String,
                vMajor As String, vMinor As String, vBuild As String

                Dim ServerIsMandatoryEB As String, LatestBuildDateEB As String, LatestVersionEB As String, InstallFileNameEB As String, PackageSizeEB As String, PackageSHA1EB As String, ReleaseNoteEB As String

                ServerMajor = String.Empty
                ServerMinor = String.Empty
                ServerBuild = String.Empty
                ServerInstallFile = String.Empty
                ServerIsMandatory = String.Empty
                ServerIsMandatoryEB = String.Empty
                LatestBuildDateEB = String.Empty
                LatestVersionEB = String.Empty
                InstallFileNameEB = String.Empty
                PackageSizeEB = String.Empty
                PackageSHA1EB = String.Empty
                ReleaseNoteEB = String.Empty

                vMajor = String.Empty
                vMinor = String.Empty
                vBuild = String.Empty


                arrLines = strTextUpdates.Split(ControlChars.Cr)

                ' Values come from the odd indexes 1 to 23, so the manifest needs at least 24
                ' lines; a shorter one with more than one line throws IndexOutOfRange into the
                ' outer Catch. A one-line manifest leaves the fields empty, and CInt("") below
                ' throws into the same Catch.
                If UBound(arrLines) > 0 Then

                    ServerMajor = arrLines(1)
                    ServerMinor = arrLines(3)
                    ServerBuild = arrLines(5)
                    ServerInstallFile = arrLines(7)
                    ServerIsMandatory = arrLines(9)
                    ServerIsMandatoryEB = arrLines(11)
                    LatestBuildDateEB = arrLines(13)
                    LatestVersionEB = arrLines(15)
                    InstallFileNameEB = arrLines(17)
                    PackageSizeEB = arrLines(19)
                    PackageSHA1EB = arrLines(21)
                    ReleaseNoteEB = arrLines(23)
                End If

                Dim RunningAssembly As String

                Try

                    RunningAssembly = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

                    If RunningAssembly Is Nothing Or RunningAssembly = "" Or RunningAssembly = "0.0.0.0" Then
                        RunningAssembly = ff_GetSettings("APPSETTINGS", "AppVer", HttpContext.Current.Session("gs_SettingPath"))
                        ' A version with fewer than three dotted parts makes the indexing below
                        ' throw, and the inner Catch returns an empty string.
                        Dim strVersion() As String = RunningAssembly.Split("."c)
                        If strVersion.Length > 0 Then
                            vMajor = strVersion(0)
                            vMinor = strVersion(1)
                            vBuild = strVersion(2)
                        Else
                            gp_GetUpdates = ""
                            Exit Function
                        End If
                    Else
                        ' The Integer version parts are stored as strings here and turned back
                        ' into numbers by CInt in the comparison.
                        vMajor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart()
                        vMinor = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart()
                        vBuild = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart()
                    End If

                Catch ex As Exception

                    gp_GetUpdates = String.Empty
                    Exit Function

                End Try

                'check if a new version is available
                If CInt(ServerMajor) > CInt(vMajor) Or (CInt(ServerMajor) = CInt(vMajor) And (CInt(ServerMinor) > CInt(vMinor) Or (CInt(ServerMinor) = CInt(vMinor) And CInt(ServerBuild) > CInt(vBuild)))) Then

                    ' Reached only when the listed version is newer, compared by major, then
                    ' minor, then build: 2.1.5 beats 2.1.3 and 3.0.0 beats 2.9.9, but 2.1.3
                    ' against 2.1.3 does not. A mandatory flag of exactly "1" returns empty; any
                    ' other text is handled as optional.
                    If ServerIsMandatory <> "1" Then
                        strTextUpdates = ""
                        If MessageOnly Then

                            Dim strServerVersion As String = ServerMajor & "." & ServerMinor & "." & ServerBuild
                            Dim strVersion As String = vMajor & "." & vMinor & "." & vBuild

                            ' The product name in the message comes from
                            ' Session("gs_MyProductName").
                            strMsg = "Free update is available for " & HttpContext.Current.Session("gs_MyProductName") & ". Please download this update on your web server via the Web Suite 2007 Server Manager. Downloaded patch must be installed on the web server."
                            gp_GetUpdates = strMsg
                            Exit Function

                        End If
                    Else

                        gp_GetUpdates = ""
                        Exit Function

                    End If

                    gp_GetUpdates = String.Empty
                    Exit Function
                End If

                ' NewContent starts False and is not set True before this test, so the loop ends
                ' after its first pass.
                If NewContent = False Then Exit Do

                ' get update again from the web
                strTextUpdates = gf_GetWebDoc(gc_PatchUpdateURL, False)
                NewContent = False

            Loop

            'if no update available
            If MessageOnly = False Then
                ' When nothing newer is listed and MessageOnly is True, strMsg stays empty and an
                ' empty string is returned.
                strMsg = "You are using the latest version of " & HttpContext.Current.Session("gs_MyProductName") & "."
            End If

            gp_GetUpdates = strMsg

        Catch ex As Exception

            gp_GetUpdates = String.Empty

        End Try

    End Function

    ''' <summary>
    ''' Sends a GET with a 5-second timeout, optionally through a proxy with plain or domain
    ''' credentials, and returns the response body decoded as UTF-7. With ShowProgress True the body
    ''' is not read and an empty string comes back. Any exception, such as a timeout or an HTTP
    ''' error status raised by GetResponse, returns Nothing, which callers need to check before
    ''' using the text.
    ''' </summary>
    Public Function gf_GetWebDoc(URL As String, Optional UseProxy As Boolean = False, Optional ProxyAddress As String = "", Optional ProxyPort As Integer = 0, Optional UserName As String = "", Optional PassWord As String = "", Optional Domain As String = "", Optional ShowProgress As Boolean = False) As String


        Dim strHTMLDoc As String
        Try

            Dim objSR As System.IO.StreamReader, AResponse As System.Net.WebResponse, ARequest As System.Net.WebRequest
            Dim myRead() As Byte

            strHTMLDoc = String.Empty

            ReDim myRead(999)

            ARequest = System.Net.WebRequest.Create(URL)

            ' #### Enable Proxy
            If UseProxy Then
                ' ProxyAddress and ProxyPort are passed through as given; the overload that takes
                ' a domain is used only when Domain is not empty.
                Dim myProxy As New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    myProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    myProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If

                ' Assign the proxy to the request

                ARequest.Proxy = myProxy

            End If
            ARequest.Method = "GET"
            ARequest.Timeout = 5000 '1000 = 1 sec
            AResponse = ARequest.GetResponse()

            Try
                If ShowProgress Then 'for Upgrade
                Else 'For general
                    ' The body is decoded as UTF-7 whatever charset the response declares.
                    objSR = New System.IO.StreamReader(AResponse.GetResponseStream(), System.Text.Encoding.UTF7)

                    strHTMLDoc = objSR.ReadToEnd()
                    objSR.Close()
                End If
            Finally
                ' Closing in Finally releases the response even when reading the stream throws.
                AResponse.Close()
            End Try


            Return strHTMLDoc

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Swaps the CSS left and top values of the month and day dropdowns when the current culture's
    ''' short date pattern is exactly "d/MM/yyyy" or "dd/MM/yyyy", so the day box appears where the
    ''' month box was. Other day-first patterns, such as "dd.MM.yyyy", leave the layout as it is.
    ''' Both positions are copied into temporaries first so neither is lost during the swap.
    ''' </summary>
    Public Sub gp_SetDDmonthDDdayLocation(ByRef ddMonth As System.Web.UI.WebControls.DropDownList, ByRef ddDay As System.Web.UI.WebControls.DropDownList)
        ' since the Windows Server 2008 R2 , the date format is changed to dd/MM/yyyy ; shouldSwapMonthDay() function does not work in W2008R2

        If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy" Or System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd/MM/yyyy" Then ' if DDMMYYY then exchange values to display Day dropdown box at lease to compare Project Manager who checks the time entry them is correct
            Dim tmpdayL = ddDay.Style.Item("left")
            Dim tmpdayT = ddDay.Style.Item("top")
            Dim tmpmonthL = ddMonth.Style.Item("left")
            Dim tmpmonthT = ddMonth.Style.Item("top")
            ddDay.Style.Item("left") = tmpmonthL
            ddDay.Style.Item("top") = tmpmonthT
            ddMonth.Style.Item("left") = tmpdayL
            ddMonth.Style.Item("top") = tmpdayT
        End If

    End Sub

    ''' <summary>
    ''' Builds an HTML fragment, a style block followed by a table, describing the current request
    ''' and the error. Request values and pErrMessage are HTML-encoded, but pErrSuggestion is
    ''' inserted as markup, which is how the default suggestion carries a "&lt;BR&gt;". It reads
    ''' HttpContext.Current, so calling it outside a request throws.
    ''' </summary>
    Public Function gf_BuildHTMLErrMsg(pErrMessage As String, Optional pErrSuggestion As String = "", Optional pReturnPage As String = "") As String
        Dim strb As New System.Text.StringBuilder
        If pErrSuggestion = "" Then
            pErrSuggestion = "Please refer to installation documentation or help file<BR>"
            pErrSuggestion &= "You can also visit Knowledge Base for more details."
        End If
        strb.Append("<style type=""text/css"">")
        strb.Append("<!--")
        strb.Append(".basix {")
        strb.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        strb.Append("font-size: 12px;")
        strb.Append("}")
        strb.Append(".header1 {")
        strb.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        strb.Append("font-size: 12px;")
        strb.Append("font-weight: bold;")
        strb.Append("color: #000099;")
        strb.Append("}")
        strb.Append(".tlbbkground1 {")
        strb.Append("background-color: #000099;")
        strb.Append("}")
        strb.Append("-->")
        strb.Append("</style>")

        strb.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        strb.Append("<tr bgcolor=""#eeeeee"">")
        strb.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")) & "</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.Url.AbsoluteUri) & "</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("SERVER_PORT")) & "</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("QUERY_STRING")) & "</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.DateTime.Now & " </td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE")) & " </td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(pErrMessage) & "</td>")
        strb.Append("</tr>")
        strb.Append("<tr>")
        strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
        strb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrSuggestion & "</td>")
        strb.Append("</tr>")

        ' The return row is added only when a page is given, and its link text is the same
        ' whatever page it points to.
        If pReturnPage <> "" Then
            strb.Append("<tr>")
            strb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
            strb.Append("<td bgcolor=""#FFFFFF"" class=""basix""><a href=""" & HttpUtility.HtmlAttributeEncode(pReturnPage) & """>Go to Company File Options</a></td>")
            strb.Append("</tr>")
        End If

        strb.Append("</table>")

        gf_BuildHTMLErrMsg = strb.ToString
    End Function

    ''' <summary>
    ''' Loads per-session settings in order: the invoice numbers through gp_GetLastInvNum, then
    ''' MaximumRecords with a default of "10000", then UseProjectCtrl.
    ''' </summary>
    Public Sub gp_GetWebiSettings()

        Dim UserID As String

        UserID = Microsoft.VisualBasic.UCase(HttpContext.Current.Session("gs_UserID"))

        gp_GetLastInvNum(HttpContext.Current.Session, -1)

        'some properties
        HttpContext.Current.Session("MaximumRecords") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "MAX_RECORDS", "10000", False)
        'Set session var to be used to add AutoProjectID
        Dim strAutoProjectID As String = ""
        strAutoProjectID = ff_GetSettings("APPSETTINGS", "ProjectControl", HttpContext.Current.Session("gs_SettingPath"))
        ' ProjectControl comes from the settings file; only an empty value or "-1" lets the
        ' database setting decide, and any other value turns project control off.
        If strAutoProjectID = "" Or strAutoProjectID = "-1" Then
            HttpContext.Current.Session("UseProjectCtrl") = True
            ' The Boolean True placed in the session is passed as defValue and becomes the string
            ' "True", so CBool gets "True" when no row exists; a stored value CBool cannot parse
            ' throws out of this Sub.
            HttpContext.Current.Session("UseProjectCtrl") = CBool(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "USE_PROJECT_CONTROL", HttpContext.Current.Session("UseProjectCtrl"), False))
        Else
            HttpContext.Current.Session("UseProjectCtrl") = False
        End If
    End Sub

#Region "Extract custom labels from database"
    ''' <summary>
    ''' Fills session keys with display captions from CustomLabel, one lookup per table name. Each
    ''' key first gets its built-in default, and a stored caption replaces it only when it is not
    ''' blank. Each lookup has its own empty Catch, so a failing query, or a Nothing result whose
    ''' Trim throws, keeps the default and the next lookup still runs.
    ''' </summary>
    Public Sub gp_GetCustomLabels()
        Dim CustLabel As String, SQL_String As String
        SQL_String = ""
        CustLabel = ""

        'COMPANY CUSTOM LABEL
        HttpContext.Current.Session("CompanyCustomLabel") = "Company"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("CompanyCustomLabel") = CustLabel
            End If
        Catch
        End Try

        'COMPANY MAIN EXPENSE TAX LABEL
        HttpContext.Current.Session("CMainExpenseTax") = "Main Expense Tax"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("CMainExpenseTax") = CustLabel
            End If
        Catch
        End Try

        'COMPANY MAIN SERVICE TAX LABEL
        HttpContext.Current.Session("CMainServiceTax") = "Main Service Tax"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("CMainServiceTax") = CustLabel
            End If
        Catch
        End Try

        'time entry CUSTOM LABEL
        HttpContext.Current.Session("TECustomLabel") = "Time Entry"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabel") = CustLabel
            End If
        Catch
        End Try

        'time entry flag 1 CUSTOM LABEL
        HttpContext.Current.Session("TECustomLabelFlag1") = "Flag 1"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabelFlag1") = CustLabel
            End If
        Catch
        End Try

        'time entry flag 2 CUSTOM LABEL
        HttpContext.Current.Session("TECustomLabelFlag2") = "Flag 2"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabelFlag2") = CustLabel
            End If
        Catch
        End Try

        'time entry flag 3 CUSTOM LABEL
        HttpContext.Current.Session("TECustomLabelFlag3") = "Flag 3"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabelFlag3") = CustLabel
            End If
        Catch
        End Try

        'Vendors Custom label
        HttpContext.Current.Session("VNDRCustonLabel") = "Vendor"
        ' The session key is spelled "VNDRCustonLabel", and readers need that same spelling to
        ' find the caption.
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("VNDRCustonLabel") = CustLabel
            End If
        Catch
        End Try

        'expense log
        HttpContext.Current.Session("ELCustomLabel") = "Expense Log"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("ELCustomLabel") = CustLabel
            End If
        Catch
        End Try

        HttpContext.Current.Session("gs_Project_CusLabels_0") = "Project"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("gs_Project_CusLabels_0") = CustLabel
            End If
        Catch
        End Try

        HttpContext.Current.Session("gs_Employee_CusLabels_0") = "Employee"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("gs_Employee_CusLabels_0") = CustLabel
            End If
        Catch
        End Try

        'expense code
        HttpContext.Current.Session("EC_CustomLabel") = "Expense"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("EC_CustomLabel") = CustLabel
            End If
        Catch
        End Try

        'Client
        HttpContext.Current.Session("Client_CustomLabel") = "Client"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("Client_CustomLabel") = CustLabel
            End If
        Catch
        End Try

        'Client Contact
        HttpContext.Current.Session("ClientCon_CustomLabel") = "Client Contact"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("ClientCon_CustomLabel") = CustLabel
            End If
        Catch
        End Try

        'Activity
        HttpContext.Current.Session("Activity_CustomLabel") = "Activity"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("Activity_CustomLabel") = CustLabel
            End If
        Catch
        End Try

        'Budget
        HttpContext.Current.Session("Budget_CustomLabel") = "Budget"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("Budget_CustomLabel") = CustLabel
            End If
        Catch
        End Try

        'Estimate
        HttpContext.Current.Session("Estimate_CustomLabel") = "Estimate"
        Try
            SQL_String = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
            CustLabel = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If CustLabel.Trim <> "" Then
                HttpContext.Current.Session("Estimate_CustomLabel") = CustLabel
            End If
        Catch
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Sets the session codes for compensated, holiday, sick and vacation activities and the number
    ''' of decimal places from fixed BQSTable parameter names, using the same default-then-override
    ''' pattern as gp_GetCustomLabels.
    ''' </summary>
    Public Sub gp_GetCustomActivities()
        Dim SQL_String As String, pValueCompHol As String
        SQL_String = ""

        'COMPENSATED ACTIVITY CODE
        HttpContext.Current.Session("Activity_COMP") = "GEN:COMP"
        Try
            SQL_String = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            pValueCompHol = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If pValueCompHol.Trim <> "" Then
                HttpContext.Current.Session("Activity_COMP") = pValueCompHol
            End If
        Catch
        End Try

        'HOLIDAY ACTIVITY CODE
        HttpContext.Current.Session("Activity_HOL") = "GEN:HOL"
        Try
            SQL_String = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            pValueCompHol = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If pValueCompHol.Trim <> "" Then
                HttpContext.Current.Session("Activity_HOL") = pValueCompHol
            End If
        Catch
        End Try

        'SICK ACTIVITY CODE
        HttpContext.Current.Session("Activity_SICK") = "GEN:SICK"
        Try
            SQL_String = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            pValueCompHol = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If pValueCompHol.Trim <> "" Then
                HttpContext.Current.Session("Activity_SICK") = pValueCompHol
            End If
        Catch
        End Try

        'VACATION ACTIVITY CODE
        HttpContext.Current.Session("Activity_VAC") = "GEN:VAC"
        Try
            SQL_String = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            pValueCompHol = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If pValueCompHol.Trim <> "" Then
                HttpContext.Current.Session("Activity_VAC") = pValueCompHol
            End If
        Catch
        End Try

        'Number of decimals
        HttpContext.Current.Session("No_Decimals") = 2
        Try
            SQL_String = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            pValueCompHol = gf_ExecuteQueryScalar(SQL_String, HttpContext.Current.Session("cnGlobal"))
            If pValueCompHol.Trim <> "" Then
                ' No_Decimals defaults to the Integer 2, but a stored value is kept as the
                ' returned string, so readers may see either type.
                HttpContext.Current.Session("No_Decimals") = pValueCompHol
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stores whether security is on, using gp_IsBQSecurityOn, then sets every MainSecurity, timer,
    ''' system, time-card and report flag listed below to True, whatever that result was.
    ''' </summary>
    Public Sub gp_SetSecuritySessionVariables()

        HttpContext.Current.Session("gb_SecurityOn") = gp_IsBQSecurityOn()
        'Global settings
        HttpContext.Current.Session("MainSecurity_BR") = True
        HttpContext.Current.Session("MainSecurity_IR") = True
        HttpContext.Current.Session("MainSecurity_CLIENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECT") = True

        HttpContext.Current.Session("MainSecurity_EMPLOYEE") = True
        HttpContext.Current.Session("MainSecurity_TC") = True
        HttpContext.Current.Session("MainSecurity_TIMER") = True
        HttpContext.Current.Session("MainSecurity_EL") = True
        HttpContext.Current.Session("MainSecurity_SEARCH") = True

        HttpContext.Current.Session("MainSecurity_AC") = True
        HttpContext.Current.Session("MainSecurity_EC") = True
        HttpContext.Current.Session("MainSecurity_REPORTS") = True
        HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = True

        HttpContext.Current.Session("MainSecurity_CL") = True
        HttpContext.Current.Session("MainSecurity_BUDGET") = True
        HttpContext.Current.Session("MainSecurity_ESTIMATE") = True
        HttpContext.Current.Session("MainSecurity_PAYMENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = True
        HttpContext.Current.Session("MainSecurity_SFS") = True
        HttpContext.Current.Session("MainSecurity_EFS") = True
        HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = True

        HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = True
        HttpContext.Current.Session("MainSecurity_SECURITY") = True
        HttpContext.Current.Session("MainSecurity_COMPANY") = True

        HttpContext.Current.Session("MainSecurity_LOGVIEWER") = True

        'Timer options
        HttpContext.Current.Session("giAllowMutipleTimer") = True
        HttpContext.Current.Session("giTimerAllowRun") = True

        'End of Global settings

        'Other setting options
        HttpContext.Current.Session("SYS_AllowRead") = True
        HttpContext.Current.Session("SYS_AllowUpdate") = True
        HttpContext.Current.Session("giAllowToUseTC") = True
        HttpContext.Current.Session("AllowRead_IR") = True
        HttpContext.Current.Session("giAllowToUseEL") = True

        ' Reports
        'Other Main Reports
        HttpContext.Current.Session("giAllowRead") = True
        HttpContext.Current.Session("giAgingReports") = True
        HttpContext.Current.Session("giActivityReports") = True
        HttpContext.Current.Session("giExpenseReports") = True
        HttpContext.Current.Session("giBillingReports") = True
        HttpContext.Current.Session("giClientReports") = True
        HttpContext.Current.Session("giCompanyReports") = True
        HttpContext.Current.Session("giEmployeeReports") = True
        HttpContext.Current.Session("giProjectReports") = True
        HttpContext.Current.Session("giPaymentReports") = True
        HttpContext.Current.Session("giAnalysisReports") = True
        HttpContext.Current.Session("giRecentReports") = True

    End Sub


    ''' <summary>
    ''' Reads the supervisor's module 0 settings with the leading field stripped and returns True
    ''' only when the first character converts to 1. With no stored row the supervisor default
    ''' leaves "0|1|…", so the result is False; an empty result also gives False.
    ''' </summary>
    Public Function gp_IsBQSecurityOn() As Boolean

        Dim pResult As String, pValue As Short

        pResult = gf_GetSecuritySettings(0, "SUPERVISOR", HttpContext.Current.Session("cnGlobal"), True)

        If Not pResult = "" Then
            Try
                ' A first character that is not a digit makes the Short conversion throw, and the
                ' Catch treats it as 0.
                pValue = Microsoft.VisualBasic.Left(pResult, 1)
            Catch
                pValue = 0
            End Try

            If pValue = 1 Then
                gp_IsBQSecurityOn = True
            Else
                gp_IsBQSecurityOn = False
            End If
        Else
            gp_IsBQSecurityOn = False
        End If


    End Function

    ''' <summary>
    ''' Adds a FullControl Allow rule on one file for each of four accounts, NETWORK SERVICE and the
    ''' machine-local ASPNET, IUSR and IIS_IUSRS. Each grant has its own Try and rereads the file's
    ''' ACL, so when one account cannot be granted, for example because it does not exist on the
    ''' machine, the failure is swallowed and the others still run.
    ''' </summary>
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)
        Try
            Dim FileInfo As System.Security.AccessControl.FileSecurity
            Dim objRule As System.Security.AccessControl.FileSystemAccessRule
            FileInfo = IO.File.GetAccessControl(pstrFilePathAndName)
            objRule = New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow)

            FileInfo.AddAccessRule(objRule)
            IO.File.SetAccessControl(pstrFilePathAndName, FileInfo)
        Catch ex As Exception
        End Try

        Try
            Dim FileInfo As System.Security.AccessControl.FileSecurity
            Dim objRule As System.Security.AccessControl.FileSystemAccessRule
            FileInfo = IO.File.GetAccessControl(pstrFilePathAndName)
            Environment.MachineName.ToString()
            objRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString() + "\" + "ASPNET", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow)
            FileInfo.AddAccessRule(objRule)
            IO.File.SetAccessControl(pstrFilePathAndName, FileInfo)
        Catch ex As Exception
        End Try

        Try
            Dim FileInfo As System.Security.AccessControl.FileSecurity
            Dim objRule As System.Security.AccessControl.FileSystemAccessRule
            FileInfo = IO.File.GetAccessControl(pstrFilePathAndName)
            Environment.MachineName.ToString()
            objRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString() + "\" + "IUSR", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow)
            FileInfo.AddAccessRule(objRule)
            IO.File.SetAccessControl(pstrFilePathAndName, FileInfo)
        Catch ex As Exception
        End Try

        Try
            Dim FileInfo As System.Security.AccessControl.FileSecurity
            Dim objRule As System.Security.AccessControl.FileSystemAccessRule
            FileInfo = IO.File.GetAccessControl(pstrFilePathAndName)
            Environment.MachineName.ToString()
            objRule = New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString() + "\" + "IIS_IUSRS", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow)
            FileInfo.AddAccessRule(objRule)
            IO.File.SetAccessControl(pstrFilePathAndName, FileInfo)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Grants the same four accounts access to a folder. The ACL is read once, outside any Try, so
    ''' a missing folder or a denied read throws to the caller, while later failures are swallowed
    ''' account by account. Only the ASPNET name is prefixed with the machine name; the other three
    ''' are passed as bare names.
    ''' </summary>
    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As System.IO.DirectoryInfo)
        Dim pDirectorySecurity As System.Security.AccessControl.DirectorySecurity
        pDirectorySecurity = pdInfo.GetAccessControl()
        Try
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString() + "\" + "ASPNET", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow))
            ' Each account gets two rules, FullControl except read and execute for IUSR. One
            ' covers the folder itself, and an
            ' InheritOnly rule covers subfolders and files. Every SetAccessControl writes the
            ' whole accumulated object, including rules added for earlier accounts.
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(Environment.MachineName.ToString() + "\" + "ASPNET", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, Security.AccessControl.PropagationFlags.InheritOnly, Security.AccessControl.AccessControlType.Allow))
            pdInfo.SetAccessControl(pDirectorySecurity)
        Catch ex As Exception
        End Try

        Try
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow))
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("NETWORK SERVICE", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, Security.AccessControl.PropagationFlags.InheritOnly, Security.AccessControl.AccessControlType.Allow))
            pdInfo.SetAccessControl(pDirectorySecurity)
        Catch ex As Exception
        End Try

        Try
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IUSR", Security.AccessControl.FileSystemRights.ReadAndExecute, Security.AccessControl.AccessControlType.Allow))
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IUSR", Security.AccessControl.FileSystemRights.ReadAndExecute, Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, Security.AccessControl.PropagationFlags.InheritOnly, Security.AccessControl.AccessControlType.Allow))
            pdInfo.SetAccessControl(pDirectorySecurity)
        Catch ex As Exception
        End Try

        Try
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IIS_IUSRS", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.AccessControlType.Allow))
            pDirectorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule("IIS_IUSRS", Security.AccessControl.FileSystemRights.FullControl, Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, Security.AccessControl.PropagationFlags.InheritOnly, Security.AccessControl.AccessControlType.Allow))
            pdInfo.SetAccessControl(pDirectorySecurity)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Passes section, key, value and file path straight to
    ''' TimeLockRegLic.WritePrivateProfileString and returns its result unchanged; the ByRef
    ''' arguments are not modified here.
    ''' </summary>
    Public Function ff_WriteSettings(ByRef Form_Renamed As String, ByRef item As String, ByRef value As String, ByRef path As String) As Object
        Dim x As Object
        x = TimeLockRegLic.WritePrivateProfileString(Form_Renamed, item, value, path)
        If x <> 1 Then
        End If
        ff_WriteSettings = x
    End Function

    ''' <summary>
    ''' Reads one key from the settings file named by filename, passing an empty default. The
    ''' 255-character buffer starts out as NUL characters, so MyTrim has to strip the unused NULs
    ''' after the value as well as spaces and control characters: "JET" followed by 252 NULs comes
    ''' back as "JET".
    ''' </summary>
    Public Function ff_GetSettings(AppName As String, KeyName As String, filename As String) As String
        Dim lpDefault As String = (""), RetStr As String = New String(Microsoft.VisualBasic.ChrW(0), 255)
        TimeLockRegLic.GetPrivateProfileString(AppName, KeyName, lpDefault, RetStr, Len(RetStr), filename)
        RetStr = MyTrim(RetStr)
        ff_GetSettings = RetStr
    End Function
    ''' <summary>
    ''' Strips characters with codes 0 to 32 from both ends, covering NUL, tab, CR, LF and space,
    ''' where VB Trim removes spaces only.
    ''' </summary>
    Public Function MyTrim(inString As String) As String

        MyTrim = MyRTrim(MyLTrim(inString))
    End Function

    ''' <summary>
    ''' Walks back from the last character while its Asc code is 32 or less and returns the text up
    ''' to the last kept character. An empty, Nothing or all-blank input returns an empty string.
    ''' For "ab" followed by a space and two NULs, i stops at 2 and the result is "ab".
    ''' </summary>
    Public Function MyRTrim(inString As String) As String

        Dim i As Integer = Len(inString)
        If i > 0 Then

            Do While Asc(Mid(inString, i, 1)) <= 32

                i = i - 1

                If i = 0 Then

                    MyRTrim = String.Empty
                    Exit Function

                End If

            Loop

            MyRTrim = Left(inString, i)

        Else

            MyRTrim = String.Empty

        End If

    End Function

    ''' <summary>
    ''' Walks forward from the first character while its Asc code is 32 or less and returns the rest
    ''' from the first kept position. Input that is empty, Nothing or made only of such characters
    ''' returns an empty string. For a tab, a space and then "ab", j stops at 3 and Mid returns
    ''' "ab".
    ''' </summary>
    Public Function MyLTrim(inString As String) As String


        Dim i As Integer = Len(inString)
        If i > 0 Then

            Dim j As Integer = 1

            Do While Asc(Mid(inString, j, 1)) <= 32

                j = j + 1

                If j > i Then

                    MyLTrim = String.Empty
                    Exit Function

                End If

            Loop

            MyLTrim = Mid(inString, j)

        Else

            MyLTrim = String.Empty

        End If

    End Function

End Module
