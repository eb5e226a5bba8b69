' Helpers that the pages call, all reading session state (gs_UserID, cnGlobal, gb_SecurityOn,
' MainSecurity_Message). gp_MessageAlert counts a user's unread messages and hands them to a
' client script. gf_GetSingleSecuritySetting sizes a byte array from the module enum's Description
' through gf_GetEnumDescription, fills it from gf_GetSecuritySettings and answers for one slot.
' gf_GetClientComputerName builds a "NAME_ADDRESS" label for the calling machine from DNS and
' request server variables.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Module mdlGProc

    ''' <summary>
    ''' Does nothing unless the session's MainSecurity_Message flag is True. Otherwise it counts
    ''' messages to the session user for this action that are unread and whose DeleteStatus is not
    ''' 2.
    ''' </summary>
    Public Sub gp_MessageAlert(ByVal pMessageAction As Integer, ByVal Page1 As System.Web.UI.Page, Optional ByVal pOutSideFolder As Boolean = False)
        If HttpContext.Current.Session("MainSecurity_Message") = True Then
            Dim lngMessageCount As Integer = 0
            Dim lngLastMessageID As String
            Dim strMessageCount As String = ""
            lngLastMessageID = ""

            strMessageCount = gf_ExecuteQueryScalar("SELECT COUNT(MessageID) FROM MessageTable WHERE MessageTo='" & CStr(HttpContext.Current.Session("gs_UserID") & "").Replace("'", "''") & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 AND DeleteStatus <> 2;", HttpContext.Current.Session("cnGlobal"))

            ' An empty scalar result counts as zero; any other text goes through CInt.
            If strMessageCount <> "" Then
                lngMessageCount = CInt(strMessageCount)
            Else
                lngMessageCount = 0
            End If

            If lngMessageCount > 0 Then
                Dim strWaitSeconds As String
                Dim strOpacity As String
                ' Opacity and duration are read as user preferences, defaulting to "100" and "2",
                ' and are written unquoted into the script below.
                strOpacity = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "OPACITY", "100", True, HttpContext.Current.Session("gs_UserID").ToString)
                strWaitSeconds = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "DURATION", "2", True, HttpContext.Current.Session("gs_UserID").ToString)

                ' The count label is set only on pages that contain a control named lblmsgCount.
                If Not Page1.FindControl("lblmsgCount") Is Nothing Then
                    CType(Page1.FindControl("lblmsgCount"), Label).Text = " [ " & lngMessageCount & " ]"
                End If

                ' Takes the newest unread message by MessageDate. The script block is registered
                ' under the key "Message Alert", so a page gets it once however often this runs.
                lngLastMessageID = gf_ExecuteQueryScalar("SELECT TOP 1 MessageID FROM MessageTable WHERE MessageTo='" & CStr(HttpContext.Current.Session("gs_UserID") & "").Replace("'", "''") & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 AND DeleteStatus <> 2 ORDER BY MessageDate DESC", HttpContext.Current.Session("cnGlobal"))
                Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Message Alert", "<script language='Javascript'>gf_displayMessageAlert(" & lngMessageCount & ",'" & lngLastMessageID & "','" & pOutSideFolder & "' );setPreferencesForMessageDiv(" & strOpacity & "," & strWaitSeconds & ");</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when security is off. Otherwise it returns False only when the requested
    ''' zero-based slot holds an explicit 0, and True in every other case.
    ''' </summary>
    Public Function gf_GetSingleSecuritySetting(ByVal pModuleID As Object, ByVal pSecurityBitNo As Short) As Boolean
        Dim strSecuritySettings As String = ""
        Dim securityArray() As Byte
        Dim i As Short
        Dim intKeyNo As Integer
        Dim lngStringPositionNo As Short
        Try
            Dim moduleID As SecurityModuleID
            ' The array size comes from the enum member's Description. An undefined module, or a
            ' Description that cannot convert to Integer, falls back to 100.
            If [Enum].IsDefined(GetType(SecurityModuleID), pModuleID) Then
                [Enum].TryParse(Of SecurityModuleID)(CStr(pModuleID), moduleID)
                intKeyNo = gf_GetEnumDescription(moduleID)
            Else
                intKeyNo = 100
            End If
        Catch ex As Exception
            intKeyNo = 100
        End Try

        ' ReDim gives indices 0 to intKeyNo, so 100 yields 101 slots. Every slot starts at 1, so
        ' slots the stored string lacks grant access.
        ReDim securityArray(intKeyNo)


        For i = 0 To intKeyNo
            securityArray(i) = CByte("1")
        Next

        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            'Get Users Secuity String,
            'i.e. If it textFeilds then all reports settings would be: |0.|1|0|1|0|1|0|1|0|1|0|1|0|1|........

            strSecuritySettings = gf_GetSecuritySettings(pModuleID, HttpContext.Current.Session("gs_UserID") & "".ToUpper, HttpContext.Current.Session("cnGlobal"), True, False)
            ' Fills empty slots with 1. Each Replace skips overlapping pairs, so "1|||0|" becomes
            ' "1|1||0|" and then "1|1|1|0|".
            strSecuritySettings = strSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Mid drops the first and the last character: "|0|1|" becomes "0|1".
            If Left(strSecuritySettings, 1) = "|" Then
                strSecuritySettings = Mid(strSecuritySettings, 2, strSecuritySettings.Length - 2)
            End If

            'Start populating 'securityArray()' from 'strSecuritySettings'
            'Capture only non-seperator characters from 'strSecuritySettings', i.e. With above example output would be: |0|1|0|1|0|1|0|1|0|1|0|1|0|1|0| ....
            For i = 0 To ((Len(Trim$(strSecuritySettings))) - 1) Step 2
                ''Try and intialised current position in the array to '1', incase there
                ''Then start updating 'securityArray(i)' from 'strSecuritySettings' world
                Try
                    ' The loop reads every second character, assuming one-character values, into
                    ' consecutive slots: "1|0|1|" gives slot 0 = 1, slot 1 = 0, slot 2 = 1.
                    ' Positions past the array's end raise errors that are swallowed.
                    securityArray(lngStringPositionNo) = CByte("1")
                Catch
                End Try
                Try
                    ' Assigning the character to a Byte converts "0" or "1". A non-digit throws,
                    ' the error is swallowed, and the slot keeps the 1 set just above.
                    securityArray(lngStringPositionNo) = strSecuritySettings.Substring(i, 1)
                Catch
                End Try
                lngStringPositionNo = lngStringPositionNo + 1
            Next
            If securityArray(pSecurityBitNo) = 0 Then
                'Security set off for this section
                securityArray = Nothing
                Return False
            Else
                securityArray = Nothing
                Return True
            End If
        Else
            securityArray = Nothing
            ' With gb_SecurityOn not True, every slot counts as granted.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the member's DescriptionAttribute text, or its name when it has none. Any error
    ''' returns "100", which gf_GetSingleSecuritySetting uses as its default size.
    ''' </summary>
    Public Function gf_GetEnumDescription(ByVal EnumConstant As [Enum]) As String
        Try
            Dim fi As Reflection.FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())
            Dim attributes() As ComponentModel.DescriptionAttribute = DirectCast(fi.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
            If attributes.Length > 0 Then
                Return attributes(0).Description
            Else
                Return EnumConstant.ToString()
            End If
        Catch ex As Exception
            Return "100"
        End Try
    End Function

    Public Function gf_GetClientComputerName() As String

        Try
            Dim computerHostAddress As String
            Dim computerName As String

            computerName = ""
            Try
                ' Reverse-resolves REMOTE_HOST to an uppercased host name. A failed lookup leaves
                ' the name empty.
                Dim entry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                computerName = entry.HostName.ToUpper

            Catch ex As Exception

            End Try

            computerHostAddress = ""
            computerHostAddress = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            ' With a forwarded list "a, b", the last entry "b" is used. Without that header,
            ' REMOTE_ADDR is used.
            If String.IsNullOrEmpty(computerHostAddress) = False Then
                ' Use the last address from X-Forwarded-For
                Dim ipAddress() As String
                Dim ipAddress1 As String
                ipAddress = computerHostAddress.Split(New Char() {","c})
                ipAddress1 = ipAddress(ipAddress.Length - 1).Trim()
                computerHostAddress = ipAddress1
            Else
                computerHostAddress = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If
            ' For loopback, empty or IPv6 (colon) addresses, the server's own first address is
            ' used instead. If that address is IPv6, the first entry from Dns.Resolve replaces it.
            If computerHostAddress = "127.0.0.1" OrElse String.IsNullOrEmpty(computerHostAddress) OrElse computerHostAddress.Contains(":") Then
                Try
                    Dim hostName As String
                    Dim ip As String
                    Dim ip1 As System.Net.IPHostEntry
                    Dim ipAddress As System.Net.IPAddress
                    hostName = System.Net.Dns.GetHostName()
                    ip = System.Net.Dns.GetHostAddresses(hostName).GetValue(0).ToString
                    computerHostAddress = ip

                    ip1 = System.Net.Dns.Resolve(hostName)
                    ipAddress = System.Net.IPAddress.Parse(ip)
                    If ipAddress.AddressFamily.ToString() = System.Net.Sockets.ProtocolFamily.InterNetworkV6.ToString() Then
                        computerHostAddress = ip1.AddressList(0).ToString
                    End If
                Catch ex As Exception

                End Try
            End If
            ' Without a resolved name, the address stands in, giving "ADDR_ADDR".
            If String.IsNullOrEmpty(computerName) Then
                computerName = computerHostAddress
            End If

            Dim clientPcName As String
            clientPcName = computerName & "_" & computerHostAddress
            ' An empty part, or any error, returns an empty string instead of a half-built label.
            If String.IsNullOrEmpty(computerName) OrElse String.IsNullOrEmpty(computerHostAddress) Then
                Return System.String.Empty
            Else
                Return clientPcName
            End If
        Catch ex As Exception
            Return System.String.Empty
        End Try
    End Function




End Module
