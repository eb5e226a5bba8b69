' Helpers in this part of the shared module keep an entity's group memberships in step with a
' CheckBoxList, turn payment-method text into enum values, append check digits to invoice numbers,
' and run the login sequence. gp_GetLstGroup reads stored memberships to tick boxes, and
' gp_SetLstGroup writes the ticked boxes back. Both group routines and the login path work through
' the connection held in Session("cnGlobal"). The two reference-number functions are pure string
' arithmetic and return DBNull.Value when they reject input. gf_ValidateViewState loads
' application settings and then hands off to gf_LoginValidateCode, which fills many session
' variables.
Imports System.IO
Imports System.Web
Imports BQLicenseKey
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports System.Data.Common
Imports System.Drawing.Color
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Exception
Imports Microsoft.Exchange.WebServices.Data
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports System.Web.UI.ClientScriptManager

Partial Module mdlGProc

    ''' <summary>
    ''' Ticks the boxes in lstGroups for the groups that the entity pID belongs to, and leaves every
    ''' other box cleared.
    ''' </summary>
    Public Sub gp_GetLstGroup(ByVal pID As String, ByVal TableName As String _
        , ByRef lstGroups As CheckBoxList)
        Dim rsData As IDataReader = Nothing
        Dim i As Integer
        Dim InStrSQL As String = ""
        i = 0
        Dim LstMax As Integer = lstGroups.Items.Count - 1
        Dim ColName As String = ""

        Try
            ' VENDOR reads the same employee table and column as EMPLOYEE. Any other TableName
            ' builds no query.
            Select Case TableName.ToUpper
                Case "PROJECT"
                    InStrSQL = "SELECT PGID FROM ProjectGroupDetail where ProjectID = '"
                    ' Single quotes in the ID are doubled so an apostrophe stays inside the SQL
                    ' literal.
                    InStrSQL = InStrSQL & Replace(pID, "'", "''") & "' ORDER BY PGID;"
                    ColName = "PGID"
                Case "CLIENT"
                    InStrSQL = "SELECT CGID FROM ClientGroupDetail where ClientID = '"
                    InStrSQL = InStrSQL & Replace(pID, "'", "''") & "' ORDER BY CGID;"
                    ColName = "CGID"
                Case "EMPLOYEE"
                    InStrSQL = "SELECT EGID FROM EmployeeGroupDetail where EmployeeID = '"
                    InStrSQL = InStrSQL & Replace(pID, "'", "''") & "' ORDER BY EGID;"
                    ColName = "EGID"
                Case "VENDOR"
                    InStrSQL = "SELECT EGID FROM EmployeeGroupDetail where EmployeeID = '"
                    InStrSQL = InStrSQL & Replace(pID, "'", "''") & "' ORDER BY EGID;"
                    ColName = "EGID"
            End Select

            rsData = gf_ExecuteReader(InStrSQL, HttpContext.Current.Session("cnGlobal"))

            ' Every box is cleared first so that only groups returned by the query end up ticked.
            ' The strings "False" and "True" are converted to Boolean by VB.
            For i = 0 To LstMax
                lstGroups.Items(i).Selected = "False"
            Next

            i = 0

            Do While rsData.Read
                For i = 0 To LstMax
                    ' The match uses the trimmed item Text, not Value, so each item's text must
                    ' hold the group ID. A row with no matching item is ignored, and every item
                    ' whose text matches a row is ticked.
                    If rsData(0).ToString.Trim = lstGroups.Items(i).Text.Trim Then
                        lstGroups.Items(i).Selected = "True"
                    End If
                Next

            Loop

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' Runs on both success and error, so the reader is released either way.
            gp_CloseReader(rsData)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the entity's stored group rows with the currently ticked items, keeping the
    ''' reserved group rows untouched.
    ''' </summary>
    Public Sub gp_SetLstGroup(ByVal pID As String, ByVal TableName As String _
        , ByRef lstGroups As CheckBoxList)
        Dim daAcc As OleDbDataAdapter = Nothing
        Dim DbAccCommand As OleDbCommandBuilder = Nothing
        Dim ds As DataSet = New DataSet
        Dim drAcc As DataRow = Nothing
        Dim iIndex As Short
        Dim InStrSQL As String = ""
        Dim GrpText As String = ""
        Dim ColName As String = ""
        iIndex = 0
        Dim LstMax As Short = lstGroups.Items.Count - 1

        Try
            Select Case TableName.ToUpper
                Case "PROJECT"
                    ColName = "PGID"
                    ' Existing rows are deleted before new ones are inserted, so a resave does not
                    ' duplicate them. ALL is never deleted and never inserted, so its stored state
                    ' does not depend on its box.
                    InStrSQL = "DELETE FROM ProjectGroupDetail where ProjectID ='" & Replace(pID, "'", "''") & "' AND PGID <> 'ALL';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), InStrSQL)
                    ' The condition 1=2 returns no rows but still gives the column layout, so Fill
                    ' creates an empty table shaped like the real one.
                    InStrSQL = "SELECT ProjectGroupDetail.* FROM  ProjectGroupDetail where 1=2;"
                    daAcc = New OleDbDataAdapter(InStrSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    ' The command builder supplies the INSERT that daAcc.Update uses. It must
                    ' still be alive when Update runs, which is why it is disposed only in
                    ' Finally.
                    DbAccCommand = New OleDbCommandBuilder(daAcc)
                    daAcc.Fill(ds, "tblPGD")

                    For iIndex = 0 To LstMax
                        If lstGroups.Items(iIndex).Selected = "True" Then
                            GrpText = lstGroups.Items(iIndex).Text.Trim
                            If GrpText <> "ALL" Then
                                drAcc = ds.Tables("tblPGD").NewRow
                                ' Each inserted row gets a fresh GUID as its key.
                                drAcc("PGDetailID") = Guid.NewGuid
                                drAcc("ProjectID") = pID
                                drAcc("PGID") = GrpText
                                ds.Tables("tblPGD").Rows.Add(drAcc)
                            End If
                        End If
                    Next iIndex

                Case "CLIENT"
                    ColName = "CGID"
                    InStrSQL = "DELETE FROM ClientGroupDetail where ClientID ='" & Replace(pID, "'", "''") & "' AND CGID <> 'ALL';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), InStrSQL)
                    InStrSQL = "SELECT ClientGroupDetail.* FROM  ClientGroupDetail where 1=2;"
                    daAcc = New OleDbDataAdapter(InStrSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    DbAccCommand = New OleDbCommandBuilder(daAcc)
                    daAcc.Fill(ds, "tblPGD")

                    For iIndex = 0 To LstMax
                        If lstGroups.Items(iIndex).Selected = "True" Then
                            GrpText = lstGroups.Items(iIndex).Text.Trim
                            If GrpText <> "ALL" Then
                                drAcc = ds.Tables("tblPGD").NewRow
                                drAcc("CGDetailID") = Guid.NewGuid
                                drAcc("ClientID") = pID
                                drAcc("CGID") = GrpText
                                ds.Tables("tblPGD").Rows.Add(drAcc)
                            End If
                        End If
                    Next iIndex

                ' EMPLOYEE and VENDOR both write EmployeeGroupDetail, and here 'All Vendors' is
                ' reserved as well as ALL.
                Case "EMPLOYEE", "VENDOR"
                    ColName = "EGID"
                    InStrSQL = "DELETE FROM EmployeeGroupDetail where EmployeeID ='" & Replace(pID, "'", "''") & "' AND EGID <> 'ALL' AND EGID <> 'All Vendors';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), InStrSQL)
                    InStrSQL = "SELECT EmployeeGroupDetail.* FROM  EmployeeGroupDetail where 1=2;"
                    daAcc = New OleDbDataAdapter(InStrSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    DbAccCommand = New OleDbCommandBuilder(daAcc)
                    daAcc.Fill(ds, "tblPGD")

                    For iIndex = 0 To LstMax
                        If lstGroups.Items(iIndex).Selected = "True" Then
                            GrpText = lstGroups.Items(iIndex).Text.Trim
                            ' For example, if ALL, Admin and All Vendors are ticked, only an Admin
                            ' row is inserted.
                            If GrpText <> "ALL" And GrpText <> "All Vendors" Then
                                drAcc = ds.Tables("tblPGD").NewRow
                                drAcc("EGDetailID") = Guid.NewGuid
                                drAcc("EmployeeID") = pID
                                drAcc("EGID") = GrpText
                                ds.Tables("tblPGD").Rows.Add(drAcc)
                            End If
                        End If
                    Next iIndex

            End Select

            ' Update runs only when rows were added. If nothing was ticked, the delete has already
            ' left just the reserved rows. With an unknown TableName no table exists, HasChanges
            ' is False, and the Nothing adapter is never used.
            If ds.HasChanges(DataRowState.Added) Then
                daAcc.Update(ds, "tblPGD")
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The adapter and builder are disposed only when they were created, since an unknown
            ' TableName creates neither.
            If daAcc IsNot Nothing Then
                daAcc.Dispose()
            End If
            daAcc = Nothing
            If DbAccCommand IsNot Nothing Then
                DbAccCommand.Dispose()
            End If
            DbAccCommand = Nothing
            ds.Dispose()
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Matching ignores case and surrounding spaces. Empty or unrecognised text maps to Check.
    ''' </summary>
    Public Function gf_PaymentMethod(ByVal pddPayMethod As String) As Integer
        Select Case pddPayMethod.Trim.ToUpper
            Case "CASH"
                Return BQENUMS.BQWS_PayMethod.Cash
            Case "CHECK"
                Return BQENUMS.BQWS_PayMethod.Check
            Case "CREDIT"
                Return BQENUMS.BQWS_PayMethod.Credit
            Case "CREDIT CARD"
                Return BQENUMS.BQWS_PayMethod.Credit_Card
            Case "DEBIT"
                Return BQENUMS.BQWS_PayMethod.Debit
            Case "EFT"
                Return BQENUMS.BQWS_PayMethod.EFT
            Case "MONEY ORDER"
                Return BQENUMS.BQWS_PayMethod.Money_Order
            Case "WRITEOFF"
                Return BQENUMS.BQWS_PayMethod.Writeoff
            Case "OTHER"
                Return BQENUMS.BQWS_PayMethod.Other
            Case "USE RETAINER"
                Return BQENUMS.BQWS_PayMethod.UseRetainer
            Case "NSF"
                Return BQENUMS.BQWS_PayMethod.NSF
            Case Else
                Return BQENUMS.BQWS_PayMethod.Check
        End Select

    End Function

    ''' <summary>
    ''' Appends a check digit to an all-digit invoice number. Digits are weighted 7, 3, 1 repeating
    ''' from the rightmost digit. The weighted sum is rounded up to the next multiple of ten, and
    ''' the difference becomes the check digit. For "123": 3*7 + 2*3 + 1*1 = 28, which rounds up to
    ''' 30, giving check digit 2 and the result "1232".
    ''' </summary>
    Public Function gf_GETReferenceNum(ByVal pInvoiceNo As String) As Object
        Try
            Dim i As Integer
            Dim LenInvNo As Integer
            Dim strDigit As String

            Dim NewReferenceNum As String
            Dim tempInvoiceNo As String
            Dim WorkingNo As Integer
            Dim WeightedTotal As Integer
            Dim WeightIndex As Integer

            WeightIndex = 7 ' starting Weight factor 7,3,1 and repeated 

            WeightedTotal = 0
            strDigit = ""
            tempInvoiceNo = ""

            LenInvNo = Len(pInvoiceNo)
            tempInvoiceNo = pInvoiceNo

            For i = 1 To LenInvNo
                ' Position LenInvNo of the unchanged copy is the same character as the last one of
                ' the shrinking pInvoiceNo. A non-digit anywhere returns DBNull.Value.
                If IsNumeric(Mid(tempInvoiceNo, LenInvNo, 1)) = False Then
                    gf_GETReferenceNum = DBNull.Value
                    Exit Function
                Else

                    LenInvNo = LenInvNo - 1
                    ' The last character is taken and then cut off, so each pass consumes one
                    ' digit from the right.
                    strDigit = pInvoiceNo.Substring(Len(pInvoiceNo) - 1, 1)
                    pInvoiceNo = pInvoiceNo.ToString.Substring(0, LenInvNo)
                    Select Case WeightIndex

                        Case 7
                            WeightedTotal = WeightedTotal + (Integer.Parse(strDigit) * 7)
                            WeightIndex = 3
                        Case 3
                            WeightedTotal = WeightedTotal + (Integer.Parse(strDigit) * 3)
                            WeightIndex = 1
                        Case 1
                            WeightedTotal = WeightedTotal + (Integer.Parse(strDigit))
                            WeightIndex = 7
                    End Select

                End If

            Next i

            WorkingNo = 0

            Dim LastDigit As Integer = 0

            ' This rounds up without a modulo. For 28, "2" & "0" = 20, plus 10 gives 30. For a
            ' single digit such as 7, "" & "0" = 0, plus 10 gives 10. A total already ending in 0
            ' is kept, so its check digit is 0.
            LastDigit = WeightedTotal.ToString.Substring(Len(WeightedTotal.ToString) - 1, 1)
            If LastDigit <> 0 Then
                WorkingNo = (Integer.Parse(WeightedTotal.ToString.Substring(0, Len(WeightedTotal.ToString) - 1) & "0")) + 10
            Else
                WorkingNo = WeightedTotal
            End If

            ' tempInvoiceNo still holds the whole input because pInvoiceNo was consumed by the
            ' loop. WorkingNo - WeightedTotal is always 0 to 9, so exactly one digit is appended.
            ' Empty input yields "0".
            NewReferenceNum = tempInvoiceNo.ToString() & (WorkingNo - WeightedTotal)
            gf_GETReferenceNum = NewReferenceNum

        Catch ex As Exception
            ' Nothing input (tempInvoiceNo.ToString) or a character that passes IsNumeric but
            ' fails Integer.Parse ends here as DBNull.Value.
            gf_GETReferenceNum = DBNull.Value
        End Try

    End Function

    ''' <summary>
    ''' Maps a letter A to Z, in either case, to 10 through 35. Anything else returns 36, which the
    ''' caller treats as a rejection marker.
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
    ''' Builds an RF creditor reference in the ISO 11649 style. Letters become two-digit numbers,
    ''' "271500" is appended, and the remainder mod 97 is taken. "RF", then 98 minus the remainder
    ''' padded to two digits, is prefixed to the original text. For "1": 1271500 mod 97 = 24, so the
    ''' result is "RF741".
    ''' </summary>
    Public Function gf_GetRFNumber(ByVal pInvoiceNo As String) As Object
        Try
            Dim LenofInvNo As Integer
            Dim strDigit As String = ""
            Dim WorkInvNo As String = ""
            Dim pRFNumbers As String = ""
            Dim NewValue As Double
            LenofInvNo = Len(pInvoiceNo)
            WorkInvNo = pInvoiceNo

            For i As Integer = 1 To LenofInvNo
                ' Characters are read from WorkInvNo, which never changes, while pInvoiceNo is
                ' being rewritten with numbers.
                strDigit = Mid(WorkInvNo, LenofInvNo, 1)
                LenofInvNo = LenofInvNo - 1
                If IsNumeric(strDigit) = False Then
                    ' A space, hyphen or any other non-alphanumeric character maps to 36 and
                    ' returns DBNull.Value.
                    Select Case gf_RFAlpha_Value(strDigit)
                        Case Is = 36
                            gf_GetRFNumber = DBNull.Value
                            Exit Function
                        Case Else
                            ' Replace swaps every occurrence of that exact character, so later
                            ' repeats of it find nothing left to replace. A lowercase letter still
                            ' gets its value because the mapping uppercases it, but "a" and "A"
                            ' are each replaced on their own pass.
                            pInvoiceNo = pInvoiceNo.ToString.Replace(strDigit, gf_RFAlpha_Value(strDigit))
                    End Select
                End If
            Next i
            ' 27 and 15 are the values of R and F from gf_RFAlpha_Value, and the trailing 00 holds
            ' the place of the check digits.
            pRFNumbers = pInvoiceNo & "271500" ' To this add the RF = 2715 + 00
            NewValue = 0
            ' Reducing mod 97 after each digit keeps the running value below 970, so long
            ' references cannot overflow. For "1271500" the running values are 1, 12, 30, 10, 8,
            ' 80, 24.
            For Each c As Char In pRFNumbers
                NewValue = (NewValue * 10 + Integer.Parse(c.ToString)) Mod 97
            Next
            ' The remainder is 0 to 96, so the check value is 2 to 98, and "00" pads it to two
            ' digits. WorkInvNo keeps the letters as they were typed.
            pRFNumbers = "RF" & (98 - NewValue).ToString("00") & WorkInvNo ' This is the modulo for 97. 
            gf_GetRFNumber = pRFNumbers

        Catch ex As Exception
            gf_GetRFNumber = DBNull.Value
        End Try

    End Function

    ''' <summary>
    ''' Runs the full logon: product and database-version gates, then registration, web-user and
    ''' password checks, then loading of security, settings and labels into the session. It returns
    ''' True only when the logon log or the session InEvalMode flag reports success.
    ''' </summary>
    Public Function gf_LoginValidateCode(ByVal pUserID As String, ByVal pPassword As String _
        , Optional ByRef RtnEvalMsg As String = "", Optional ByRef RtnStatusMsg As String = "") As Boolean

        ' The IP and session ID are stored before any gate, so failed attempts record them too.
        HttpContext.Current.Session("gs_ClientIPAddress") = gf_GetClientIPAddress()
        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

        ' The global connection is set up here, before the queries that follow use
        ' Session("cnGlobal").
        gp_cnGlobal(True)

        ' A SQLOLEDB connection string combined with product code REG is refused. A licence
        ' message is written and the response is ended.
        If InStr(1, HttpContext.Current.Session("gs_ConnectString").ToString(), "SQLOLEDB") <> 0 _
            And UCase(HttpContext.Current.Session("ProdCode")) = "REG" Then
            HttpContext.Current.Response.Write(("<P><P><U><Center><B><FONT Face= 'Arial' color ='darkBlue' size=4 >" _
                            + "Invalid " + HttpContext.Current.Session("gs_MyProductName") + " Enterprise License Number") _
                            & ("</B><br><P></U><P><FONT Face= 'Arial' color ='black' size=3 >" _
                           + "You don't have a valid License for " + HttpContext.Current.Session("gs_MyProductName") + (" Enterprise version." _
                           + "<br>To purchase License for Enterprise version please call Contoso Ltd.")) _
                            & "<BR> <P>")
            ' Clearing both values means later code in this session finds no connection string and
            ' no connection.
            HttpContext.Current.Session("gs_ConnectString") = ""
            HttpContext.Current.Session("cnGlobal") = Nothing
            HttpContext.Current.Response.End()
            Return False
        End If

        Dim tmpDBVersion As String
        tmpDBVersion = gf_ExecuteQueryScalar("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", HttpContext.Current.Session("cnGlobal"))
        ' An empty version string passes. Any other value that differs from the expected version
        ' blocks the logon with an alert.
        If tmpDBVersion <> "16.00" AndAlso tmpDBVersion <> "" Then
            Dim strMessage As String = ""
            strMessage = "The system has detected that your database needs "
            strMessage += "to be updated to the current version.\n"
            strMessage += "System cannot open this file unless the file is updated.\n\n"
            strMessage += "Please contact your system administrator."
            Alert.Show(strMessage, "alert", False, "MID", "Alert Panel")
            Return False
        End If
        ' Security is reset to off before the checks. gp_SetSecuritySessionVariables runs before
        ' the flag is read below.
        HttpContext.Current.Session("gb_SecurityOn") = False
        'check for valid license and valid WELLEZA Code
        'Check if Web User
        If gf_IsRegistered(RtnEvalMsg, RtnStatusMsg) = True AndAlso _
        gf_IsWebUser(pUserID.Trim, RtnStatusMsg) = True AndAlso _
        gf_IsValidBQPassword(pUserID.Trim, pPassword.Trim, RtnStatusMsg) = True Then
            ' Reached only when the registration, web-user and password checks all return True.
            ' AndAlso stops at the first failure, and each check receives RtnStatusMsg.
            gp_SetSecuritySessionVariables()
            ' Per-user main, report, other and system-setting security is loaded only when
            ' security is on.
            If HttpContext.Current.Session("gb_SecurityOn") = True Then
                gp_GetMainSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                gp_GetStandardReportsSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                gp_getOtherUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                gf_GetSystemSettingUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
            End If
            gp_GetWebiSettings()
            gp_SetDecFormat()
            gp_GetCustomLabels()
            gp_GetCustomActivities()
            Dim InEvalMode As Boolean
            InEvalMode = False

            'Must always be called first
            InEvalMode = (gf_UserLog(HttpContext.Current.Session("gs_UserID"), "LOGON") Or HttpContext.Current.Session("InEvalMode"))

            ' The InEvalMode value, from the logon log OR the session flag, decides success below.
            ' The connection is then closed, with any error ignored, before the database change
            ' routines run.
            Try
                HttpContext.Current.Session("cnGlobal").Close()
            Catch
            End Try
            gp_DBChangeTransactionTable()
            gp_DBUpdateAccountTypeDisplayOrder() 'Adding Change of DB Function for change in account Type display order
            If InEvalMode = True Then
                Try
                    ' Event-log failures are swallowed so they cannot turn a successful logon into
                    ' a failure.
                    WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString(), "Login", "Logged In", Trim(HttpContext.Current.Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & HttpContext.Current.Session("gs_UserID").ToString & ")")
                Catch ex As Exception

                End Try
                Return True
            Else
                ' On failure the message comes from Session("gsMessage"), and the stored user ID
                ' and password are blanked so the session does not look logged in.
                RtnStatusMsg = HttpContext.Current.Session("gsMessage")
                HttpContext.Current.Session("gs_UserID") = ""
                HttpContext.Current.Session("gs_UserPassword") = ""
                Return False
            End If
        Else
            Return False
        End If
    End Function ' End gf_LoginValidateCode()

    ''' <summary>
    ''' A blank user ID returns False without loading settings. Nothing also compares equal to "" in
    ''' VB, so it returns False as well. The password is passed through unchecked, and
    ''' gf_LoginValidateCode decides.
    ''' </summary>
    Public Function gf_ValidateViewState(ByVal pUserID As String, ByVal pPassword As String) As Boolean
        If pUserID <> "" Then
            gp_LoadApplicationSettings()
            If gf_LoginValidateCode(pUserID, pPassword) = True Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

End Module
