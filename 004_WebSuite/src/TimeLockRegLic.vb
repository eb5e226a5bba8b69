''' <summary>
''' Shared license state. The check functions below set these globals and callers read them
''' afterwards, so one call overwrites what the previous one left.
''' </summary>
Public Module TimeLockRegLic

#Region "   DECLARATIONS"

    Public gvi_NumOfPaidUsers As Short
    ''' <summary>
    ''' The native argument order puts the append chars before the app name, which differs from the
    ''' wrapper's parameter order. Keep the order of the call arguments in line with this
    ''' declaration.
    ''' </summary>
    Private Declare Function CheckTimeLockInternal Lib "BQTimeLock2015x64.dll" (ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String, ByVal strAppName As String, ByVal lpszHelpFilePathName As String, ByVal lnHelpMapID As Integer, ByVal nFromUserManag As Integer) As Integer
    Declare Function IsRegKeyOK Lib "BQTimeLock2015x64.dll" (ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Declare Function IsLicKeyOk Lib "BQTimeLock2015x64.dll" (ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    Declare Function gf_WriteRegKey Lib "BQTimeLock2015x64.dll" (ByVal strRegKey As String, ByVal strAppCode As String, ByVal strAppendChars As String) As Integer
    Declare Function RegisterEval Lib "BQTimeLock2015x64.dll" (ByVal strEvalKey As String, ByVal strAppCode As String, ByVal strAppChars As String) As Integer
    Declare Function GetDBConnectString Lib "BQConnection2015x64.dll" (ByVal strAppTitle As String, ByVal strAppPath As String, ByVal strConnectionString As String, ByVal strDBFilePath As String, ByVal strErrMsg As String, ByVal strRegKeySearched As String) As Integer
    Declare Function gf_CreateSQLDatabase Lib "BQNewDB2015x64.dll" (ByVal Version As String, ByVal ServerName As String, ByVal UserName As String, ByVal Password As String, ByVal DataFile As String, ByVal ErrMessage As String, ByVal strDefPath As String, ByVal strUseWinAuth As String, Optional ByVal nCreativeArchive As Integer = 1, Optional ByVal nUseSQLDMO As Integer = 0) As Integer
    Declare Function gf_CreateAccessDatabase Lib "BQNewDB2015x64.dll" (ByVal sVersion As String, ByVal sdataFile As String, ByVal strErrMessage As String, ByVal strPath As String) As Integer
    'These functions are used to read and write settings in an INI file
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer


    Public gs_ProdCode As String = ""
    Public gs_ProdFlavor As String = ""
    Public gs_ProdFlavorFullName As String = ""
    Public gs_ProdName As String = ""        ' product name
    Public gs_ProdAppendChars As String = "" ' product append chars for deriving the company registry name
    Public gs_Lickey As String = ""
    Public gb_HasAPLicense As Boolean = False

#End Region

    '******************************************************************
    'PURPOSE: Call the Registration process in the BQTimeLock2015.dll
    'PARMS:   Company name, product code, product name and append chars
    'RETURNS: 0 If OK
    '******************************************************************
    Function gf_CheckTimeLock(ByVal pls_CoName As String, _
                              ByVal pls_ProdCode As String, _
                              ByVal pls_ProdName As String, _
                              ByVal pls_ProdAppendChar As String) As Integer
        Try

            Dim lnRetVal As Integer = -1
            Dim lsRegKey As String = ""

            ' The empty lsRegKey fills the help file path argument. The 0 goes to nFromUserManag.
            lnRetVal = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, lsRegKey, 45, 0)

            Return lnRetVal

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function 'gf_CheckTimeLock


    '*****************************************************************************************************
    Function gf_CheckLicensing(ByVal pls_Connection As OleDbConnection, _
                              ByVal pls_CoName As String, _
                              ByVal pls_PrimaryProdCode As String, _
                              ByVal pls_PrimaryProdName As String, _
                              ByVal pls_ProdAppendChar As String, _
                              Optional ByVal pLicKey As String = "") As Integer
        '*****************************************************************************************************
        '
        ' gf_CheckLicensing looks for a valid license key for the Enterprise, Professional and Basic
        ' codes of the primary product, in that order, either from the passed license key or from
        ' the BQLicense table.
        '
        ' These global variables are set for the calling application:
        '      gvi_NumOfPaidUsers
        '      gs_Lickey
        '      gs_ProdCode
        '      gs_ProdFlavor
        '      gs_ProdFlavorFullName
        '      gs_ProdName
        '      gs_ProdAppendChars
        '
        ' Returns 0 if a matching license was found, 1 if none matched.
        '
        '*****************************************************************************************************
        Try
            ' Cleared first so a key from an earlier call is never left behind. On a failed lookup
            ' the last key read stays here.
            gs_Lickey = ""  'BEGIN FROM SCRATCH.
            ' Set before any IsLicKeyOk call because every call below reads the global rather than
            ' the parameter.
            gs_ProdAppendChars = pls_ProdAppendChar

            Dim ls_CurrentProdCodeE As String = pls_PrimaryProdCode + "E"
            Dim ls_currentProdCodeP As String = pls_PrimaryProdCode + "P"
            Dim ls_CurrentProdCodeB As String = pls_PrimaryProdCode + "B"
            Dim ls_CurrentProdCodeL As String = pls_PrimaryProdCode + "L"

            Dim lsLicKeyFormatRetVal As Integer = 999
            Dim lnNumOfUsers As Short = 0
            Dim ls_ExecScalarRet As String = ""
            Dim lsNUsers As String = ""
            Dim gf_ProductCode As String = ""

            ' The order sets priority: Enterprise is tried before Pro, and Pro before Basic. The
            ' first match wins even if the key would also fit a lower edition.
            Dim tProductCodes() As String = {ls_CurrentProdCodeE, ls_currentProdCodeP, ls_CurrentProdCodeB}
            'tuple variable for Flavor
            Dim tProdNames() As String = {"ENT", "PRO", "BAS"}
            'tuple variable for Flavor Fullnames
            Dim tProdfullnames() As String = {" Enterprise", " Pro", " Basic"}

            Dim nScalar As Integer
            Dim gnLicDataType As Integer


            ' A passed key is tried against each edition's stored user count. Without a passed
            ' key, each edition's own LicKey row is tried instead.
            If pLicKey <> "" Then
                gs_Lickey = pLicKey  'Starting Scenario
                nScalar = 0
                Do While nScalar < 3
                    ' Single quotes are doubled so the code stays inside the SQL string literal.
                    ls_ExecScalarRet = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar), "'", "''") + "';"
                    gnLicDataType = CInt(gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection, "Int"))
                    ' A count of zero or less skips the edition without calling the native check.
                    If gnLicDataType > 0 Then
                        lsNUsers = gnLicDataType.ToString
                        gf_ProductCode = tProductCodes(nScalar)
                        lsLicKeyFormatRetVal = IsLicKeyOk(gs_Lickey, lsNUsers, pls_CoName, gf_ProductCode, gs_ProdAppendChars)
                        If lsLicKeyFormatRetVal = 0 Then 'This Key matched one of them and for the app
                            gvi_NumOfPaidUsers = CShort(gnLicDataType)
                            gs_ProdCode = tProductCodes(nScalar)
                            ' The full name is stored trimmed, but gs_ProdName keeps the leading
                            ' space. For example, "Books" + " Pro" gives "Books Pro".
                            gs_ProdFlavorFullName = tProdfullnames(nScalar).Trim
                            gs_ProdFlavor = tProdNames(nScalar)
                            gs_ProdName = pls_PrimaryProdName + tProdfullnames(nScalar)
                            Return 0
                        End If    'IsLicKeyOK
                    End If
                    nScalar += 1
                Loop
            Else
                nScalar = 0
                Do While nScalar < 3
                    ls_ExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar), "'", "''") + "';"
                    gs_Lickey = gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection)
                    If gs_Lickey <> "" Then    ' The Lic Key (and number of users) are pulled from the BQLicense table for further verifications.
                        ls_ExecScalarRet = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar), "'", "''") + "';"
                        gnLicDataType = CInt(gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection, "Int"))
                        If gnLicDataType > 0 Then
                            lsNUsers = gnLicDataType.ToString
                            gf_ProductCode = tProductCodes(nScalar)
                            lsLicKeyFormatRetVal = IsLicKeyOk(gs_Lickey, lsNUsers, pls_CoName, gf_ProductCode, gs_ProdAppendChars)
                            If lsLicKeyFormatRetVal = 0 Then
                                gvi_NumOfPaidUsers = CShort(gnLicDataType)
                                gs_ProdCode = tProductCodes(nScalar)
                                gs_ProdFlavorFullName = tProdfullnames(nScalar).Trim
                                gs_ProdFlavor = tProdNames(nScalar)
                                gs_ProdName = pls_PrimaryProdName + tProdfullnames(nScalar)
                                Return 0
                            End If    'IsLicKeyOK
                        End If
                    End If
                    nScalar += 1
                Loop
            End If

            'From the ENTERPRISE, PRO, AND BASIC codes we found NO matches, so try each number of users.

            If pLicKey <> "" Then  'The Key Was passed in per the version we are testing for (rather than for the highest level)
                gs_Lickey = pLicKey
            Else
                ls_ExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(ls_CurrentProdCodeE, "'", "''") + "';"
                gs_Lickey = gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection)
            End If

            If gs_Lickey <> "" Then
                lnNumOfUsers = 1
                Do While lnNumOfUsers <= 5000
                    lsNUsers = lnNumOfUsers.ToString
                    lsLicKeyFormatRetVal = IsLicKeyOk(gs_Lickey, lsNUsers, pls_CoName, ls_CurrentProdCodeE, gs_ProdAppendChars)
                    If lsLicKeyFormatRetVal = 0 Then   'They match
                        gvi_NumOfPaidUsers = lnNumOfUsers
                        gs_ProdFlavor = "ENT"
                        ' These count passes set "Enterprise", "Professional" or "Basic" as the
                        ' full name. The stored-count passes above set "Enterprise", "Pro" or
                        ' "Basic".
                        gs_ProdFlavorFullName = "Enterprise"
                        gs_ProdCode = ls_CurrentProdCodeE
                        gs_ProdName = pls_PrimaryProdName + " Enterprise"
                        Return 0
                    End If
                    lnNumOfUsers += 1
                Loop
            End If

            If pLicKey <> "" Then  'The Key Was passed in per the version we are testing for (rather than for the highest level)
                gs_Lickey = pLicKey
            Else
                ls_ExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(ls_currentProdCodeP, "'", "''") + "';"
                gs_Lickey = gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection)
            End If

            If gs_Lickey <> "" Then
                lnNumOfUsers = 1
                Do While lnNumOfUsers <= 5000
                    lsNUsers = lnNumOfUsers.ToString
                    lsLicKeyFormatRetVal = IsLicKeyOk(gs_Lickey, lsNUsers, pls_CoName, ls_currentProdCodeP, gs_ProdAppendChars)
                    If lsLicKeyFormatRetVal = 0 Then   'They match
                        gvi_NumOfPaidUsers = lnNumOfUsers
                        gs_ProdFlavor = "PRO"
                        gs_ProdFlavorFullName = "Professional"
                        gs_ProdCode = ls_currentProdCodeP
                        gs_ProdName = pls_PrimaryProdName + " Pro"
                        Return 0
                    End If
                    lnNumOfUsers += 1
                Loop
            End If

            If pLicKey <> "" Then  'The Key Was passed in per the version we are testing for (rather than for the highest level)
                gs_Lickey = pLicKey
            Else
                ls_ExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(ls_CurrentProdCodeB, "'", "''") + "';"
                gs_Lickey = gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection)
            End If

            If gs_Lickey <> "" Then
                lnNumOfUsers = 1
                Do While lnNumOfUsers <= 5000
                    lsNUsers = lnNumOfUsers.ToString
                    lsLicKeyFormatRetVal = IsLicKeyOk(gs_Lickey, lsNUsers, pls_CoName, ls_CurrentProdCodeB, gs_ProdAppendChars)
                    If lsLicKeyFormatRetVal = 0 Then   'They match
                        gvi_NumOfPaidUsers = lnNumOfUsers
                        gs_ProdFlavor = "BAS"
                        gs_ProdFlavorFullName = "Basic"
                        gs_ProdCode = ls_CurrentProdCodeB
                        gs_ProdName = pls_PrimaryProdName + " Basic"
                        Return 0
                    End If
                    lnNumOfUsers += 1
                Loop
            End If

            ' Every match has already returned, so reaching here means no edition matched. The
            ' globals then get an Enterprise default with zero paid users, and 1 is returned.
            If lsLicKeyFormatRetVal <> 0 Then
                gvi_NumOfPaidUsers = 0   '00000 License
                gs_ProdFlavor = "ENT"
                gs_ProdFlavorFullName = "Enterprise"
                gs_ProdCode = pls_PrimaryProdCode + "E"
                gs_ProdName = pls_PrimaryProdName + " " + gs_ProdFlavorFullName
                Return 1
            End If

            Return 0

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function
    '******************************************************************
    'PURPOSE: Call the Registration process in the BQTimeLock2015.dll
    'PARMS:   Registration key, company name, product code and append chars
    'RETURNS: 0 If OK
    '******************************************************************
    Function gf_ValidateAndSaveRegKey(ByVal pls_RegistrationKeys As String, _
                             ByVal pls_CoName As String, _
                             ByVal pls_ProdCode As String, _
                             ByVal pls_ProdAppendChar As String) As Integer

        ' Return codes: -1 means the key is invalid, 1 means it is valid but could not be written,
        ' and 0 means it is valid and was written.
        Dim lnIsRegOK As Integer

        'Off the Company name, ProductCode and AppendChars, determine if the Registration Key is OK
        lnIsRegOK = IsRegKeyOK(pls_RegistrationKeys, pls_CoName, pls_ProdCode, pls_ProdAppendChar)

        'If OK, Save it in the registry
        If lnIsRegOK = 0 Then
            ' The write is only attempted after the key has validated.
            If gf_WriteRegKey(pls_RegistrationKeys, pls_ProdCode, pls_ProdAppendChar) = 0 Then
                Return 0  'Registered
            Else  ' It is not properly registered, more than likely not authorized to write to the Registry-- Need Windows Admin Rights.
                Return 1
            End If
        Else
            Return -1  'Failed to validate the RegKey.
        End If

    End Function   'gf_ValidateAndSaveRegKey

    '******************************************************************
    'PURPOSE: Validate a license key for the product code and set the globals
    'RETURNS: -1 if the key matched, 0 otherwise
    '******************************************************************
    Function gf_ValidateLicenseKey(ByVal pls_Connection As OleDbConnection, _
                                   ByVal pls_CoName As String, _
                                   ByVal pls_ProdCode As String, _
                                   ByVal pls_ProdName As String, _
                                   ByVal pls_ProdAppendChar As String, _
                                   ByVal pls_LicenseKey As String) As Integer

        ' If pls_LicenseKey is blank, the key is read from the BQLicense table.
        ' gs_Lickey is a global and is available to the calling
        'sub as well.

        Dim lnNumOfUsers As Short
        ' This returns -1 on a match and 0 otherwise, the opposite convention to
        ' gf_CheckLicensing. When the exception handler runs, the function falls through and
        ' returns 0.
        Dim lnResult As Integer
        Dim lsExecScalarRet As String
        Try
            ' An empty parameter makes the key come from the table row for this exact product
            ' code.
            If pls_LicenseKey = "" Then
                lsExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(pls_ProdCode, "'", "''") + "';"
                gs_Lickey = gf_ExecuteQueryScalar(lsExecScalarRet, pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If

            If gs_Lickey <> "" Then
                ' Counts 0 to 5000 are tried here, so this is up to 5001 native calls.
                ' gf_CheckLicensing starts its count passes at 1.
                lnNumOfUsers = 0
                Do While lnNumOfUsers <= 5000
                    ' This uses the global gs_ProdAppendChars, not pls_ProdAppendChar. The caller
                    ' must have set the global beforehand, for example through gf_CheckLicensing.
                    lnResult = IsLicKeyOk(gs_Lickey, lnNumOfUsers.ToString, pls_CoName, pls_ProdCode, gs_ProdAppendChars)
                    If lnResult = 0 Then   'They match
                        gvi_NumOfPaidUsers = lnNumOfUsers
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName
                        ' The edition comes from the last character of the product code, so the
                        ' code must not be empty. A last letter other than E, P, B or L leaves
                        ' gs_ProdFlavor and gs_ProdFlavorFullName at their previous values.
                        Dim lsProdFlavor As String = gs_ProdCode.Substring(gs_ProdCode.Length - 1, 1)
                        Select Case lsProdFlavor.ToUpper
                            Case "E"
                                gs_ProdFlavor = "ENT"
                                gs_ProdFlavorFullName = "Enterprise"
                            Case "P"
                                gs_ProdFlavor = "PRO"
                                gs_ProdFlavorFullName = "Professional"
                            Case "B"
                                gs_ProdFlavor = "BAS"
                                gs_ProdFlavorFullName = "Basic"
                            Case "L"
                                gs_ProdFlavor = "LITE"
                                gs_ProdFlavorFullName = "Lite"
                        End Select
                        Return -1
                    Else
                        lnNumOfUsers += 1
                    End If
                Loop
            End If

            Return 0

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try

    End Function


    '******************************************************************************
    'PURPOSE: Call the use IsRegKeyOK and return True/False in BQTimeLock2015.dll
    'PARMS:   Registration key, company name, product code and append chars
    'RETURNS: True if valid
    '******************************************************************************
    Function gf_IsRegKeyOK(ByVal pls_RegKey As String, _
                           ByVal pls_CoName As String, _
                           ByVal pls_ProdCode As String, _
                           ByVal pls_ProdAppendChar As String) As Boolean
        Dim s As Integer

        s = IsRegKeyOK(pls_RegKey, pls_CoName, pls_ProdCode, pls_ProdAppendChar)

        ' The native check returns 0 for a valid key. Every other value maps to False.
        If s = 0 Then
            gf_IsRegKeyOK = True
        Else
            gf_IsRegKeyOK = False
        End If
    End Function

    Function ff_WriteSettings(ByRef Form_Renamed As String, ByRef item As String, ByRef value As String, ByRef path As String) As Object


        ' The boxed Win32 result is nonzero when the write succeeded and zero when it failed.
        ff_WriteSettings = WritePrivateProfileString(Form_Renamed, item, value, path)

    End Function

    Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String

        ' The buffer is pre-sized because the API writes into it. At most 254 characters plus a
        ' terminator fit, and longer values are truncated.
        Dim strBuffer As String = New String(Chr(0), 255)
        Dim strDefault As String = ""  'Default string value if not found

        ' The returned length is ignored. The unused part of the buffer stays filled with Chr(0).
        GetPrivateProfileString(AppName, KeyName, strDefault, strBuffer, Len(strBuffer), filename & "")

        'Get just the part that was found
        strBuffer = MyTrim(strBuffer)
        ff_GetSettings = strBuffer

    End Function

    'Do LTrim then RTrim
    Function MyTrim(ByVal inString As String) As String
        Dim lsTemp As String

        ' Both passes strip every character with a code of 32 or less. That includes the Chr(0)
        ' padding left by ff_GetSettings, so "abc" followed by 252 nulls becomes "abc".
        lsTemp = MyRTrim(MyLTrim(inString))

        Return lsTemp
    End Function

    'Do RTrim of characters up to space
    Function MyRTrim(ByVal inString As String) As String
        Dim endChar As Integer

        endChar = Len(inString)
        ' An empty string, or one made only of codes 32 or less, returns String.Empty.
        If endChar > 0 Then
            Do While Asc((Mid(inString, endChar, 1))) <= 32
                endChar = endChar - 1
                If endChar = 0 Then
                    Return String.Empty
                End If
            Loop
            Return Left(inString, endChar)
        Else
            Return String.Empty
        End If

    End Function  'Function MyRTrim(Byval inString As String) As String

    'Do LTrim of characters up to space
    Function MyLTrim(ByVal inString As String) As String
        Dim startChar As Integer
        Dim i As Integer

        Dim temp As String
        startChar = Len(inString)
        ' startChar holds the length. A string made only of codes 32 or less returns String.Empty.
        If startChar > 0 Then
            i = 1
            Do While Asc((Mid(inString, i, 1))) <= 32
                i += 1
                If i > startChar Then
                    Return String.Empty
                End If
            Loop
            ' Mid with no length returns everything from the first character above code 32.
            temp = (Mid(inString, (i)))
            Return temp

        Else
            Return String.Empty
        End If

    End Function

    '*****************************************************************************************************
    Function gf_CheckBQAPLicensing(ByVal pls_Connection As OleDbConnection, _
                              ByVal pls_CoName As String, _
                              ByVal pls_PrimaryProdCode As String, _
                              ByVal pls_PrimaryProdName As String, _
                              ByVal pls_ProdAppendChar As String) As Integer
        '*****************************************************************************************************
        ' Checks the license keys of the product codes in the BQLicense table.
        ' gb_HasAPLicense is set when the match was found in one of the first three passes.
        ' Returns 0.
        Const lsAPLicense As String = "AP"
        ' Indices 0 to 2 of tProductCodes hold the primary code plus AE, AP and AB. Indices 3 to 6
        ' hold the plain E, P, B and L codes. tProdNames and tProdfullnames must keep the same
        ' order.
        Const lsAELicense As String = "AE"
        Const lsABLicense As String = "AB"
        gs_Lickey = ""  'BEGIN FROM SCRATCH.
        gs_ProdAppendChars = pls_ProdAppendChar

        Dim ls_CurrProdCode_AE As String = pls_PrimaryProdCode + lsAELicense
        Dim ls_CurrProdCode_AP As String = pls_PrimaryProdCode + lsAPLicense
        Dim ls_CurrProdCode_AB As String = pls_PrimaryProdCode + lsABLicense

        Dim ls_CurrProdCodeE As String = pls_PrimaryProdCode + "E"
        Dim ls_currProdCodeP As String = pls_PrimaryProdCode + "P"
        Dim ls_CurrProdCodeB As String = pls_PrimaryProdCode + "B"
        Dim ls_CurrProdCodeL As String = pls_PrimaryProdCode + "L"

        Dim lsLicKeyFormatRetVal As Integer = 999
        Dim lnNumOfUsers As Short = 0
        ' Reset so a failed check leaves the flag False. The function always returns 0, so this
        ' flag is the only result; it does not set gs_ProdCode or the flavor globals.
        gb_HasAPLicense = False
        Dim lsNUsers As String = ""

        Dim tProductCodes() As String = {ls_CurrProdCode_AE, ls_CurrProdCode_AP, ls_CurrProdCode_AB, ls_CurrProdCodeE, ls_currProdCodeP, ls_CurrProdCodeB, ls_CurrProdCodeL}
        'tuple variable for Flavor
        Dim tProdNames() As String = {"ENT", "PRO", "BAS", "ENT", "PRO", "BAS", "LITE"}
        'tuple variable for Flavor Fullnames like for messaging: This NEEDS to stay in sync with order above!
        Dim tProdfullnames() As String = {" Enterprise Plus", " Pro Plus", " Basic Plus", " Enterprise", " Pro", " Basic", " Lite"}

        Dim gf_ProductCode As String = ""
        Dim nScalar As Integer
        Dim ls_ExecScalarRet As String
        Dim gnLicDataType As Integer

        nScalar = 0
        ' Only passes 0 to 3 run, so indices 0 to 3 of tProductCodes are visited.
        Do While nScalar < 4

            ' Passes 0 to 2 read the key and count from the plain E, P or B row but validate them
            ' against the AE, AP or AB code. For example, primary code "X" reads row "XE" and
            ' checks it as "XAE". Pass 3 reads and checks "XE" itself.
            If nScalar < 3 Then   ' In passes 0 1 2, gs_Lickey is read for the E or P or B code
                ls_ExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar + 3), "'", "''") + "';"
            Else
                ls_ExecScalarRet = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar), "'", "''") + "';"
            End If

            'gs_Lickey is a global and is available to the calling
            'sub as well.
            gs_Lickey = gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection)

            If nScalar < 3 Then
                ls_ExecScalarRet = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar + 3), "'", "''") + "';"
            Else
                ls_ExecScalarRet = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" + Replace(tProductCodes(nScalar), "'", "''") + "';"
            End If

            ' A missing or empty key skips the count lookup and the native check for that pass.
            If gs_Lickey <> "" Then
                gnLicDataType = CInt(gf_ExecuteQueryScalar(ls_ExecScalarRet, pls_Connection, True))
                If gnLicDataType > 0 Then
                    lsNUsers = gnLicDataType.ToString
                    gf_ProductCode = tProductCodes(nScalar)
                    lsLicKeyFormatRetVal = IsLicKeyOk(gs_Lickey, lsNUsers, pls_CoName, gf_ProductCode, gs_ProdAppendChars)
                    If lsLicKeyFormatRetVal = 0 Then
                        ' Only a match in passes 0 to 2 sets the flag. A match on the plain
                        ' Enterprise code leaves it False.
                        If nScalar < 3 Then
                            gb_HasAPLicense = True
                        Else
                            gb_HasAPLicense = False
                        End If
                        Return 0
                    End If    'IsLicKeyOK
                End If
            End If
            nScalar += 1
        Loop

        Return 0

    End Function

End Module
