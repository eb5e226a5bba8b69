' Copies per-user permission strings into session flags for standard reports, the timer plugin,
' timecard, invoice, expense and system settings, tracks licensed web logons in the BQUsers table,
' and turns exceptions into alert messages. Each security routine fetches a pipe-delimited string
' through gf_GetSecuritySettings on the session's cnGlobal connection. It fills empty fields with
' 1, so unset permissions count as granted. It only ever sets session flags to False. gf_UserLog
' checks license counts and leaves refusal text in the gsMessage session key. gp_ExceptionHandler
' asks gf_ExtractCustomExceptionMessage for a trigger-raised message before it falls back to the
' full exception details.
Imports System.Web
Imports System.Web.UI
Imports System.Web.HttpContext
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Partial Public Module mdlGProc


#Region " M-Files - 'Global' Procedures "


    ''' <summary>
    ''' Reads the report permission string and clears the session flag of each report group whose
    ''' digit is 0. Flags for digits of 1 are left as they already stand in the session.
    ''' </summary>
    Public  Sub gp_GetStandardReportsSecurity(ByVal UID As String)
        Dim I As Short
        Dim intSecloop As Short
        ' Thirteen slots, 0 to 12. Assigning the string "1" converts to Byte 1, so every group
        ' starts as allowed before the stored string is applied.
        Dim arrSysSecNums(12) As Byte
        Dim strPermString As String
        'Ver12.20 - set all bits to 1: all have access by default because no buttons for these reports to disable them
        For I = 0 To 12
            arrSysSecNums(I) = "1"
        Next

        strPermString = gf_GetSecuritySettings(17, UID, HttpContext.Current.Session("cnGlobal"), True, False) ' WS Standard Reports
        ' One Replace pass does not catch overlapping matches, so "1|||0" becomes "1|1||0" and
        ' only a second pass gives "1|1|1|0". Three passes fill up to three empty fields in a row.
        strPermString = strPermString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' A string that starts with a pipe loses its first and last characters, so "|1|0|" becomes
        ' "1|0". This assumes it also ends with a pipe.
        If Microsoft.VisualBasic.Left(strPermString, 1) = "|" Then strPermString = Mid(strPermString, 2, strPermString.Length - 2)
        ' Walks the even positions only, which assumes one-character values separated by single
        ' pipes. For "1|0|1", positions 0, 2 and 4 give slots 0, 1 and 2.
        For I = 0 To Microsoft.VisualBasic.Len(Trim(strPermString)) - 1 Step 2
            Try
                ' Errors are swallowed here, so once intSecloop passes 12 the extra fields are
                ' silently dropped.
                arrSysSecNums(intSecloop) = "1"
            Catch exLoop As Exception
            End Try
            Try
                ' A character that cannot convert to Byte throws and is ignored, so that slot
                ' keeps the "1" set just above and the group stays allowed.
                arrSysSecNums(intSecloop) = strPermString.Substring(I, 1)
            Catch exValue As Exception
            End Try
            intSecloop = intSecloop + 1
        Next
        ' Slots 0 to 11 map in order to the session flags below. A value of 0 clears the flag, and
        ' nothing here sets a flag back to True.
        If (arrSysSecNums(0) = 0) Then
            HttpContext.Current.Session("giAllowRead") = False
        End If
        If (arrSysSecNums(1) = 0) Then
            HttpContext.Current.Session("giAgingReports") = False
        End If
        If (arrSysSecNums(2) = 0) Then
            HttpContext.Current.Session("giActivityReports") = False
        End If
        If (arrSysSecNums(3) = 0) Then
            HttpContext.Current.Session("giExpenseReports") = False
        End If
        If (arrSysSecNums(4) = 0) Then
            HttpContext.Current.Session("giBillingReports") = False
        End If
        If (arrSysSecNums(5) = 0) Then
            HttpContext.Current.Session("giClientReports") = False
        End If
        If (arrSysSecNums(6) = 0) Then
            HttpContext.Current.Session("giCompanyReports") = False
        End If
        If (arrSysSecNums(7) = 0) Then
            HttpContext.Current.Session("giEmployeeReports") = False
        End If
        If (arrSysSecNums(8) = 0) Then
            HttpContext.Current.Session("giProjectReports") = False
        End If
        If (arrSysSecNums(9) = 0) Then
            HttpContext.Current.Session("giPaymentReports") = False
        End If
        If (arrSysSecNums(10) = 0) Then
            HttpContext.Current.Session("giAnalysisReports") = False
        End If
        If (arrSysSecNums(11) = 0) Then
            HttpContext.Current.Session("giRecentReports") = False
        End If
    End Sub
    ''' <summary>
    ''' Applies the first field of the timer, timecard, invoice and expense permission strings, plus
    ''' the timer's third field, to session flags. The Boolean result is never assigned, so callers
    ''' get False.
    ''' </summary>
    Public  Function gp_getOtherUserSecurity(ByVal UID As String) As Boolean
        Dim sTimeString As String
        Dim arrTimerSettingSplit() As String

        'Timer Plugin security check 
        sTimeString = gf_GetSecuritySettings(23, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        ' Same empty-field filling as in the report routine. There is no leading-pipe trimming
        ' here, so field 0 is the first text before any pipe.
        sTimeString = sTimeString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arrTimerSettingSplit = sTimeString.Split("|")
        ' The string field is compared numerically with 0. The timer string must hold at least
        ' three fields, or index 2 throws.
        If arrTimerSettingSplit(0) = 0 Then
            HttpContext.Current.Session("giTimerAllowRun") = False
        End If
        If arrTimerSettingSplit(2) = 0 Then
            HttpContext.Current.Session("giAllowMutipleTimer") = False
        End If

        ' The array is reset before each module's string is split into it again.
        arrTimerSettingSplit = Nothing
        ' Timecard
        sTimeString = gf_GetSecuritySettings(ModuleEnum.icTimecard, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        sTimeString = sTimeString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arrTimerSettingSplit = sTimeString.Split("|")
        If arrTimerSettingSplit(0) = 0 Then
            HttpContext.Current.Session("giAllowToUseTC") = False
        End If

        arrTimerSettingSplit = Nothing
        ' IR
        sTimeString = gf_GetSecuritySettings(ModuleEnum.icInvoice, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        sTimeString = sTimeString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arrTimerSettingSplit = sTimeString.Split("|")
        If arrTimerSettingSplit(0) = 0 Then
            HttpContext.Current.Session("AllowRead_IR") = False
        End If

        arrTimerSettingSplit = Nothing
        ' Expense
        sTimeString = gf_GetSecuritySettings(ModuleEnum.icExpense, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        sTimeString = sTimeString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arrTimerSettingSplit = sTimeString.Split("|")
        If arrTimerSettingSplit(0) = 0 Then
            HttpContext.Current.Session("giAllowToUseEL") = False
        End If

    End Function
    ''' <summary>
    ''' Applies the read and update digits of the system-settings string, but only while the
    ''' gb_SecurityOn session flag is True. With security off, both session flags are left
    ''' untouched.
    ''' </summary>
    Public  Function gf_GetSystemSettingUserSecurity(ByVal UID As String) As Boolean
        Dim sTimeString As String
        Dim arrTimerSettingSplit() As String

        sTimeString = gf_GetSecuritySettings(ModuleEnum.icSystemSetting, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        sTimeString = sTimeString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arrTimerSettingSplit = sTimeString.Split("|")
        If (HttpContext.Current.Session("gb_SecurityOn") = True) Then
            ' Compared as text here, so only an exact "0" denies access.
            If (arrTimerSettingSplit(0) = "0") Then
                HttpContext.Current.Session("SYS_AllowRead") = False
            End If

            If (arrTimerSettingSplit(1) = "0") Then
                HttpContext.Current.Session("SYS_AllowUpdate") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Records, removes or clears logon rows in BQUsers for the session's product code. It returns
    ''' True only when the SQL ran, or when a supervisor logs on while over the limit. A blank
    ''' employee ID or an unknown action gives False.
    ''' </summary>
    Public  Function gf_UserLog(ByVal empID As String, ByVal fAction As String) As Boolean
        Dim iCount As Short
        Dim strSQLString As String
        Dim strCurrLogout As String
        Dim strCount As String
        Dim strtime As String
        Dim msg As System.Exception

        strSQLString = ""
        iCount = 0
        ' Cleared first, so callers reading gsMessage see only the message from this call.
        HttpContext.Current.Session("gsMessage") = ""
        If empID.Trim = "" Then Return False
        Select Case fAction.ToUpper
            Case "LOGON"

                ' Outside evaluation mode, more employees flagged as web users than paid licenses
                ' blocks every logon except the supervisor account. That account can then remove
                ' web users to get back under the limit.
                If HttpContext.Current.Session("giBQWebUsers") > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False Then
                    HttpContext.Current.Session("gsMessage") = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "<br>"
                    HttpContext.Current.Session("gsMessage") += " Number of Employees marked as Web Users = " & CStr(HttpContext.Current.Session("giBQWebUsers")) & "<br>"
                    HttpContext.Current.Session("gsMessage") += " If you like to purchase additional licenses, please contact"
                    HttpContext.Current.Session("gsMessage") += " BRINOMEX Software Sales department at 555-555-0100 or sales@vendor.example.<br><br>"
                    HttpContext.Current.Session("gsMessage") += " In case you like to continue with purchased licenses, please login using <b>supervisor</b> account<br>"
                    HttpContext.Current.Session("gsMessage") += " and from Settings- Manage Web Users screen remove some of the Web Users to match the number of purchased licenses."
                    If (empID.Trim.ToUpper = "SUPERVISOR") Then
                        Return True
                    Else
                        Return False
                    End If
                End If

                Try
                    ' Removes this employee's earlier row from the same client address first, so
                    ' logging on again does not count the same seat twice.
                    If HttpContext.Current.Session("gs_ClientIPAddress") <> "" Then
                        strCurrLogout = gf_CleanString(HttpContext.Current.Session("gs_ClientIPAddress"))
                        strSQLString = "DELETE FROM BQUsers WHERE (BQUsers.Misc1='" & HttpContext.Current.Session("ProdCode") & "') AND (BQUsers.Misc2='" & strCurrLogout & "') AND (BQUsers.EmployeeID='" & empID.ToUpper.Replace("'", "''") & "');"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)
                    End If

                    ' The count is taken before this user's row is inserted. With 5 paid licenses
                    ' and 5 rows, 5 is not greater than 5, so the logon goes ahead. With 6 rows it
                    ' is refused.
                    strSQLString = "SELECT COUNT(*) FROM BQUsers WHERE Misc1='" & HttpContext.Current.Session("ProdCode") & "'"
                    strCount = gf_ExecuteQueryScalar(strSQLString, HttpContext.Current.Session("cnGlobal"))
                    If Not String.IsNullOrEmpty(strCount) Then
                        iCount = CShort(strCount)
                    Else
                        iCount = 0
                    End If
                    ' On refusal only the message is set. The code falls out of the Try with no
                    ' Return, so the function gives False.
                    If iCount > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False Then
                        HttpContext.Current.Session("gsMessage") = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "<br>"
                        HttpContext.Current.Session("gsMessage") += " Number of users currently logged = " & iCount & "<br>"
                        HttpContext.Current.Session("gsMessage") += " If you like to purchase additional licenses, please contact <br>"
                        HttpContext.Current.Session("gsMessage") += " BRINOMEX Software Sales department at 555-555-0100 or sales@vendor.example .  <br>"
                    Else
                        strtime = gf_GetDecimalDate(Now)
                        ' The login time is written differently per provider: SQL Server gets a
                        ' quoted ISO date, and other providers get the unquoted decimal date from
                        ' gf_GetDecimalDate.
                        If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                            ' Each logon row gets a new GUID in braces as its UserID.
                            strSQLString = "INSERT INTO BQUsers (Misc1,Misc2,LoginTime,EmployeeID, UserID) VALUES('" & HttpContext.Current.Session("ProdCode") & "','" & HttpContext.Current.Session("gs_ClientIPAddress") & "','" & gf_ConvertDateToISOFormat(Now()) & "','" & empID.ToUpper.Replace("'", "''") & "','{" & System.Guid.NewGuid.ToString & "}');"
                        Else
                            strSQLString = "INSERT INTO BQUsers (Misc1,Misc2,LoginTime,EmployeeID, UserID) VALUES('" & HttpContext.Current.Session("ProdCode") & "','" & HttpContext.Current.Session("gs_ClientIPAddress") & "'," & strtime & ",'" & empID.ToUpper.Replace("'", "''") & "','{" & System.Guid.NewGuid.ToString & "}');"
                        End If
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)
                        Return True
                    End If
                Catch msg
                    Return False
                End Try
            ' Deletes every row for this employee under the product code, whatever client address
            ' they came from.
            Case "LOGOFF"
                strSQLString = "DELETE FROM BQUsers WHERE (EmployeeID='" & empID.ToUpper.Replace("'", "''") & "') "
                strSQLString &= "AND (Misc1 = '" & HttpContext.Current.Session("ProdCode") & "')"
                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)
                    Return True
                Catch
                    Return False
                Finally
                End Try
            ' Removes every logon row for the product, which frees all seats at once.
            Case "RESET"
                strSQLString = "DELETE FROM BQUsers WHERE Misc1 = '" & HttpContext.Current.Session("ProdCode") & "'"
                Try
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strSQLString)
                    Return True
                Catch
                    Return False
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Turns blank or whitespace-only input into DBNull.Value for database parameters. Anything
    ''' else comes back as trimmed text, so "  7 " becomes "7".
    ''' </summary>
    Public  Function gf_ValidateConstraints(pValue As Object, Optional pDataType As String = "String") As Object
        If pValue.ToString.Trim = "" Then Return DBNull.Value
        Return pValue.ToString.Trim
    End Function

    ''' <summary>
    ''' Shows an exception in an alert panel only when the DisplayExceptions session value is
    ''' nonzero, or when the caller forces it.
    ''' </summary>
    Public  Sub gp_ExceptionHandler(ex As Exception, Optional pForceMessageDisplay As Boolean = False, Optional pMessage As String = "")
        Dim strCustomMsg As String
        Dim msg As String

        'Start Ver10.1 Stop exception bubbling in case of user modified code or trigger
        If HttpContext.Current.Session("DisplayExceptions") Is Nothing Then
            ' A missing setting defaults to 0, which hides exceptions unless the caller forces
            ' display.
            HttpContext.Current.Session("DisplayExceptions") = 0
        End If

        ' A custom trigger message takes priority. Otherwise the message, target site and stack
        ' trace are joined by line breaks.
        If (HttpContext.Current.Session("DisplayExceptions") <> 0 OrElse pForceMessageDisplay) Then
            strCustomMsg = gf_ExtractCustomExceptionMessage(ex)

            If strCustomMsg <> "" Then
                Alert.Show(strCustomMsg, "alert", False, "MID", "Alert Panel")
            Else
                'Ver8.0- Added Error Handler
                msg = ex.Message.ToString() & vbCrLf & Convert.ToString(ex.TargetSite) & vbCrLf & Convert.ToString(ex.StackTrace)

                'Ver2.31 ~ ZFIX secure message handle
                msg = System.Web.HttpUtility.JavaScriptStringEncode(msg)

                ' The details have already passed through JavaScriptStringEncode, which escapes
                ' quotes, backslashes and line breaks so the text can sit inside a script string
                ' literal.
                Alert.Show(msg, "alert", False, "MID", "Alert Panel")

            End If
        End If
        'End Ver10.1
    End Sub
    ''' <summary>
    ''' Pulls the text that follows the custom-trigger marker out of an exception message. It
    ''' returns an empty string for Nothing or when there is no marker, which tells
    ''' gp_ExceptionHandler to show the full details instead.
    ''' </summary>
    Public  Function gf_ExtractCustomExceptionMessage(objEx As Exception) As String
        Dim strCustomMsg As String

        If Not objEx Is Nothing Then
            If objEx.Message.Contains("BRINOMEX Custom Trigger:") Then
                strCustomMsg = objEx.Message
                ' Keeps everything from the first marker onward, removes every copy of the marker,
                ' and trims. For example, "Error near: <marker> Quantity too high" becomes
                ' "Quantity too high".
                strCustomMsg = strCustomMsg.Substring(strCustomMsg.IndexOf("BRINOMEX Custom Trigger:")).Replace("BRINOMEX Custom Trigger:", "").Trim()

                strCustomMsg = System.Web.HttpUtility.JavaScriptStringEncode(strCustomMsg)
                Return strCustomMsg
            End If
        End If
        ' An empty result is the signal callers test for to fall back to standard handling.
        Return String.Empty
    End Function


#End Region

End Module
