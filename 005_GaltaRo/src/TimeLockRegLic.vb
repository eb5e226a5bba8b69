' Decides which edition of the product is licensed by reading keys and user counts from the
' BQLicense table and asking the native time-lock DLL to validate each candidate. The results go
' into module-level globals: product code, flavor, display name, key, paid user count and
' gb_HasAPLicense. Other code reads these after a check has run, so one of the check functions
' must be called first. The checks try Enterprise, then Pro, then Basic, and stop at the first key
' the DLL accepts. INI read/write helpers over kernel32 and trimming helpers that strip characters
' with codes up to 32 support them.
Option Strict Off
Option Explicit On

Module TimeLockRegLic
	
	''' <summary>
	''' User count the accepted key validated for; the fallback in gf_CheckLicensing sets it to 0
	''' when nothing validates.
	''' </summary>
	Public gvi_NumOfPaidUsers As Short
	Public gs_ProdCode As String = ""
    'temporary product file name, eventually stripped from the executable name
    Public gs_ProdFlavor As String = ""
    ''' <summary>
    ''' Set only by the 1-to-5000 fallback scans, the no-license fallback and gf_ValidateLicenseKey.
    ''' The table-driven first pass of gf_CheckLicensing leaves it holding any earlier value.
    ''' </summary>
    Public gs_ProdFlavorFullName As String = ""
    Public gs_ProdName As String = ""
	Public gs_ProdAppendChars As String = ""
	''' <summary>
	''' Holds the last key tried, not only an accepted one. After a failed check it keeps whatever
	''' the last lookup or the caller supplied.
	''' </summary>
	Public gs_Lickey As String = ""
	''' <summary>
	''' Reset to False at the start of gf_CheckBQAPLicensing and set True only when one of that
	''' function's first three iterations validates.
	''' </summary>
	Public gb_HasAPLicense As Boolean = False
	
	
	''' <summary>
	''' Private, so the rest of the program reaches it only through gf_CheckTimeLock.
	''' </summary>
	Private Declare Function CheckTimeLockInternal Lib "BQTimeLock2015x64.dll" (ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String, ByVal strAppName As String, ByVal lpszHelpFilePathName As String, ByVal lnHelpMapID As Integer, ByVal nFromUserManag As Integer) As Integer
	''' <summary>
	''' Every caller in this module treats a return of 0 as acceptance and anything else as
	''' rejection.
	''' </summary>
	Public Declare Function IsRegKeyOK Lib "BQTimeLock2015x64.dll" (ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
    ''' <summary>
    ''' The user count parameter is a String. Some callers pass CStr values and others pass Short or
    ''' Integer, which Option Strict Off converts to text implicitly.
    ''' </summary>
    Public Declare Function IsLicKeyOk Lib "BQTimeLock2015x64.dll" (ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer

    Public Declare Function gf_WriteRegKey Lib "BQTimeLock2015x64.dll" (ByVal strRegKey As String, ByVal strAppCode As String, ByVal strAppendChars As String) As Integer
    Public Declare Function RegisterEval Lib "BQTimeLock2015x64.dll" (ByVal strEvalKey As String, ByVal strAppCode As String, ByVal strAppChars As String) As Integer
    Public Declare Function GetDBConnectString Lib "BQConnection2015x64.dll" (ByVal strAppTitle As String, ByVal strAppPath As String, ByVal strConnectionString As String, ByVal strDBFilePath As String, ByVal strErrMsg As String, ByVal strRegKeySearched As String) As Integer
    Public Declare Function gf_CreateSQLDatabase Lib "BQNewDB2015x64.dll" (ByVal Version As String, ByVal ServerName As String, ByVal UserName As String, ByVal Password As String, ByVal DataFile As String, ByVal ErrMessage As String, ByVal strDefPath As String, ByVal strUseWinAuth As String) As Integer
    Public Declare Function gf_CreateAccessDatabase Lib "BQNewDB2015x64.dll" (ByVal sVersion As String, ByVal sdataFile As String, ByVal strErrMessage As String, ByVal strPath As String) As Integer

	''' <summary>
	''' Returns the DLL's result unchanged. If the call throws, the handler runs and the function
	''' falls through, returning the Integer default of 0.
	''' </summary>
	Public Function gf_CheckTimeLock(ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String) As Integer
		Dim lnHelpMapID As Integer
		Dim strHelpFilePathName As String
		Dim li_Result As Integer
		
		Try
			
			'if this is "fully functional", then it's "ok"
			li_Result = - 1
            strHelpFilePathName = ""
            lnHelpMapID = 45
            
            'only called from the checknlogin APP, so pass appname and append chars
            li_Result = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, strHelpFilePathName, lnHelpMapID, 0)
			Return li_Result
			
		Catch anyex As Exception
			gp_ExceptionHandler(anyex, False)
		End Try
		
	End Function
	
	''' <summary>
	''' Returns 0 when an edition validates and 1 when none does. It also returns the Integer
	''' default of 0 if an exception is caught. The first pass accepts a key only for the exact user
	''' count stored in its row. The later passes ignore the stored count and try counts 1 to 5000
	''' per edition. When pLicKey is supplied, that one key is tried against every edition code
	''' instead of each row's stored key.
	''' </summary>
	Public Function gf_CheckLicensing(ByVal pls_Connection As OleDbConnection, ByVal pls_CoName As String, ByVal pls_PrimaryProdCode As String, ByVal pls_PrimaryProdName As String, ByVal pls_ProdAppendChar As String, Optional ByVal pLicKey As String = "") As Integer
		Dim vs_SQLQuery As String
		
		Dim li_ReturnValue As Short
		Dim vi_NumOfUsers As Integer
		
		Dim nsEnterpriseProdCode, nsProProdCode, nsBasicProdCode, nsLiteProdCode As String
		Dim vi_loop2 As Short
		Dim vi_NumOfPaidUsers As Integer
		
		Try
			
			gs_Lickey = ""
            gs_ProdAppendChars = pls_ProdAppendChar
            nsEnterpriseProdCode = pls_PrimaryProdCode & "E"
            nsProProdCode = pls_PrimaryProdCode & "P"
            nsBasicProdCode = pls_PrimaryProdCode & "B"
            nsLiteProdCode = pls_PrimaryProdCode & "L"
			' Sentinel that stays nonzero if no DLL call ever runs, for example when the table has
			' no keys. The final check then still reports failure.
			li_ReturnValue = 999
			vi_NumOfPaidUsers = 0
			vs_SQLQuery = ""
			' The three arrays are index-aligned. With primary code "XY", index 1 gives "XYP",
			' "PRO" and " Pro". The leading space lets the full name append directly to the
			' product name.
			Dim vs_ProductCode(2) As String
            vs_ProductCode(0) = nsEnterpriseProdCode
            vs_ProductCode(1) = nsProProdCode
            vs_ProductCode(2) = nsBasicProdCode
            Dim vs_ProdFlavor() As String = {"ENT", "PRO", "BAS"}
            Dim vs_ProdFlavorFullName() As String = {" Enterprise", " Pro", " Basic"}

            ' are we running AP?
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
                For vi_NumOfUsers = 0 To 2
                    ' Apostrophes are doubled so the code stays inside the SQL string literal. The
                    ' loop variable serves as the edition index 0 to 2, not as a user count.
                    vs_SQLQuery = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_NumOfUsers), "'", "''") & "';"
                    ' Only the row's user count comes from the table here; the key itself is the
                    ' caller's.
                    vi_NumOfPaidUsers = CInt(gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection, "Int"))
                    If vi_NumOfPaidUsers > 0 Then
                        ' The key passes only if the DLL accepts it for exactly the stored count.
                        ' A mismatched count falls through to the next edition.
                        li_ReturnValue = IsLicKeyOk(gs_Lickey, CStr(vi_NumOfPaidUsers), pls_CoName, vs_ProductCode(vi_NumOfUsers), gs_ProdAppendChars)
                        If li_ReturnValue = 0 Then
                            gvi_NumOfPaidUsers = vi_NumOfPaidUsers
                            'global variable to be used
                            gs_ProdCode = vs_ProductCode(vi_NumOfUsers)
                            gs_ProdFlavor = vs_ProdFlavor(vi_NumOfUsers)
                            gs_ProdName = pls_PrimaryProdName & vs_ProdFlavorFullName(vi_NumOfUsers)
                            Return 0
                        End If
                    End If
                Next

            Else
                ' first check for enterprise license
                For vi_NumOfUsers = 0 To 2
                    ' Rows with an empty key are skipped without reading their user count.
                    vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_NumOfUsers), "'", "''") & "';"
                    gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
                    If gs_Lickey <> "" Then
                        ' Same row as the key query, so the key and count validated together
                        ' belong to one edition.
                        vs_SQLQuery = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_NumOfUsers), "'", "''") & "';"
                        vi_NumOfPaidUsers = CInt(gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection, "Int"))
                        If vi_NumOfPaidUsers > 0 Then
                            li_ReturnValue = IsLicKeyOk(gs_Lickey, CStr(vi_NumOfPaidUsers), pls_CoName, vs_ProductCode(vi_NumOfUsers), gs_ProdAppendChars)
                            If li_ReturnValue = 0 Then
                                gvi_NumOfPaidUsers = vi_NumOfPaidUsers
                                gs_ProdCode = vs_ProductCode(vi_NumOfUsers)
                                gs_ProdFlavor = vs_ProdFlavor(vi_NumOfUsers)
                                gs_ProdName = pls_PrimaryProdName & vs_ProdFlavorFullName(vi_NumOfUsers)
                                'ok for how many users it's registered
                                Return 0
                            End If
                        End If
                    End If
                Next
            End If

            ' Reached only when no edition validated with its stored count. Each block below
            ' brute-forces counts 1 to 5000 for one edition, so it can still find a key whose
            ' stored count is missing, zero or different. The worst case is 5000 DLL calls per
            ' edition.
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(nsEnterpriseProdCode, "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
            End If

            If gs_Lickey <> "" Then
                vi_loop2 = 1
                Do
                    ' vi_loop2 is a Short passed to a String parameter and is converted
                    ' implicitly.
                    li_ReturnValue = IsLicKeyOk(gs_Lickey, vi_loop2, pls_CoName, nsEnterpriseProdCode, gs_ProdAppendChars)
                    If li_ReturnValue = 0 Then
                        gvi_NumOfPaidUsers = vi_loop2
                        gs_ProdFlavor = "ENT"
						gs_ProdFlavorFullName = "Enterprise"
                        gs_ProdCode = nsEnterpriseProdCode
                        gs_ProdName = pls_PrimaryProdName & " Enterprise"
                        'ok for how many users it's registered
                        Return 0
                    End If
                    ' CShort is within range because the loop stops after 5000, well under the
                    ' Short maximum.
                    vi_loop2 = CShort(vi_loop2 + 1)
                Loop Until vi_loop2 > 5000
            End If
            ' Never found a matching E license key, try the P - if one exists
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                ' Queried only when no key was supplied; a supplied key is reused for the Pro scan
                ' as is.
                vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(nsProProdCode, "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
            End If
            If gs_Lickey <> "" Then
                vi_loop2 = 1
                Do
                    li_ReturnValue = IsLicKeyOk(gs_Lickey, vi_loop2, pls_CoName, nsProProdCode, gs_ProdAppendChars)
                    If li_ReturnValue = 0 Then
                        gvi_NumOfPaidUsers = vi_loop2
                        gs_ProdFlavor = "PRO"
						gs_ProdFlavorFullName = "Professional"
                        gs_ProdCode = nsProProdCode
                        gs_ProdName = pls_PrimaryProdName & " Pro"
                        'ok for how many users it's registered
                        Return 0
                    End If
                    vi_loop2 = CShort(vi_loop2 + 1)
                Loop Until vi_loop2 > 5000
            End If
            ' Never found a matching P license key, try the B - if one exists
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                ' Same pattern for Basic. The Lite code built above is not scanned.
                vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(nsBasicProdCode, "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
            End If
            If gs_Lickey <> "" Then
                vi_loop2 = 1
                Do
                    li_ReturnValue = IsLicKeyOk(gs_Lickey, vi_loop2, pls_CoName, nsBasicProdCode, gs_ProdAppendChars)
                    If li_ReturnValue = 0 Then
                        gvi_NumOfPaidUsers = vi_loop2
                        gs_ProdFlavor = "BAS"
						gs_ProdFlavorFullName = "Basic"
                        gs_ProdCode = nsBasicProdCode
                        gs_ProdName = pls_PrimaryProdName & " Basic"
                        'ok for how many users it's registered
                        Return 0
                    End If
                    vi_loop2 = CShort(vi_loop2 + 1)
                Loop Until vi_loop2 > 5000
            End If

			' Nothing happens? default it to the Enterprise version
            If li_ReturnValue <> 0 Then
                ' Even when unlicensed, callers get Enterprise naming and code with zero paid
                ' users, and a return of 1 to tell them apart.
                gvi_NumOfPaidUsers = 0
                gs_ProdFlavor = "ENT"
				gs_ProdFlavorFullName = "Enterprise"
                gs_ProdCode = pls_PrimaryProdCode & "E"
                gs_ProdName = pls_PrimaryProdName & " Enterprise"
                'TIMELOCK HAD EXPIRED
                Return CInt(1)
            End If
            'ok
            Return CInt(0)
			
		Catch anyex As Exception
			gp_ExceptionHandler(anyex, False)
		End Try
		
	End Function
	
	''' <summary>
	''' Three-way result: -1 means the key was rejected and nothing was written; 1 means it was
	''' accepted but the write failed; 0 means both succeeded. There is no Try, so DLL exceptions
	''' reach the caller.
	''' </summary>
	Public Function gf_ValidateAndSaveRegKey(ByVal pls_RegistrationKeys As String, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdAppendChar As String) As Integer
        If IsRegKeyOK(pls_RegistrationKeys, pls_CoName, pls_ProdCode, pls_ProdAppendChar) = 0 Then
            If gf_WriteRegKey(pls_RegistrationKeys, pls_ProdCode, pls_ProdAppendChar) = 0 Then
                Return 0
            Else
                Return 1
            End If
        Else
            Return -1
        End If

    End Function
	''' <summary>
	''' Return convention is inverted from gf_CheckLicensing: -1 means accepted and 0 means rejected
	''' or no key. Validation uses the global gs_ProdAppendChars, not pls_ProdAppendChar, so an
	''' earlier licensing check must have set it.
	''' </summary>
	Public Function gf_ValidateLicenseKey(ByVal pls_Connection As OleDbConnection, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String, ByVal pls_LicenseKey As String) As Integer

        Dim vs_SQLQuery As String
        Dim li_ReturnValue As Integer
        Dim vi_loop2 As Short
		Dim vs_prodLetter As String
		
		Try
			If pls_LicenseKey = "" Then
                vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(pls_ProdCode, "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If


            If gs_Lickey <> "" Then
                ' Starts at 0, unlike the other scans that start at 1, so a key valid for zero
                ' users is accepted here.
                vi_loop2 = 0
                Do
                    li_ReturnValue = IsLicKeyOk(gs_Lickey, CStr(vi_loop2), pls_CoName, pls_ProdCode, gs_ProdAppendChars)
                    If li_ReturnValue = 0 Then
                        gvi_NumOfPaidUsers = vi_loop2
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName
                        ' The last character of the code picks the flavor, e.g. "XYP" gives "P",
                        ' which becomes PRO/Professional. Any other final letter leaves both
                        ' flavor globals unchanged. An empty code makes Substring throw, which the
                        ' handler catches, returning 0.
                        vs_prodLetter = gs_ProdCode.Substring(gs_ProdCode.Length - 1, 1)
						Select Case vs_prodLetter.ToUpper()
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
                        'ok for how many users it's registered
                        Return -1
                    End If
                    vi_loop2 = CShort(vi_loop2 + 1)
                Loop Until vi_loop2 > 5000
            End If

			
			'TIMELOCK HAD EXPIRED
			Return 0
			
		Catch anyex As Exception
			gp_ExceptionHandler(anyex, False)
		End Try
		
	End Function
	
	''' <summary>
	''' Validates only, without writing, turning the DLL's 0 into True.
	''' </summary>
	Public Function gf_IsRegKeyOK(ByVal pls_RegKey As String, ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdAppendChar As String) As Boolean
		Dim li_RetValue As Integer

        li_RetValue = IsRegKeyOK(pls_RegKey, pls_CoName, pls_ProdCode, pls_ProdAppendChar)
        If li_RetValue = 0 Then
            gf_IsRegKeyOK = True
        Else
            gf_IsRegKeyOK = False
        End If
		
	End Function
	
	''' <summary>
	''' Returns the API's integer result as an Object; Win32 reports success as nonzero. The ByRef
	''' arguments are not modified.
	''' </summary>
	Public Function ff_WriteSettings(ByRef Form_Renamed As String, ByRef item As String, ByRef value As String, ByRef path As String) As Object
		
		ff_WriteSettings = WritePrivateProfileString(Form_Renamed, item, value, path)
		If ff_WriteSettings <> 1 Then
		End If
		
	End Function
	
	''' <summary>
	''' Pre-fills a 255-character null buffer for the API to write into. MyTrim then strips the
	''' trailing nulls, since code 0 is at most 32, and surrounding whitespace. A missing key yields
	''' the empty default.
	''' </summary>
	Public Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String
		Dim temp As String
		temp = New String(Chr(0), 255)
		Call GetPrivateProfileString(AppName, KeyName, "", temp, Len(temp), filename)
		ff_GetSettings = MyTrim(temp)
	End Function
	
	Public Function MyTrim(ByVal inString As String) As String
		' Left trim runs first, then right trim, so a string of only control or space characters
		' ends up empty.
		MyTrim = MyRTrim(MyLTrim(inString))
	End Function
	
	''' <summary>
	''' Walks back from the last character while its code is 32 or less, covering nulls, tabs, line
	''' breaks and spaces. For example, "ab " &amp; Chr(0) stops at I = 2 and gives "ab".
	''' </summary>
	Public Function MyRTrim(ByVal inString As String) As String
		Dim I As Integer
		
		I = Len(inString)
		If I > 0 Then
			Do While (Asc(Mid(inString, I, 1)) <= 32)
				I = I - 1
				If I = 0 Then
					MyRTrim = String.Empty
					Exit Function
				End If
			Loop 
			MyRTrim = Left(inString, I)
		Else
			MyRTrim = String.Empty
		End If
	End Function
	
	''' <summary>
	''' Walks forward from position 1 past codes 32 or less. For example, "  ab" stops at i1 = 3 and
	''' Mid returns "ab"; an all-blank string returns empty.
	''' </summary>
	Public Function MyLTrim(ByVal inString As String) As String
		Dim I As Integer
		Dim i1 As Integer
		
		I = Len(inString)
		If I > 0 Then
			i1 = 1
			Do While (Asc(Mid(inString, i1, 1)) <= 32)
				i1 = i1 + 1
				If i1 > I Then
					MyLTrim = String.Empty
					Exit Function
				End If
			Loop 
			MyLTrim = Mid(inString, i1)
		Else
			MyLTrim = String.Empty
		End If
	End Function
	
	
	''' <summary>
	''' ANSI aliases, so strings are marshalled as single-byte text. Each function has a second
	''' overload taking Integer, so 0 can be passed as a null pointer for the Win32 key or value.
	''' </summary>
	Public Declare Function GetPrivateProfileString Lib "kernel32"  Alias "GetPrivateProfileStringA"(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
	Public Declare Function GetPrivateProfileString Lib "kernel32"  Alias "GetPrivateProfileStringA"(ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
	Public Declare Function WritePrivateProfileString Lib "kernel32"  Alias "WritePrivateProfileStringA"(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
	Public Declare Function WritePrivateProfileString Lib "kernel32"  Alias "WritePrivateProfileStringA"(ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns 0 on every path. Callers learn the outcome only from gb_HasAPLicense, and this
    ''' function does not set the edition globals. Iterations 0 to 2 read the key and count stored
    ''' under the plain E, P and B codes but validate them against the matching AE, AP and AB codes.
    ''' Iteration 3 reads and validates the plain E code.
    ''' </summary>
    Public Function gf_CheckBQAPLicensing(ByVal pls_Connection As OleDbConnection, ByVal pls_CoName As String, ByVal pls_PrimaryProdCode As String, ByVal pls_PrimaryProdName As String, ByVal pls_ProdAppendChar As String) As Integer
		Dim vs_SQLQuery As String
		
		Dim li_ReturnValue As Short
        Dim vi_NumOfPaidUsers, vi_Loop As Integer
        Dim vs_ProductCode(6) As String
        Dim vs_ProdFlavor() As String
        Dim vs_ProdFlavorFullName() As String
        Dim nsEnterpriseAPProdCode, nsProAPProdCode, nsBasicAPProdCode As String
        Dim nsEnterpriseProdCode, nsProProdCode, nsBasicProdCode, nsLiteProdCode As String
		
		
		gs_Lickey = ""
        gs_ProdAppendChars = pls_ProdAppendChar
        nsEnterpriseAPProdCode = pls_PrimaryProdCode & "AE"
        nsProAPProdCode = pls_PrimaryProdCode & "AP"
        nsBasicAPProdCode = pls_PrimaryProdCode & "AB"
        nsEnterpriseProdCode = pls_PrimaryProdCode & "E"
        nsProProdCode = pls_PrimaryProdCode & "P"
        nsBasicProdCode = pls_PrimaryProdCode & "B"
        nsLiteProdCode = pls_PrimaryProdCode & "L"
		li_ReturnValue = 999
		vi_NumOfPaidUsers = 0
		gb_HasAPLicense = False
		vs_SQLQuery = ""
        ' Indices 0 to 2 hold the "A" codes and 3 to 6 the plain codes, so index i+3 is the plain
        ' counterpart of index i.
        vs_ProductCode(0) = nsEnterpriseAPProdCode
        vs_ProductCode(1) = nsProAPProdCode
        vs_ProductCode(2) = nsBasicAPProdCode
        vs_ProductCode(3) = nsEnterpriseProdCode
        vs_ProductCode(4) = nsProProdCode
        vs_ProductCode(5) = nsBasicProdCode
        vs_ProductCode(6) = nsLiteProdCode
        vs_ProdFlavor = New String() {"ENT", "PRO", "BAS", "ENT", "PRO", "BAS", "LITE"}
		vs_ProdFlavorFullName = New String() {" Enterprise Plus", " Pro Plus", " Basic Plus", " Enterprise", " Pro", " Basic", " Lite"}
        For vi_Loop = 0 To 3
            If vi_Loop < 3 Then
                ' Looks up the plain code's row, i+3, while the validation below uses index i.
                vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_Loop + 3), "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
                vs_SQLQuery = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_Loop + 3), "'", "''") & "';"
            Else
                vs_SQLQuery = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_Loop), "'", "''") & "';"
                gs_Lickey = gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection)
                vs_SQLQuery = "SELECT NumofUsers FROM BQLicense WHERE ProductCode = '" & Replace(vs_ProductCode(vi_Loop), "'", "''") & "';"

            End If
            If gs_Lickey <> "" Then
                ' CInt converts the scalar; a count of 0 or less skips validation for that
                ' iteration.
                vi_NumOfPaidUsers = CInt(gf_ExecuteQueryScalar(vs_SQLQuery, pls_Connection, True))
                If vi_NumOfPaidUsers > 0 Then
                    li_ReturnValue = IsLicKeyOk(gs_Lickey, vi_NumOfPaidUsers, pls_CoName, vs_ProductCode(vi_Loop), gs_ProdAppendChars)
                    If li_ReturnValue = 0 Then
                        ' Only a validation against an "A" code sets the flag. A plain Enterprise
                        ' match returns with it False.
                        If vi_Loop < 3 Then
                            'ok for how many users it's registered
                            gb_HasAPLicense = True
                        Else
                            gb_HasAPLicense = False
                        End If
                        Return 0
                    End If
                End If
            End If
        Next


        ' Reached when no key validated; gb_HasAPLicense stays False from the reset above.
        Return 0
	End Function
End Module
