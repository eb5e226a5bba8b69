' Code-behind for a reviewer page that wires the From and To list buttons to the client-side
' GetFullList call and loads the current user's time-entry permissions. fp_setListAttributes
' builds the list query from the ViewBy choice, the filter checkbox and ViewState flags.
' fp_GetTimeCardUserSecurity first grants every permission in Session and ViewState. It then reads
' two pipe-delimited digit strings from gf_GetSecuritySettings and revokes each permission whose
' digit is 0, so other code must call it before reading those keys.
Partial Public Class Reviewer
    Inherits BasePage

    '*****************************************************************************************
    'Procedure : fp_setListAttributes
    'DateTime  : 12/07/2003 22:59
    'Purpose   : To set the List button attributes for the ViewBy Selected Item
    '*****************************************************************************************
    Private Sub fp_setListAttributes()
        ' The Boolean is concatenated into the query below, so the flts parameter carries the text
        ' True or False.
        blnFilter = CType(chkFilters.Checked, Boolean)
        ' Case labels are built from the custom labels in Session, so a match only happens when
        ' the list item text was built from the same Session values. If nothing matches, neither
        ' button's onclick is changed.
        Select Case cmbViewBy.SelectedItem.Text
            Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s", "Approved By"
                ' Both texts share this Case and produce the same query. The Approved By branch
                ' differs only by adding ShowSupervisor=True.
                If cmbViewBy.Text <> "Approved By" Then
                    ' Every call passes the query string, divFullList as the container and the
                    ' textbox to fill. From and To differ only in txtFrom or txtTo.
                    imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','divFullList','txtFrom');return false;")
                    imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','divFullList','txtTo');return false;")
                Else
                    imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&ShowSupervisor=True','divFullList','txtFrom');return false;")
                    imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&ShowSupervisor=True','divFullList','txtTo');return false;")
                End If

            ' Only the txtBx and ReqObj values change between these cases.
            Case Session("gs_Employee_CusLabels_0") & "s Only"
                imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=0&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','divFullList','txtFrom');return false;")
                imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=0&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','divFullList','txtTo');return false;")

            Case Session("VNDRCustonLabel") & "s Only"
                imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=2&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','divFullList','txtFrom');return false;")
                imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=2&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','divFullList','txtTo');return false;")
            ' The project and client cases also pass the giViewTEndExpForProjsImanage flag as
            ' pAllowViewTEExpOfProjsIManage.
            Case Session("gs_Project_CusLabels_0") & "s"
                imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=1&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtFrom');return false;")
                imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=1&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtTo');return false;")
            Case Session("Client_CustomLabel") & "s"
                imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=5&ReqObj=0&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtFrom');return false;")
                imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=5&ReqObj=0&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtTo');return false;")
            Case Session("Client_CustomLabel") & " Groups"
                imgListFrom.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=10&ReqObj=0&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtFrom');return false;")
                imgListTo.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=10&ReqObj=0&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','divFullList','txtTo');return false;")

        End Select

    End Sub

    ''' <summary>
    ''' Call before any code reads the permission keys set here. Each key starts as granted and is
    ''' only revoked, except gi_TEHideCostRates, which starts False and is only turned on.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim sSQL, sSS, xSS As String
        ' aSS(41) declares 42 bytes (0 to 41) and bSS(4) declares 5. Positions past these bounds
        ' are dropped by the parse loops.
        Dim aSS(41), bSS(4) As Byte
        Dim x, y As Short

        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        ViewState("gi_TEHideCostRates") = False
        ViewState("gi_TEShowAmount") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("TEAllowRead") = True
        ViewState("gi_TEShowWUD") = True
        ViewState("gi_TEShowClassification") = True
        ' Six string flags, one per index. Settings 28 to 30 and 39 to 41 below turn them to
        ' "False".
        ViewState("gi_TEAllowAccessToOtherFields") = {"True", "True", "True", "True", "True", "True"}

        '***************************
        'Check if supervisor group
        If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            ' The ToUpper comparison makes this case-insensitive. A supervisor keeps every default
            ' granted above, and gi_AllowProjectControl is not touched.
            Exit Sub
        End If

        'init array to 1's (all security on)
        For x = 0 To aSS.Length - 1
            ' The string "1" converts to the byte 1, so any setting missing from the string counts
            ' as allowed.
            aSS(x) = "1"
        Next

        'Get User's Security string
        sSS = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)

        'replace any 0 length items with a 1
        sSS = sSS.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        'remove leading pipe
        If Left(sSS, 1) = "|" Then sSS = Mid(sSS, 2, sSS.Length - 2)

        ' Step 2 reads only every other character, so each setting must be one digit between
        ' single pipes. Example: "|1|0|1|" becomes "1|0|1", and x = 0, 2, 4 gives aSS(0)=1,
        ' aSS(1)=0, aSS(2)=1.
        For x = 0 To Len(Trim(sSS)) - 1 Step 2
            Try
                ' The empty Catch ignores the out-of-range error once y passes 41, so extra
                ' settings are dropped.
                aSS(y) = "1"
            Catch
            End Try
            Try
                ' A non-digit character fails conversion, and the "1" written just above is kept.
                aSS(y) = CType(sSS.Substring(x, 1), Byte)
            Catch
            End Try
            y = y + 1
        Next

        'If Security is On turn off each setting the user is denied
        If Session("gb_SecurityOn") = True Then

            ' Each nonzero or missing digit leaves its default in place. Indexes 5, 8, 11, 20, 22,
            ' 25 and 31 to 38 are parsed but never read here.
            If aSS(0) = 0 Then Session("giAllowToUseTC") = False
            If aSS(1) = 0 Then Session("giTEAllowUpdate") = False
            If aSS(2) = 0 Then Session("giTEAllowDelete") = False
            If aSS(3) = 0 Then Session("giTEAllowAddNew") = False
            If aSS(4) = 0 Then Session("giTERUDNUrTEs") = False
            If aSS(6) = 0 Then Session("giAllowToApproveTEs") = False
            If aSS(7) = 0 Then Session("giAllowBN_NB") = False
            If aSS(9) = 0 Then Session("giTEAccesTopEval") = False
            If aSS(10) = 0 Then Session("giTEAllowPrint") = False
            If aSS(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
            If aSS(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
            If aSS(14) = 0 Then Session("giTEAllowMemo") = False
            If aSS(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
            If aSS(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If aSS(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            If aSS(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If aSS(19) = 0 Then Session("gi_TEAllow_OT") = False
            If aSS(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
            If aSS(23) = 0 Then ViewState("gi_TEShowWUD") = False
            If aSS(24) = 0 Then ViewState("gi_TEShowAmount") = False
            ' This flag is inverted: a 1 at index 26 hides cost rates, and a 0 leaves them shown.
            If aSS(26) = 1 Then ViewState("gi_TEHideCostRates") = True
            If aSS(27) = 0 Then ViewState("gi_TEShowClassification") = False
            If aSS(28) = 0 Then ViewState("gi_TEAllowAccessToOtherFields")(0) = "False"
            If aSS(29) = 0 Then ViewState("gi_TEAllowAccessToOtherFields")(1) = "False"
            If aSS(30) = 0 Then ViewState("gi_TEAllowAccessToOtherFields")(2) = "False"
            If aSS(39) = 0 Then ViewState("gi_TEAllowAccessToOtherFields")(3) = "False"
            If aSS(40) = 0 Then ViewState("gi_TEAllowAccessToOtherFields")(4) = "False"
            If aSS(41) = 0 Then ViewState("gi_TEAllowAccessToOtherFields")(5) = "False"

            ' Reading is revoked when time-card use is denied here or MainSecurity_TC is False,
            ' but only when gb_SecurityOn is True.
            If Session("giAllowToUseTC") = False Or Session("MainSecurity_TC") = False Then Session("TEAllowRead") = False

        End If

        'init array to 1's (all security on)
        For x = 0 To bSS.Length - 1
            ' As above, a missing second-string setting defaults to allowed.
            bSS(x) = "1"
        Next

        'Get User's Security string
        sSS = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)

        'replace any 0 length items with a 1
        sSS = sSS.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        'remove leading pipe
        If Left(sSS, 1) = "|" Then sSS = Mid(sSS, 2, sSS.Length - 2)

        ' y still holds the count from the first loop. Without this reset, every write would fall
        ' outside bSS and be silently dropped.
        y = 0
        For x = 0 To Len(Trim(sSS)) - 1 Step 2
            Try
                bSS(y) = "1"
            Catch
            End Try
            Try
                bSS(y) = CType(sSS.Substring(x, 1), Byte)
            Catch
            End Try
            y = y + 1
        Next

        ' Either of the first two digits being 0 revokes project control. This code never sets the
        ' key True, so otherwise it keeps whatever value it already had. Unlike the first block,
        ' this check does not depend on gb_SecurityOn.
        If bSS(0) = 0 Then Session("gi_AllowProjectControl") = False
        If bSS(1) = 0 Then Session("gi_AllowProjectControl") = False
    End Sub

End Class
