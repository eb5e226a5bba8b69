Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Module mdlGProc
    ''' <summary>
    ''' This field is module-level, so one value is shared by every request and session in the
    ''' application. When the client use right is denied, gf_GetClientSecurity writes it as the
    ''' whole response and then ends the request.
    ''' </summary>
    Public gs_SecurityPermissionMessage As String
#Region "Client Specific"
    ''' <summary>
    ''' Fills the session with client and client-contact permission flags for the given login, read
    ''' from security module 6. Every flag starts True. A flag is cleared only when three things
    ''' hold: gb_SecurityOn is True, the session user is not SUPERVISOR (compared upper-case), and
    ''' the matching slot of the parsed settings string holds 0. objPage is touched only when the
    ''' client use right is denied.
    ''' </summary>
    Public Sub gf_GetClientSecurity(ByVal UID As String, ByVal objPage As System.Web.UI.Page)
        Dim sSQLString As String
        Dim i As Short
        'DEFAULT : All Permissions are available
        Dim AllowTab(18) As Byte
        Dim TabIndex As Short
        Try
            HttpContext.Current.Session("AllowToUse_Client") = True
            HttpContext.Current.Session("AllowUpdate_Client") = True
            HttpContext.Current.Session("AllowDelete_Client") = True
            HttpContext.Current.Session("AllowAddNew_Client") = True
            HttpContext.Current.Session("AllowGroupToUse_Client") = True
            HttpContext.Current.Session("AllowGroupUpdate_Client") = True
            HttpContext.Current.Session("AllowGroupDelete_Client") = True
            HttpContext.Current.Session("AllowAccessToAccTab_Client") = True
            HttpContext.Current.Session("AllowAutoAddProject") = True
            HttpContext.Current.Session("AllowClientHistory") = True
            ' This flag defaults to True. It becomes False only in editions other than BAS or
            ' LITE, and only when slot 15 holds 0.
            HttpContext.Current.Session("giClient_SkipEmployeeControl") = True
            HttpContext.Current.Session("showCostOnAccountTabclient") = True

            HttpContext.Current.Session("AllowToUse_ClientCon") = True
            HttpContext.Current.Session("AllowUpdate_ClientCon") = True
            HttpContext.Current.Session("AllowDelete_ClientCon") = True
            HttpContext.Current.Session("AllowAddNew_ClientCon") = True
            HttpContext.Current.Session("AllowAcsessClientNotes") = True

            ' AllowTab(18) gives 19 slots, indices 0 to 18, and each starts at 1 (allowed). A slot
            ' that the settings string does not reach therefore stays allowed.
            For i = 0 To 18
                AllowTab(i) = CByte("1")
            Next

            'Get the Permission Based on Login ID
            If HttpContext.Current.Session("gb_SecurityOn") = True And HttpContext.Current.Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' The loop below reads this string as one-character flags separated by "|", one
                ' flag per slot in order.
                sSQLString = gf_GetSecuritySettings(6, UID, HttpContext.Current.Session("cnGlobal"), True, False)
                ' Empty fields become 1 (allowed). One Replace leaves every second field of a run
                ' of empty fields unfilled, because each match uses up the shared "|". That is why
                ' the call is repeated.
                sSQLString = sSQLString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                'Removing the leading separator from the String.
                If Left(sSQLString, 1) = "|" Then sSQLString = Mid(sSQLString, 2, sSQLString.Length - 2)
                ' Each flag at an even position goes into the next slot. For "0|1|1", i = 0, 2, 4
                ' fills slots 0, 1, 2 with 0, 1, 1. The step of 2 keeps slots aligned only while
                ' every field is a single character.
                For i = 0 To Len(Trim(sSQLString)) - 1 Step 2
                    Try
                        ' Once TabIndex passes 18, this assignment throws and the empty Catch
                        ' ignores it. Flags beyond slot 18 are therefore dropped.
                        AllowTab(TabIndex) = CByte("1")
                    Catch
                    End Try
                    Try
                        ' CByte of a character that is not a digit, such as "|", throws. The slot
                        ' then keeps the 1 written just above.
                        AllowTab(TabIndex) = CByte(sSQLString.Substring(i, 1))
                    Catch
                    End Try
                    ' TabIndex starts at 0, the Short default, and advances once per flag read.
                    TabIndex = TabIndex + 1
                Next


                'If the Tab is not permitted to use the pop up a message box
                If AllowTab(0) = 0 Then
                    HttpContext.Current.Session("AllowToUse_Client") = False
                End If
                ' Response.End stops the request at this point. The rest of the page is not
                ' rendered, and the remaining flags below are not evaluated in this call.
                If HttpContext.Current.Session("AllowToUse_Client") = False Then
                    objPage.MaintainScrollPositionOnPostBack = False
                    HttpContext.Current.Response.Write(gs_SecurityPermissionMessage)
                    HttpContext.Current.Response.End()
                End If
                ' Slots 1 to 6 clear, in order, update, delete, add-new, group use, group update
                ' and group delete.
                If AllowTab(1) = 0 Then
                    HttpContext.Current.Session("AllowUpdate_Client") = False
                End If
                If AllowTab(2) = 0 Then
                    HttpContext.Current.Session("AllowDelete_Client") = False
                End If
                If AllowTab(3) = 0 Then
                    HttpContext.Current.Session("AllowAddNew_Client") = False
                End If

                If AllowTab(4) = 0 Then
                    HttpContext.Current.Session("AllowGroupToUse_Client") = False
                End If

                If AllowTab(5) = 0 Then
                    HttpContext.Current.Session("AllowGroupUpdate_Client") = False
                End If
                If AllowTab(6) = 0 Then
                    HttpContext.Current.Session("AllowGroupDelete_Client") = False
                End If
                ' Slot 12 controls the account tab, slot 13 automatic project adding, and slot 14
                ' client history.
                If AllowTab(12) = 0 Then
                    HttpContext.Current.Session("AllowAccessToAccTab_Client") = False
                End If

                If AllowTab(13) = 0 Then
                    HttpContext.Current.Session("AllowAutoAddProject") = False
                End If

                If AllowTab(14) = 0 Then
                    HttpContext.Current.Session("AllowClientHistory") = False
                End If

                ' Slot 16 controls showing cost on the account tab, and slot 17 controls access to
                ' client notes.
                If AllowTab(16) = 0 Then
                    HttpContext.Current.Session("showCostOnAccountTabclient") = False
                End If

                If AllowTab(17) = 0 Then
                    HttpContext.Current.Session("AllowAcsessClientNotes") = False
                End If

                'BAS and LITE has no Employee Control option
                If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                    ' In BAS and LITE editions the flag stays True, whatever slot 15 holds.
                    HttpContext.Current.Session("giClient_SkipEmployeeControl") = True
                Else
                    ' In other editions the flag follows slot 15: a 0 gives False, and any other
                    ' value gives True.
                    HttpContext.Current.Session("giClient_SkipEmployeeControl") = AllowTab(15) <> 0
                End If

                ' Slots 8 to 11 are the client-contact rights: use, update, delete and add-new.
                ' Unlike the client use right, a denied contact use right does not end the
                ' response.
                If AllowTab(8) = 0 Then
                    HttpContext.Current.Session("AllowToUse_ClientCon") = False
                End If

                If AllowTab(9) = 0 Then
                    HttpContext.Current.Session("AllowUpdate_ClientCon") = False
                End If

                If AllowTab(10) = 0 Then
                    HttpContext.Current.Session("AllowDelete_ClientCon") = False
                End If

                If AllowTab(11) = 0 Then
                    HttpContext.Current.Session("AllowAddNew_ClientCon") = False
                End If
            End If

        Catch ex As Exception
            ' On any exception, the flags set so far remain. Flags not yet reached keep their True
            ' defaults.
            gp_ExceptionHandler(ex, False, "")
        End Try
        Exit Sub
    End Sub

    ' The expense rights of the user (security module 21), as the expense filter and the expense
    ' codes page set them in the session (the batch change reads them).
    Public Sub gp_GetExpenseSecurity(ByVal UID As String, ByVal objPage As System.Web.UI.Page)
        'Code Analysis - 02-Dec-2010

        'Initialize the global expense security variables
        HttpContext.Current.Session("AllowToUse_Exp") = True
        ' This method has no Try block, so a failure in gf_GetSecuritySettings or in the
        ' connection cast reaches the caller.
        HttpContext.Current.Session("AllowUpdate_Exp") = True
        HttpContext.Current.Session("AllowDelete_Exp") = True
        HttpContext.Current.Session("AllowAddNew_Exp") = True
        HttpContext.Current.Session("AllowPrint_Exp") = True
        HttpContext.Current.Session("AllowGroupToUse_Exp") = True
        HttpContext.Current.Session("AllowGroupUpdate_Exp") = True
        HttpContext.Current.Session("AllowGroupDelete_Exp") = True
        HttpContext.Current.Session("AllowGroupAddNew_Exp") = True
        HttpContext.Current.Session("AllowAccessToCostRateMarkup_Exp") = True
        ' Set to False only by flag 11 in editions other than BAS or LITE, which makes the grid
        ' query filter by assigned codes.
        HttpContext.Current.Session("giEC_SkipEmployeeControl") = True

        Dim sAccessRights As String
        Dim iCount As Short
        Dim bSecurityList(12) As Byte
        Dim iPos As Short

        ''Initialize The Security Array Value
        For iPos = 0 To 12
            ' There are 13 slots, 0 to 12, and each starts at 1 (allowed), so flags missing from
            ' the string leave rights granted.
            bSecurityList(iPos) = CType("1", Byte)
        Next iPos

        ' Unlike gf_GetClientSecurity, this check does not exempt SUPERVISOR. Only gb_SecurityOn
        ' decides whether the settings are applied.
        If HttpContext.Current.Session("gb_SecurityOn") = True Then

            ''Get The Security List For The Current User
            sAccessRights = gf_GetSecuritySettings(21, UID, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), True, False)
            ' One Replace pass cannot fill back-to-back empty fields, because each match uses up
            ' the shared "|". For example "|0|||1|" becomes "|0|1||1|" after one pass and
            ' "|0|1|1|1|" after two. An empty field ends up meaning allowed (1).
            sAccessRights = sAccessRights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ''Remove Leading | In bSecurityList
            If Left(sAccessRights, 1) = "|" Then
                ' Drops both the first and the last character, so "|0|1|" becomes "0|1".
                sAccessRights = Mid$(sAccessRights, 2, sAccessRights.Length - 2)
            End If

            ''Load Current States Into Array
            For iPos = 0 To Len(Trim(sAccessRights)) - 1 Step 2
                Try
                    ' When iCount passes 12, this assignment throws and is ignored, so extra flags
                    ' are dropped.
                    bSecurityList(iCount) = CType("1", Byte)
                Catch

                End Try
                Try
                    ' A character that is not a digit fails conversion, and the slot keeps the 1
                    ' set just above. For "0|1|1", iPos = 0, 2, 4 fills slots 0 to 2 with 0, 1, 1.
                    bSecurityList(iCount) = CType(sAccessRights.Substring(iPos, 1), Byte)
                Catch

                End Try
                ' iCount starts at 0, the Short default.
                iCount = iCount + 1
            Next iPos

            ''Set The Access Variables
            If bSecurityList(0) = 0 Then
                HttpContext.Current.Session("AllowToUse_Exp") = False
            End If

            ' Without the use right the page ends here, before any grid data is loaded.
            If HttpContext.Current.Session("AllowToUse_Exp") = False Then
                objPage.MaintainScrollPositionOnPostBack = False
                ' This path writes gs_SecurityPermissionMessageRoot, not the
                ' gs_SecurityPermissionMessage field that the client reader uses.
                HttpContext.Current.Response.Write(gs_SecurityPermissionMessageRoot)
                HttpContext.Current.Response.End()
            End If

            ' Slots 1 to 8 clear, in order, update, delete, add-new, print, group use, group
            ' update, group delete and group add-new. Slot 10 controls access to cost rate and
            ' markup.
            If bSecurityList(1) = 0 Then
                HttpContext.Current.Session("AllowUpdate_Exp") = False
            End If
            If bSecurityList(2) = 0 Then
                HttpContext.Current.Session("AllowDelete_Exp") = False
            End If
            If bSecurityList(3) = 0 Then
                HttpContext.Current.Session("AllowAddNew_Exp") = False
            End If
            If bSecurityList(4) = 0 Then
                HttpContext.Current.Session("AllowPrint_Exp") = False
            End If
            If bSecurityList(5) = 0 Then
                HttpContext.Current.Session("AllowGroupToUse_Exp") = False
            End If
            If bSecurityList(6) = 0 Then
                HttpContext.Current.Session("AllowGroupUpdate_Exp") = False
            End If
            If bSecurityList(7) = 0 Then
                HttpContext.Current.Session("AllowGroupDelete_Exp") = False
            End If
            If bSecurityList(8) = 0 Then
                HttpContext.Current.Session("AllowGroupAddNew_Exp") = False
            End If
            If bSecurityList(10) = 0 Then
                HttpContext.Current.Session("AllowAccessToCostRateMarkup_Exp") = False
            End If

            'Check If All Expneses Available
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                HttpContext.Current.Session("giEC_SkipEmployeeControl") = True
            Else
                ' Only a 0 in slot 11 changes the flag. Any other value leaves the True set at the
                ' start.
                If bSecurityList(11) = 0 Then
                    HttpContext.Current.Session("giEC_SkipEmployeeControl") = False
                End If
            End If
        End If
    End Sub
#End Region

    '+++VID071
#Region "Custom Fields"
    ''' <summary>
    ''' Checks the three custom-field boxes against their declared types: NUMERIC, DATE and
    ''' CURRENCY, compared upper-case. Empty boxes and other types pass unchecked. With
    ''' pCheckOnEdit, an invalid box is cleared silently, checking goes on, and the result is still
    ''' True. Without it, the first invalid box is cleared and focused, an alert script is
    ''' registered, and False is returned. A currency value that parses is rewritten in currency
    ''' format.
    ''' </summary>
    Public Function gf_ValidateCustomFields(ByVal txtOther1 As TextBox, ByVal txtOther2 As TextBox, ByVal txtOther3 As TextBox, ByVal othertype1 As String, ByVal othertype2 As String, ByVal othertype3 As String, ByVal PageName As Page, Optional ByVal pCheckOnEdit As Boolean = False) As Boolean
        ' The two arrays pair each box with its type by index, so one loop checks all three.
        Dim ctlTextBoxes(2) As TextBox
        Dim sDataType(2) As String
        ctlTextBoxes(0) = txtOther1
        ctlTextBoxes(1) = txtOther2
        ctlTextBoxes(2) = txtOther3
        sDataType(0) = othertype1
        sDataType(1) = othertype2
        sDataType(2) = othertype3
        Try
            Dim z As Short
            Dim s_Error_message As String
            For z = 0 To ctlTextBoxes.Length - 1
                If ctlTextBoxes(z).Text <> "" Then
                    ' If a type is Nothing, ToUpper throws. The Catch below then logs the error,
                    ' and the function returns False, the default of its Boolean result.
                    s_Error_message = sDataType(z).ToUpper
                    Select Case s_Error_message
                        Case "NUMERIC"
                            If IsNumeric(ctlTextBoxes(z).Text.Trim) = False Then
                                If pCheckOnEdit Then
                                    ctlTextBoxes(z).Text = ""
                                Else
                                    ' All three alerts use the same type and the same key, "Alert
                                    ' Message", so at most one of them is registered per page
                                    ' request.
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Custom Fields','Please enter a valid Numeric Value.'); </script>")
                                    ctlTextBoxes(z).Text = ""
                                    ctlTextBoxes(z).Focus()
                                    Return False
                                End If
                            End If
                        Case "DATE"
                            If IsDate(ctlTextBoxes(z).Text.Trim) = False Then
                                If pCheckOnEdit Then
                                    ctlTextBoxes(z).Text = ""
                                Else
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Custom Fields','Please enter a valid Date.'); </script>")
                                    ctlTextBoxes(z).Text = ""
                                    ctlTextBoxes(z).Focus()
                                    Return False
                                End If
                            End If
                        Case "CURRENCY"
                            Try
                                ' The text is parsed with NumberStyles.Currency under the current
                                ' culture, so a currency symbol and group separators are accepted.
                                ' Under en-US, "$1,234.50" gives 1234.5, which Format then
                                ' restyles as currency.
                                ctlTextBoxes(z).Text = Convert.ToString(Double.Parse(ctlTextBoxes(z).Text.Trim, System.Globalization.NumberStyles.Currency))
                                ctlTextBoxes(z).Text = Format(ctlTextBoxes(z).Text.Trim, "Currency")
                            Catch ex As Exception
                                If pCheckOnEdit Then
                                    ctlTextBoxes(z).Text = ""
                                Else
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Custom Fields','Please enter a valid Currency Value. '); </script>")
                                    ctlTextBoxes(z).Text = ""
                                    ctlTextBoxes(z).Focus()
                                    Return False
                                End If
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch ex As Exception
            ' After logging, the function reaches its end without a Return and yields False.
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Function

    '------------------------------------------------------------------------
    ' DESCRIPTION:	This function handles inherited client's custom values 
    '               and types
    ' PARAMETERS:	txtOther1 - control reference for custom value of Other1
    '               Other1Type - Other 1 custom type
    '               txtOther2 - control reference for custom value of Other2
    '               Other2Type - Other 2 custom type
    '               txtOther3 - control reference for custom value of Other3
    '               Other3Type - Other 3 custom type
    ' RETURNS:		nothing
    '------------------------------------------------------------------------
    Public Sub gp_HandleInheritedCustomValuesAndTypes(ByVal sSQL As String, ByVal TxtOther1 As TextBox, ByVal Other1Type As String, _
                                                    ByVal TxtOther2 As TextBox, ByVal Other2Type As String, _
                                                    ByVal TxtOther3 As TextBox, ByVal Other3Type As String, _
                                                    ByVal str_cTablename As String)
        Dim rsSourceRecord As IDataReader = Nothing
        Try
            ' Quotes are doubled because the table name is spliced into every CustomLabel lookup
            ' below.
            str_cTablename = Replace(str_cTablename, "'", "''")
            rsSourceRecord = gf_ExecuteReader(sSQL, HttpContext.Current.Session("cnGlobal"))
            ' Each row overwrites all three boxes, so with several rows the last one wins. With no
            ' rows, the boxes are left as they were.
            While rsSourceRecord.Read
                Select Case Other1Type
                    Case "String", "Text", ""
                        ' Appending "" turns a DBNull column into an empty string.
                        TxtOther1.Text = rsSourceRecord("Other1") & ""
                    Case "Numeric"
                        ' For typed fields, the value is copied only when CustomLabel still
                        ' records the same cFieldType for this table and field. Otherwise the box
                        ' is cleared. For example, if Other1Type is "Date" but CustomLabel holds
                        ' "Numeric", TxtOther1 becomes "". A type outside these cases leaves the
                        ' box untouched.
                        TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", rsSourceRecord("Other1") & "", "")
                    Case "Date"
                        TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", rsSourceRecord("Other1") & "", "")
                    Case "Currency"
                        TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", rsSourceRecord("Other1") & "", "")
                End Select
                Select Case Other2Type
                    Case "String", "Text", ""
                        TxtOther2.Text = rsSourceRecord("Other2") & ""
                    Case "Numeric"
                        TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", rsSourceRecord("Other2") & "", "")
                    Case "Date"
                        TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", rsSourceRecord("Other2") & "", "")
                    Case "Currency"
                        TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", rsSourceRecord("Other2") & "", "")
                End Select
                Select Case Other3Type
                    Case "String", "Text", ""
                        TxtOther3.Text = rsSourceRecord("Other3") & ""
                    Case "Numeric"
                        TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", rsSourceRecord("Other3") & "", "")
                    Case "Date"
                        TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", rsSourceRecord("Other3") & "", "")
                    Case "Currency"
                        TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "'" & " and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", rsSourceRecord("Other3") & "", "")
                End Select
            End While
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        Finally
            ' The reader is closed whether or not reading failed. Setting sSQL to Nothing affects
            ' only the ByVal local copy.
            gp_CloseReader(rsSourceRecord)
            sSQL = Nothing
        End Try
    End Sub
#End Region
    '---VID071

    'Get the Project Control Checkbox
    Public Function gf_ProjectControlSetting(ByVal pProjectID As String) As Integer
        Dim sSQLstring As String
        Dim Obj As Object
        ' An empty ID returns 0 without running a query.
        If pProjectID = "" Then Return 0
        sSQLstring = "SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';"
        Obj = gf_ExecuteQueryScalar(sSQLstring, HttpContext.Current.Session("cnGlobal"))
        ' An empty or null value counts as 0. A value that CInt cannot convert also returns 0.
        If (Obj = "") Or (IsDBNull(Obj)) Then
            Obj = 0
        End If
        Try
            Return CInt(Obj)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    '+++VID0111
    ''' <summary> We dont have any permission check for calender in
    ''' sp_ListSecurityMicro then hardcoded in here to avoid database modification.
    ''' </summary>
    Public Sub fp_GetSecurityForAssignModule(ByVal ModID As Integer, ByVal pCaldFor As String, ByRef pAllowAsign As Boolean)
        ' Reads module ModID's settings for the session user, not for a passed ID, into 21 slots.
        ' Then, only when security is on, it clears pAllowAsign if the slot chosen by pCaldFor
        ' holds 0. pAllowAsign starts True, so an unknown pCaldFor, or security being off, leaves
        ' assignment allowed.
        Dim sSQLstring As String
        Dim AllowTab(20) As Byte
        Dim TabIndex As Short
        Dim i As Short
        pAllowAsign = True
        For i = 0 To 20
            AllowTab(i) = CByte("1")
        Next

        ' The settings are fetched even when security is off, but they are used only inside the
        ' gb_SecurityOn check below.
        sSQLstring = gf_GetSecuritySettings(ModID, CStr(HttpContext.Current.Session("gs_UserID")), HttpContext.Current.Session("cnGlobal"), True, False)
        sSQLstring = sSQLstring.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' No leading separator is removed here, so slot n takes the character at position 2n of
        ' the string exactly as returned. Characters that are not digits leave the slot at 1.
        For i = 0 To Len(Trim(sSQLstring)) - 1 Step 2
            Try
                AllowTab(TabIndex) = CByte("1")
            Catch ex As Exception

            End Try
            Try
                AllowTab(TabIndex) = CByte(sSQLstring.Substring(i, 1))
            Catch ex As Exception

            End Try
            TabIndex = TabIndex + 1
        Next
        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            Select Case pCaldFor
                ' The pCaldFor match is case-sensitive: SFS reads slot 3, EFS slot 4, BUDGET slot
                ' 5, and ESTIMATE slot 6.
                Case "SFS"
                    If AllowTab(3) = 0 Then
                        pAllowAsign = False
                    End If
                Case "EFS"
                    If AllowTab(4) = 0 Then
                        pAllowAsign = False
                    End If
                Case "BUDGET"
                    If AllowTab(5) = 0 Then
                        pAllowAsign = False
                    End If
                Case "ESTIMATE"
                    If AllowTab(6) = 0 Then
                        pAllowAsign = False
                    End If
            End Select
        End If
    End Sub
    '---VID0111
End Module
