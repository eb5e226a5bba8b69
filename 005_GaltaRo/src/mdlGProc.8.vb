' Shared page helpers for a web application that keeps its data connection and user identity in
' session state. They raise an unread-message popup through a registered client script, read one
' permission bit from a per-user security string, build a client identifier from request headers
' and DNS, load and save group memberships shown in a CheckBoxList, and compute two kinds of
' payment reference numbers with check digits. Database work goes through the session's "cnGlobal"
' connection. gp_GetLstGroup and gp_SetLstGroup read and write the same group-detail tables, and
' both match list items by their text.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Module mdlGProc

    ''' <summary>
    ''' Runs only when the session flag MainSecurity_Message is True. It counts the user's unread
    ''' messages of the given action type, leaving out DeleteStatus 2, and emits client script only
    ''' when that count is above zero.
    ''' </summary>
    Public Sub gp_MessageAlert(ByVal pMessageAction As Integer, ByVal Page1 As System.Web.UI.Page, Optional ByVal pOutSideFolder As Boolean = False)
        If HttpContext.Current.Session("MainSecurity_Message") = True Then
            Dim lngMessageCount As Integer = 0
            Dim lngLastMessageID As String
            Dim strMessageCount As String = ""
            lngLastMessageID = ""

            ' Single quotes in the user ID are doubled before it goes into the SQL text.
            ' pMessageAction is an Integer, so it is added without quotes.
            strMessageCount = gf_ExecuteQueryScalar("SELECT COUNT(MessageID) FROM MessageTable WHERE MessageTo='" & CStr(HttpContext.Current.Session("gs_UserID") & "").Replace("'", "''") & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 AND DeleteStatus <> 2;", HttpContext.Current.Session("cnGlobal"))

            ' An empty scalar result is treated as zero messages.
            If strMessageCount <> "" Then
                lngMessageCount = CInt(strMessageCount)
            Else
                lngMessageCount = 0
            End If

            If lngMessageCount > 0 Then
                Dim strWaitSeconds As String
                Dim strOpacity As String
                ' Opacity and display duration are per-user settings with defaults of 100 and 2.
                ' Both are written into the script below without quotes, so they must be numeric
                ' text.
                strOpacity = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "OPACITY", "100", True, HttpContext.Current.Session("gs_UserID").ToString)
                strWaitSeconds = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "DURATION", "2", True, HttpContext.Current.Session("gs_UserID").ToString)

                ' The count label is optional; a page without a control named lblmsgCount still
                ' gets the script.
                If Not Page1.FindControl("lblmsgCount") Is Nothing Then
                    CType(Page1.FindControl("lblmsgCount"), Label).Text = " [ " & lngMessageCount & " ]"
                End If

                ' Takes the newest unread message by MessageDate, using the same filter as the
                ' count, so the client can point at that message.
                lngLastMessageID = gf_ExecuteQueryScalar("SELECT TOP 1 MessageID FROM MessageTable WHERE MessageTo='" & CStr(HttpContext.Current.Session("gs_UserID") & "").Replace("'", "''") & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 AND DeleteStatus <> 2 ORDER BY MessageDate DESC", HttpContext.Current.Session("cnGlobal"))
                ' The script is keyed by type and "Message Alert", so a second call on the same
                ' page request adds no second block. pOutSideFolder is rendered as the text True
                ' or False.
                Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Message Alert", "<script language='Javascript'>gf_displayMessageAlert(" & lngMessageCount & ",'" & lngLastMessageID & "','" & pOutSideFolder & "' );setPreferencesForMessageDiv(" & strOpacity & "," & strWaitSeconds & ");</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns whether one bit of the user's security string for a module is on. The array size
    ''' comes from the module's enum Description read as a number, or 100 when the module is not a
    ''' defined enum value or the conversion fails. Every slot starts at 1, so bits missing from the
    ''' string count as allowed. pSecurityBitNo must lie within the array or the final lookup
    ''' throws.
    ''' </summary>
    Public Function gf_GetSingleSecuritySetting(ByVal pModuleID As Object, ByVal pSecurityBitNo As Short) As Boolean
        Dim strSecuritySettings As String = ""
        Dim securityArray() As Byte
        Dim i As Short
        Dim intKeyNo As Integer
        Dim lngStringPositionNo As Short
        Try
            Dim moduleID As SecurityModuleID
            ' The description is converted to Integer implicitly; non-numeric text throws, and the
            ' Catch sets the default of 100.
            If [Enum].IsDefined(GetType(SecurityModuleID), pModuleID) Then
                [Enum].TryParse(Of SecurityModuleID)(CStr(pModuleID), moduleID)
                intKeyNo = gf_GetEnumDescription(moduleID)
            Else
                intKeyNo = 100
            End If
        Catch ex As Exception
            intKeyNo = 100
        End Try

        ' ReDim gives intKeyNo + 1 elements, indices 0 to intKeyNo.
        ReDim securityArray(intKeyNo)


        For i = 0 To intKeyNo
            securityArray(i) = CByte("1")
        Next

        ' When security is switched off for the session, every bit reads as allowed.
        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            'Get Users Secuity String,
            'i.e. If it textFeilds then all reports settings would be: |0.|1|0|1|0|1|0|1|0|1|0|1|0|1|........

            strSecuritySettings = gf_GetSecuritySettings(pModuleID, HttpContext.Current.Session("gs_UserID") & "".ToUpper, HttpContext.Current.Session("cnGlobal"), True, False)
            ' Turns each empty slot between two separators into 1. Replace does not reuse the
            ' closing separator of one match as the start of the next, so repeated passes are
            ' needed: "|||" becomes "|1||" after one pass and "|1|1|" after two.
            strSecuritySettings = strSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' With a leading separator, both the first and the last character are cut, so the
            ' string is expected to end with a separator too. For example, "|0|1||1|" becomes
            ' "|0|1|1|1|" above and "0|1|1|1" here.
            If Left(strSecuritySettings, 1) = "|" Then
                strSecuritySettings = Mid(strSecuritySettings, 2, strSecuritySettings.Length - 2)
            End If

            'Start populating 'securityArray()' from 'strSecuritySettings'
            'Capture only non-seperator characters from 'strSecuritySettings', i.e. With above example output would be: |0|1|0|1|0|1|0|1|0|1|0|1|0|1|0| ....
            For i = 0 To ((Len(Trim$(strSecuritySettings))) - 1) Step 2
                ''Try and intialised current position in the array to '1', incase there
                ''Then start updating 'securityArray(i)' from 'strSecuritySettings' world
                Try
                    ' Values sit at every second character, and lngStringPositionNo counts the
                    ' slots. Continuing the example, "0|1|1|1" fills slots 0 to 3 with 0, 1, 1, 1.
                    ' Positions beyond the array fall into the empty Catch.
                    securityArray(lngStringPositionNo) = CByte("1")
                Catch
                End Try
                Try
                    ' The character is converted to Byte implicitly; a non-digit throws and the
                    ' slot keeps the 1 set just before.
                    securityArray(lngStringPositionNo) = strSecuritySettings.Substring(i, 1)
                Catch
                End Try
                lngStringPositionNo = lngStringPositionNo + 1
            Next
            ' A 0 in the requested slot denies; any other value, including the default 1, allows.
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
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the text of the enum member's DescriptionAttribute, or the member name when it has
    ''' none. A value with no matching field makes GetField return Nothing, which throws and yields
    ''' "100", the same default gf_GetSingleSecuritySetting uses.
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

    ''' <summary>
    ''' Builds "NAME_ADDRESS" for the requesting client, or returns an empty string when either part
    ''' cannot be found.
    ''' </summary>
    Public Function gf_GetClientComputerName() As String

        Try
            Dim computerHostAddress As String
            Dim computerName As String

            computerName = ""
            Try
                ' Reverse lookup of REMOTE_HOST. On any DNS failure the name stays empty and is
                ' later replaced by the address.
                Dim entry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                computerName = entry.HostName.ToUpper

            Catch ex As Exception

            End Try

            computerHostAddress = ""
            computerHostAddress = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            ' When X-Forwarded-For is present, its last comma-separated entry is taken, so "a, b"
            ' yields "b". Otherwise the direct peer address is used.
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
            ' Loopback, empty or IPv6 values (any value with a colon) are replaced by this
            ' server's first DNS address.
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
                    ' If that first address is IPv6, the first entry from Dns.Resolve is used
                    ' instead. Any failure keeps the address found so far.
                    If ipAddress.AddressFamily.ToString() = System.Net.Sockets.ProtocolFamily.InterNetworkV6.ToString() Then
                        computerHostAddress = ip1.AddressList(0).ToString
                    End If
                Catch ex As Exception

                End Try
            End If
            ' A client with no reverse DNS name gets its address in both parts, as in "x_x".
            If String.IsNullOrEmpty(computerName) Then
                computerName = computerHostAddress
            End If

            Dim clientPcName As String
            clientPcName = computerName & "_" & computerHostAddress
            If String.IsNullOrEmpty(computerName) OrElse String.IsNullOrEmpty(computerHostAddress) Then
                Return System.String.Empty
            Else
                Return clientPcName
            End If
        Catch ex As Exception
            Return System.String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Ticks the CheckBoxList items whose text equals a group ID stored for pID. Every item is
    ''' cleared first, so the list ends up mirroring the table. Errors go to gp_ExceptionHandler,
    ''' and the Finally closes the reader.
    ''' </summary>
    Public Sub gp_GetLstGroup(ByVal pID As String, ByVal TableName As String, ByRef lstGroups As System.Web.UI.WebControls.CheckBoxList)
        Dim dtrReader As IDataReader = Nothing
        Dim strQueryString As String = ""
        Dim i As Integer = 0

        Dim strFieldName As String = ""
        Dim lngCount As Integer
        lngCount = lstGroups.Items.Count - 1

        Try
            Select Case TableName.ToUpper
                Case "PROJECT"
                    strQueryString = "SELECT PGID FROM ProjectGroupDetail where ProjectID = '"
                    strQueryString = strQueryString & (pID & "").Replace("'", "''") & "' ORDER BY PGID;"
                    strFieldName = "PGID"
                Case "CLIENT"
                    strQueryString = "SELECT CGID FROM ClientGroupDetail where ClientID = '"
                    strQueryString = strQueryString & (pID & "").Replace("'", "''") & "' ORDER BY CGID;"
                    strFieldName = "CGID"
                Case "EMPLOYEE"
                    strQueryString = "SELECT EGID FROM EmployeeGroupDetail where EmployeeID = '"
                    strQueryString = strQueryString & (pID & "").Replace("'", "''") & "' ORDER BY EGID;"
                    strFieldName = "EGID"
                ' VENDOR reads the employee group table, which is also where gp_SetLstGroup writes
                ' vendors.
                Case "VENDOR"
                    strQueryString = "SELECT EGID FROM EmployeeGroupDetail where EmployeeID = '"
                    strQueryString = strQueryString & (pID & "").Replace("'", "''") & "' ORDER BY EGID;"
                    strFieldName = "EGID"
            End Select
            dtrReader = gf_ExecuteReader(strQueryString, HttpContext.Current.Session("cnGlobal"))

            'Uncheck all groups from group list
            For i = 0 To lngCount
                lstGroups.Items(i).Selected() = CBool("False")
            Next
            i = 0
            ' Each row is compared with the trimmed text of every item. Rows with no matching item
            ' are ignored, and an item matched by several rows is simply ticked again.
            While dtrReader.Read
                For i = 0 To lngCount
                    If dtrReader.Item(0).ToString().Trim() = lstGroups.Items(i).Text.Trim Then
                        lstGroups.Items(i).Selected() = CBool("True")
                    End If
                Next
            End While

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            gp_CloseReader(dtrReader)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the stored groups for pID with the ticked items. Existing rows are deleted first,
    ''' except 'ALL' (and 'All Vendors' for employees and vendors). Those same texts are skipped on
    ''' insert, so each kept row stays single.
    ''' </summary>
    Public Sub gp_SetLstGroup(ByVal pID As String, ByVal TableName As String, ByRef lstGroups As System.Web.UI.WebControls.CheckBoxList)

        Dim da As OleDbDataAdapter = Nothing
        Dim cbSwitchboard As OleDbCommandBuilder = Nothing
        da = Nothing
        Dim ds As New DataSet
        Dim dr As DataRow = Nothing

        Dim strFieldName As String = ""
        Dim strQueryString As String = ""
        Dim i As Short
        Dim lngCount As Short
        Dim strGroups As String = ""
        strGroups = ""
        strFieldName = ""
        i = 0
        lngCount = lstGroups.Items.Count - 1

        Try
            Select Case TableName.ToUpper
                Case "PROJECT"
                    strFieldName = "PGID"
                    'Before updating clear the Project Groups table for that project
                    strQueryString = "DELETE FROM ProjectGroupDetail where ProjectID ='" & (pID & "").Replace("'", "''") & "' AND PGID <> 'ALL';"
                    ' The delete runs as its own statement before any insert is built.
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQueryString)

                    ' WHERE 1=2 returns no rows but loads the table schema, which lets the command
                    ' builder generate the INSERT that da.Update uses.
                    strQueryString = "SELECT ProjectGroupDetail.* FROM  ProjectGroupDetail where 1=2;"

                    da = New OleDbDataAdapter(strQueryString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    cbSwitchboard = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPGD")
                    For i = 0 To lngCount
                        If lstGroups.Items(i).Selected() = CBool("True") Then
                            strGroups = lstGroups.Items(i).Text.Trim
                            If strGroups <> "ALL" Then
                                dr = ds.Tables("tblPGD").NewRow
                                ' Each new row gets a fresh GUID key. pID is stored unescaped
                                ' because it goes in as a column value, not into SQL text.
                                dr("PGDetailID") = System.Guid.NewGuid()
                                dr("ProjectID") = pID
                                dr("PGID") = strGroups
                                ds.Tables("tblPGD").Rows.Add(dr)
                            End If
                        End If
                    Next
                Case "CLIENT"
                    strFieldName = "CGID"
                    'Before updating clear the Client Groups table for that client
                    strQueryString = "DELETE FROM ClientGroupDetail where ClientID ='" & (pID & "").Replace("'", "''") & "' AND CGID <> 'ALL';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQueryString)

                    strQueryString = "SELECT ClientGroupDetail.* FROM  ClientGroupDetail where 1=2;"

                    da = New OleDbDataAdapter(strQueryString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    cbSwitchboard = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPGD")
                    For i = 0 To lngCount
                        If lstGroups.Items(i).Selected() = CBool("True") Then
                            strGroups = lstGroups.Items(i).Text.Trim
                            If strGroups <> "ALL" Then
                                dr = ds.Tables("tblPGD").NewRow
                                dr("CGDetailID") = System.Guid.NewGuid()
                                dr("ClientID") = pID
                                dr("CGID") = strGroups
                                ds.Tables("tblPGD").Rows.Add(dr)
                            End If
                        End If
                    Next
                Case "EMPLOYEE", "VENDOR"
                    strFieldName = "EGID"
                    'Before updating clear the Employee Groups table for that employee
                    strQueryString = "DELETE FROM EmployeeGroupDetail where EmployeeID ='" & (pID & "").Replace("'", "''") & "' AND EGID <> 'ALL' AND EGID <> 'All Vendors';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), strQueryString)

                    strQueryString = "SELECT EmployeeGroupDetail.* FROM  EmployeeGroupDetail where 1=2;"

                    da = New OleDbDataAdapter(strQueryString, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    cbSwitchboard = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPGD")
                    For i = 0 To lngCount
                        If lstGroups.Items(i).Selected() = CBool("True") Then
                            strGroups = lstGroups.Items(i).Text.Trim
                            If Not (strGroups = "ALL") And Not (strGroups = "All Vendors") Then
                                dr = ds.Tables("tblPGD").NewRow
                                dr("EGDetailID") = System.Guid.NewGuid()
                                dr("EmployeeID") = pID
                                dr("EGID") = strGroups
                                ds.Tables("tblPGD").Rows.Add(dr)
                            End If
                        End If
                    Next
            End Select

            ' For an unrecognised TableName no case runs, da stays Nothing and no rows are added,
            ' so Update is skipped.
            If ds.HasChanges(DataRowState.Added) Then
                da.Update(ds, "tblPGD")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False)
        Finally
            ' The adapter, command builder and DataSet are disposed whether or not the save
            ' succeeded.
            If da IsNot Nothing Then da.Dispose()
            da = Nothing
            If cbSwitchboard IsNot Nothing Then cbSwitchboard.Dispose()
            cbSwitchboard = Nothing
            ds.Dispose()
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends a check digit to a digits-only invoice number. The weights 7, 3, 1 repeat from the
    ''' rightmost digit, and the check digit is what brings the weighted sum up to the next multiple
    ''' of ten. A non-digit character or an error gives DBNull, and an empty string gives "0".
    ''' </summary>
    Public Function gf_GETReferenceNum(ByVal pInvoiceNo As String) As Object
        Dim lngCheckDigit As Integer
        Dim lngTotal As Integer
        Dim lngNumericValue As Integer
        Dim lngMultplyBy As Integer
        Dim strInvoiceNo As String
        Dim lngLength As Integer
        Dim strReferenceNo As String
        Dim strNewInvoiceNumber As String
        Dim i As Integer

        Try
            lngMultplyBy = 7
            lngTotal = 0
            strInvoiceNo = ""
            strNewInvoiceNumber = ""
            lngLength = Len(pInvoiceNo)
            strNewInvoiceNumber = pInvoiceNo

            For i = 1 To lngLength

                ' Mid reads the untouched copy right to left through the shrinking lngLength and
                ' stops at the first non-digit.
                If Not IsNumeric(Mid(strNewInvoiceNumber, lngLength, 1)) Then
                    Return System.DBNull.Value
                End If

                lngLength = lngLength - 1

                ' Takes the last character of the shrinking pInvoiceNo and then cuts it off, so
                ' the digit used is the one just checked.
                strInvoiceNo = pInvoiceNo.Substring((Len(pInvoiceNo) - 1), 1)
                pInvoiceNo = pInvoiceNo.ToString.Substring(0, lngLength)

                Select Case lngMultplyBy

                    Case 7
                        lngTotal = lngTotal + (Integer.Parse(strInvoiceNo) * 7)
                        lngMultplyBy = 3
                    Case 3
                        lngTotal = lngTotal + (Integer.Parse(strInvoiceNo) * 3)
                        lngMultplyBy = 1
                    Case 1
                        lngTotal = lngTotal + Integer.Parse(strInvoiceNo)
                        lngMultplyBy = 7
                End Select
            Next
            lngCheckDigit = 0

            lngNumericValue = 0
            ' Worked example for "1234": 4*7 + 3*3 + 2*1 + 1*7 = 46. The last digit 6 is not zero,
            ' so "4" & "0" gives 40, and adding 10 gives 50.
            lngNumericValue = CInt(lngTotal.ToString.Substring((Len(lngTotal.ToString) - 1), 1))
            If lngNumericValue <> 0 Then
                lngCheckDigit = Integer.Parse((lngTotal.ToString).Substring(0, (Len(lngTotal.ToString) - 1)) + "0") + 10
            Else
                ' A total ending in 0 gives a check digit of 0.
                lngCheckDigit = lngTotal
            End If

            ' Subtraction binds tighter than &, so the single digit 50 - 46 = 4 is appended,
            ' giving "12344".
            strReferenceNo = strNewInvoiceNumber.ToString & lngCheckDigit - lngTotal
            Return strReferenceNo

        Catch ex As Exception
            Return System.DBNull.Value
        End Try
    End Function
    ''' <summary>
    ''' Maps the letters A to Z, in either case, to 10 to 35; 36 marks any other character as
    ''' invalid.
    ''' </summary>
    Private Function gf_RFAlpha_Value(ByVal pRFValue As String) As Integer
        Select Case pRFValue.ToString.ToUpper
            Case "A"
                Return 10
            Case "B"
                Return 11
            Case "C"
                Return 12
            Case "D"
                Return 13
            Case "E"
                Return 14
            Case "F"
                Return 15
            Case "G"
                Return 16
            Case "H"
                Return 17
            Case "I"
                Return 18
            Case "J"
                Return 19
            Case "K"
                Return 20
            Case "L"
                Return 21
            Case "M"
                Return 22
            Case "N"
                Return 23
            Case "O"
                Return 24
            Case "P"
                Return 25
            Case "Q"
                Return 26
            Case "R"
                Return 27
            Case "S"
                Return 28
            Case "T"
                Return 29
            Case "U"
                Return 30
            Case "V"
                Return 31
            Case "W"
                Return 32
            Case "X"
                Return 33
            Case "Y"
                Return 34
            Case "Z"
                Return 35
            Case Else
                Return 36
        End Select
    End Function
    ''' <summary>
    ''' Builds an RF-prefixed reference. Letters are replaced by their two-digit values, and
    ''' "271500" is appended. The check pair is 98 minus the remainder mod 97, zero-padded, followed
    ''' by the original invoice text.
    ''' </summary>
    Public Function gf_GetRFNumber(ByVal pInvoiceNo As String) As Object
        Dim intLength As Integer
        Dim strCharacter As String
        Dim strNewInvoiceNumber As String
        Dim lresult As Double
        Dim strReferenceNumber As String
        Dim i As Integer
        Try
            strReferenceNumber = ""
            strNewInvoiceNumber = ""
            strCharacter = ""
            intLength = Len(pInvoiceNo)
            strNewInvoiceNumber = pInvoiceNo
            For i = 1 To intLength
                strCharacter = Mid(strNewInvoiceNumber, intLength, 1)
                intLength = intLength - 1
                ' A non-digit that is not a letter returns DBNull. Replace converts every
                ' occurrence of a letter at once, so later visits to the same letter change
                ' nothing.
                If IsNumeric(strCharacter) = False Then
                    If gf_RFAlpha_Value(strCharacter) = 36 Then
                        Return System.DBNull.Value
                    Else
                        pInvoiceNo = pInvoiceNo.ToString.Replace(strCharacter, gf_RFAlpha_Value(strCharacter))
                    End If
                End If
            Next
            ' Under the same mapping, "271500" is R = 27 and F = 15 followed by two zeros.
            strReferenceNumber = pInvoiceNo + "271500"
            ' A string too long for Decimal overflows, and the Catch returns DBNull. Example:
            ' "1234" gives 1234271500 mod 97 = 44, and 98 - 44 = 54, so the result is "RF541234".
            lresult = CDbl(Decimal.Parse(strReferenceNumber) Mod 97)
            strReferenceNumber = "RF" & (98 - lresult).ToString("00") & strNewInvoiceNumber

            Return strReferenceNumber
        Catch ex As Exception
            Return System.DBNull.Value
        End Try
    End Function

End Module
