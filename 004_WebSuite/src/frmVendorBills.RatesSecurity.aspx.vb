' Serves the vendor bill page's item rates, user permissions, bill deletion, bill numbering and
' panel switching. fp_HandleSFS_EFSRates reads the project, vendor and activity boxes and writes
' the rate, markup, amount and classification boxes. Deletion runs in two stages: lnkDelete_Click
' runs the date, payment and billed-item checks, then shows PanelAlert and sets
' ViewState("blnDeleteWholeVB"); cmdAlertOk_Click reads that flag to choose between deleting the
' whole bill and deleting one item. ff_getVBNum takes the last bill number setting, puts it into
' the braced form through ff_AddCurlyBrackets, and steps the braced digits until no existing bill
' has that number. The two security methods turn a pipe-separated permission string into a 24-slot
' token array and store the resulting flags in Session.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web.HttpRequest
Imports System.Net.Mail


Partial Class frmVendorBills
    Inherits BasePage


    ''' <summary>
    ''' Service items (chkdServiceOrExp unchecked) take time rates and have markup locked at 0.
    ''' Expense items take expense rates and an editable markup. With no project ID, neither lookup
    ''' runs, and only the amount and classification are recomputed from what the boxes already
    ''' hold.
    ''' </summary>
    Private Sub fp_HandleSFS_EFSRates()
        Dim ls_ProjID As String
        ' These locals are only read back after the lookup calls, so any value they hold either
        ' comes from those calls or stays at zero or empty; ls_ClassID decides the classification
        ' fallback at the end.
        Dim ld_DefStdRate As Double = 0
        Dim ld_DefStdExpRate As Double = 0
        Dim ld_OldDefStdRate As Double = 0
        Dim ld_OldDefStdExpRate As Double = 0
        Dim ls_OldDfltExpCurrID As String = ""
        Dim ld_OldHistStdRate As Double = 0
        Dim ld_OldStdExpRate As Double = 0
        Dim ls_DfltExpCurrID As String = ""
        Dim ls_ClassID As String = ""
        Dim ld_MarkupStdRate As Double = 0
        Dim li_MarkUpOption As Integer = 0
        Dim lb_SFSRates As Boolean = False
        Dim ls_ActivityID As String
        Dim lb_IsTERecordLocked As Boolean = False

        Dim sMessage As String

        If Not (Trim(txtProj.Text) = "") Then
            ' The project box can hold "ID |. description"; the ID is the text before the first
            ' separator, so "P100 |. Main St" gives "P100". A separator at position 0 fails the >
            ' 0 test, and the whole trimmed text is then used.
            If txtProj.Text.IndexOf(" |. ") > 0 Then
                ls_ProjID = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            Else
                ls_ProjID = txtProj.Text.Trim
            End If
        Else
            ls_ProjID = ""
        End If

        If ls_ProjID.Length > 0 And Not ls_ProjID = "" Then
            If Not chkdServiceOrExp.Checked Then
                txtMarkUp.ReadOnly = True
                Dim sClassificationID As String = ""
                Dim msClassificationID As String = txtVendorID.Text.Trim
                Dim ActID As String = mdlGProc.gf_CleanString(txtActivity.Text.Trim)
                Dim ProjID As String = ls_ProjID
                Dim lbGetBillableRate As Boolean = False
                ' The time lookup is seeded with the zero defaults and empty currency; the -9999
                ' values are the starting values handed to it for its rate and markup arguments.
                Dim mdStdRate As Decimal = ld_DefStdExpRate
                Dim mdHistStdRate As Decimal = ld_DefStdRate
                Dim msCurrID As String = ls_DfltExpCurrID
                Dim msTimeCardID As String = ""
                Dim mdMarkup As Double = 0
                Dim UnitID As String = ""
                Dim RateFlag As Double = -9999
                Dim MarkupHrRate As Double = -9999
                Dim OtherHrRate As Double = -9999
                Dim mdPrebillAmount As Double = -9999
                gp_GetCorrectTimeRates(msClassificationID, ActID, ProjID, lbGetBillableRate, mdStdRate, mdHistStdRate, sClassificationID, ls_ClassID, msCurrID, UnitID, mdMarkup, RateFlag, MarkupHrRate, OtherHrRate)
                ' The historical rate returned by the time lookup is the one shown as the item
                ' rate; markup is forced to 0 for service items.
                ld_OldDefStdRate = Convert.ToDouble(mdHistStdRate)
                ld_OldDefStdExpRate = Convert.ToDouble(mdStdRate)
                txtrate.Text = ld_OldDefStdRate
                txtMarkUp.Text = 0.00
            Else
                txtMarkUp.ReadOnly = False
                ' The expense lookup supplies ld_OldDefStdRate as the shown rate and
                ' ld_MarkupStdRate as the markup percent.
                gp_GetCorrectExpenseRates(ls_ProjID, txtVendorID.Text.Trim, txtActivity.Text.Trim, ld_OldDefStdExpRate, ld_OldDefStdRate, ld_MarkupStdRate, ld_OldHistStdRate, ld_OldStdExpRate, ld_DefStdRate, li_MarkUpOption, ls_ClassID, ls_DfltExpCurrID)
                txtrate.Text = ld_OldDefStdRate
                txtMarkUp.Text = ld_MarkupStdRate
            End If
        End If

        ' Amount = units × rate × (1 + markup/100); for example, 3 units at 50 with markup 10
        ' gives 3 × 50 × 1.1 = 165. Val reads only the leading numeric part, so a non-numeric box
        ' counts as 0 and yields an amount of 0.
        txtAmount.Text = Val(txtUnits.Text) * Val(txtrate.Text) * (1 + Val(txtMarkUp.Text) / 100)

        ' When no lookup produced a class, the classification is computed from the full project
        ' box text and the vendor ID instead.
        If ls_ClassID = "" Then
            txtClassification.Text = gf_GetClassification("", txtProj.Text, txtVendorID.Text)
        Else
            txtClassification.Text = ls_ClassID
        End If

    End Sub

    ''' <summary>
    ''' Toggling the filter checkbox refills the main list first, then the activity/expense items.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_FillList()
        fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Places pnlfrmTE at a fixed position and hides both message panels. It disables the rest of
    ''' the form so only that panel is usable, then runs the lnkTD_Click logic directly with no
    ''' sender or event args.
    ''' </summary>
    Protected Sub BtnOkPnlMsgOnbilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOkPnlMsgOnbilled.Click
        pnlfrmTE.Style.Add("top", "130px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        pnlfrmTE.Visible = True
        Panel1.Enabled = False
        pnlVBItemDetails.Enabled = False
        pnlBottom.Enabled = False

        lnkTD_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Undoes the disabling done when the message panel opened, sets hdnCancel2 to 1 and hdnCancel
    ''' to 0, and returns focus to the vendor box.
    ''' </summary>
    Protected Sub BtnCancelPnlMsgOnbilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancelPnlMsgOnbilled.Click
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        hdnCancel2.Value = 1
        hdnCancel.Value = 0
        txtVendorID.Focus()
    End Sub

    ''' <summary>
    ''' Sets giAllowToApproveTEs and gi_TEAllowApproveOwnTime in Session. Both start True, and
    ''' SUPERVISOR keeps them True without parsing. For others, a flag is cleared only when
    ''' gb_SecurityOn is True and the matching token (6 or 21) parsed to 0.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        'get user permissions!!   Taken from Netbank!!
        Dim li_Security As Short
        Dim lsPermString As String
        Dim lbNotInitialized As Boolean
        Dim lbooResult As Boolean
        Dim ls_permOption As String = "|"
        Dim lbyPermToken() As Byte
        Dim li_SecurityItem As Short
        Dim li_Count As Short
        Dim Counter As Short

        ' ReDim with upper bound 23 gives 24 slots, indices 0 to 23.
        ReDim lbyPermToken(23)

        'initially allow post
        Session("giAllowToApproveTEs") = True
        Session("gi_TEAllowApproveOwnTime") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            'allow everything
        Else
            For li_Security = 0 To lbyPermToken.Length - 1
                ' Every slot defaults to 1 so a permission missing from the string counts as
                ' granted; the string "1" converts to the byte 1.
                lbyPermToken(li_Security) = "1"
            Next li_Security

            ' Get Permissions settings
            lsPermString = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
            ' Each pass turns an empty slot "||" into "|1|". Replace does not rescan text it has
            ' just inserted, so runs of empty slots need repeated passes: "|||" becomes "|1||"
            ' after one pass and "|1|1|" after two.
            lsPermString = lsPermString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Mid from position 2 with length Len-2 drops both the first and the last character,
            ' so "|0|1|" becomes "0|1".
            If Left(lsPermString, 1) = "|" Then
                lsPermString = Mid(lsPermString, 2, lsPermString.Length - 2)
            End If
            li_SecurityItem = 0
            ' Character 2k of the trimmed string becomes token k: "0|1" gives token 0 = 0 and
            ' token 1 = 1. Only the first character of each value is read.
            For li_Security = 0 To Len(Trim(lsPermString)) - 1 Step 2
                Try
                    ' Presetting 1 means a character CByte cannot convert leaves the slot granted.
                    ' The empty Catch blocks also swallow the index error when the string has more
                    ' than 24 values, so the extras are ignored.
                    lbyPermToken(li_SecurityItem) = 1
                Catch
                End Try
                Try
                    lbyPermToken(li_SecurityItem) = CByte(lsPermString.Substring(li_Security, 1))
                Catch
                End Try
                li_SecurityItem = li_SecurityItem + 1
            Next li_Security

            'TE PERM 6
            If Session("gb_SecurityOn") = True Then
                If lbyPermToken(6) = 0 Then
                    Session("giAllowToApproveTEs") = False
                End If
                'TE PERM 21
                If lbyPermToken(21) = 0 Then
                    Session("gi_TEAllowApproveOwnTime") = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same parsing scheme as fp_GetTimeCardUserSecurity but reads settings group 10
    ''' and sets giELAllowPost and gi_ELAllowApproveOwnTime from tokens 6 and 21. Both flags start
    ''' True, and SUPERVISOR skips the parsing.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim li_Security As Short
        Dim lsPermString As String
        Dim lbNotInitialized As Boolean
        Dim lbooResult As Boolean = True
        Dim ls_permOption As String = "|"
        Dim lbyPermToken() As Byte
        Dim li_SecurityItem As Short
        Dim li_Count As Short
        Dim Counter As Short

        ReDim lbyPermToken(23)

        Session("giELAllowPost") = True
        Session("gi_ELAllowApproveOwnTime") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            'allow everything
        Else
            For li_Security = 0 To lbyPermToken.Length - 1
                lbyPermToken(li_Security) = "1"
            Next li_Security

            lsPermString = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)
            ' The repeated passes fill runs of empty slots with 1, as in the time-card version.
            lsPermString = lsPermString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(lsPermString, 1) = "|" Then
                lsPermString = Mid(lsPermString, 2, lsPermString.Length - 2)
            End If
            li_SecurityItem = 0
            ' Values are read at even positions once the leading separator is dropped.
            For li_Security = 0 To Len(Trim(lsPermString)) - 1 Step 2
                Try
                    lbyPermToken(li_SecurityItem) = 1
                Catch
                End Try
                Try
                    lbyPermToken(li_SecurityItem) = CByte(lsPermString.Substring(li_Security, 1))
                Catch
                End Try
                li_SecurityItem = li_SecurityItem + 1
            Next li_Security
            ' The flags are cleared only while security is switched on for the session; otherwise
            ' the True defaults set above remain.
            If Session("gb_SecurityOn") = True Then
                If lbyPermToken(6) = 0 Then
                    Session("giELAllowPost") = False
                End If
                'TE PERM 21
                If lbyPermToken(21) = 0 Then
                    Session("gi_ELAllowApproveOwnTime") = False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Each filter button clears ReturnURL and then opens the filter window for one category,
    ''' naming the text box that receives the pick.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtVendorID")
    End Sub
    Protected Sub FilterProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Page, "txtProj")
    End Sub
    Protected Sub FilterAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterAct.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Page, "txtActivity")
    End Sub
    ''' <summary>
    ''' Expense picks go into txtActivity, the same box the activity filter targets.
    ''' </summary>
    Protected Sub FilterExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterExp.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Expense", Page, "txtActivity")
    End Sub
    ''' <summary>
    ''' Builds a window.open script for the attachment page from the bill GUID and the vendor-bill
    ''' attachment type. The script is registered only when the GUID string is non-empty, so an
    ''' unsaved bill opens nothing.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim vsString As String = ViewState("VendorBillGuidID_AsString").ToString()
        Dim asString As String
        asString = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" + vsString
        asString = asString + "&Type=" + CStr(FileAttachmentEntryType.VendorBill) & "'"
        If Not vsString = "" Then
            ' Window options come from Session("FileLinkingWindowsOpenParams"); the "MyWin" key is
            ' also used by the project journal link.
            ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "MyWin", asString & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        End If
    End Sub
    ''' <summary>
    ''' Needs both a bill number and a vendor. A bill dated on or before the closing date is
    ''' refused. This handler deletes nothing itself; it only runs the checks and opens the
    ''' confirmation panel.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If (txtBillNo.Text = "" Or txtVendorID.Text = "") Then Exit Sub
        Dim ls_Criteria As String
        Dim ls_AnyHoursBilled As String
        Dim ls_AnyTransactionexists As String
        Dim ls_Message As String

        ' VBill_Date is stripped of quotes and commas before CDate; a date equal to the closing
        ' date is blocked too.
        If CDate(VBill_Date().Replace("'", "").Replace(",", "")) <= Session("gs_ClosingDate") Then
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','Vendor Bill with date prior to the closing date cannot be deleted.'); </script>")
            Exit Sub
        End If

        ' The payment check runs only while hdnDeleteVB is absent or "0". A non-zero count hands
        ' the message and field name to the confirm helper and stops. On a later post where the
        ' field holds anything else, this check is skipped.
        If Request.Form("hdnDeleteVB") Is Nothing OrElse Request.Form("hdnDeleteVB") = "0" Then
            ls_Criteria = "SELECT COUNT(*) FROM APTransactionDetails WHERE  TransactionType<>6  AND  "
            ls_Criteria = ls_Criteria & "TransactionType<>" & CStr(TransactionType.PurchaseTax) & "  AND   "
            ls_Criteria = ls_Criteria & "TransactionType<>" & CStr(TransactionType.JRNL_PARENT_ENTRY) & "  AND VendorBillID = "

            ' The GUID literal depends on the provider: SQL gets '{guid}' in quotes, and every
            ' other provider gets the {guid {…}} form.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ls_Criteria = ls_Criteria + "'{" & ViewState("VendorBillGuidID") & "}' "
                Case Else
                    ls_Criteria = ls_Criteria + "{guid {" & ViewState("VendorBillGuidID") & "}} "
            End Select
            ls_Criteria = ls_Criteria & ";"
            ls_AnyTransactionexists = gf_ExecuteQueryScalar(ls_Criteria, CType(Session("cnGlobal"), OleDbConnection))
            If Not ls_AnyTransactionexists = "0" Then
                ls_Message = "This bill has associated payments. Deleting this bill will offset your account balances. Are you sure you want to continue?"
                BQJavaScriptGlobalLib.Confirm(HttpUtility.JavaScriptStringEncode(ls_Message), "hdnDeleteVB")
                Exit Sub
            End If
        End If

        ' A bill counts as billed when any TimeExpense row linked to it has status P or L or a
        ' non-null TransactionID.
        ls_Criteria = "SELECT COUNT(*) FROM TimeExpense WHERE VendorBillID = "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                ls_Criteria = ls_Criteria + "'{" & ViewState("VendorBillGuidID") & "}' "
            Case Else
                ls_Criteria = ls_Criteria + "{guid {" & ViewState("VendorBillGuidID") & "}} "
        End Select

        ls_Criteria = ls_Criteria & " AND ((TEBillStatus = 'P' Or TEBillStatus = 'L') OR (TransactionID IS NOT NULL)); "

        ls_AnyHoursBilled = gf_ExecuteQueryScalar(ls_Criteria, CType(Session("cnGlobal"), OleDbConnection))
        ' An empty result is treated like zero. SUPERVISOR bypasses the block and goes on to the
        ' confirmation.
        If Not ls_AnyHoursBilled.Trim = "" AndAlso Not ls_AnyHoursBilled = "0" Then
            If Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                'do nothing
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('Vendor Bill','You cannot delete this Vendor Bill because some of the items on this bill have already been billed.'); </script>")
                Exit Sub
            End If
        End If

        ' Sets blnDeleteWholeVB so that cmdAlertOk deletes the whole bill rather than one item,
        ' and disables the form while the panel is shown.
        lblAlertTextDesc.Text = "Are you sure you want to delete "
        lblAlertTextDesc.Text += "the existing " & Session("VNDRCustonLabel") & " Bill?"
        PanelAlert.Visible = True
        chk_DeleteTEndEXP_OnVendorBillDelelete.Visible = True

        Panel1.Enabled = False
        pnlBottom.Enabled = False
        gridVendorBillsItems.Enabled = False
        ViewState("blnDeleteWholeVB") = True

    End Sub
#Region "FF VBNum # Generation code "
    ''' <summary>
    ''' Braces in the stored setting VB_LASTVBNUM (default "{1000}") mark the numeric part, which is
    ''' stepped by +1, or −1 with ReducebyOne, and zero-padded to its old width. "INV-{0099}A"
    ''' returns "INV-0100A", and "INV-{0100}A" goes to the ByRef argument and
    ''' ViewState("VBInvNumFull"). The setting itself is not written here.
    ''' </summary>
    Public Function ff_getVBNum(Optional ByRef ls_VBInvNumFull As String = "", Optional ByVal ReducebyOne As Boolean = False) As String
        Dim li_NextBraceMarkLoc As Integer
        Dim li_FollowingBraceMarkLoc As Integer
        Dim li_LenNumChars As Integer
        Dim ls_TodayInvNumFull As String
        Dim ls_TodayOrderNumFill As String
        Dim ls_OrderNumRoot As String
        Dim ls_OrderNumNumeric As String
        Dim ls_OrderNumNumericPrevious As String
        Dim ls_OrderNumSuffix As String
        Dim ls_NewOrderNum As String
        Dim li_NextBillNum As Integer
        Dim ls_LastVBNum As String
        Dim ls_InvNumFull As String
        Dim ls_InvNum As String
        Dim ls_Criteria As String
        ls_LastVBNum = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "{1000}", False, "")
        ' A missing closing brace, or one at position 0, sends the text through
        ' ff_AddCurlyBrackets without update.
        If ls_LastVBNum.IndexOf("}") <= 0 Then ' So Crystal doesn't output the curly brackets?
            ls_LastVBNum = ff_AddCurlyBrackets(ls_LastVBNum, False)
        End If
        ' Continue Do re-enters with ls_LastVBNum already advanced, so each duplicate bumps the
        ' candidate once more until a free number is found.
        Do
            '++ Reset the various marker locations
            li_NextBraceMarkLoc = -1
            li_FollowingBraceMarkLoc = -1
            li_LenNumChars = 0
            '++ Find the next curly brace starting position
            li_NextBraceMarkLoc = ls_LastVBNum.IndexOf("{")
            If li_NextBraceMarkLoc >= 0 Then
                '++ Found starting bracket
                li_FollowingBraceMarkLoc = ls_LastVBNum.IndexOf("}", li_NextBraceMarkLoc)
                ' If no valid brace pair is found, the loop exits at once, the returned number is
                ' left as Nothing, and the full form is the setting text unchanged.
                If li_FollowingBraceMarkLoc > 0 And li_FollowingBraceMarkLoc > li_NextBraceMarkLoc Then
                    ls_OrderNumRoot = ls_LastVBNum.Substring(0, li_NextBraceMarkLoc)
                    ls_OrderNumNumericPrevious = ls_LastVBNum.Substring(li_NextBraceMarkLoc + 1, li_FollowingBraceMarkLoc - li_NextBraceMarkLoc - 1)
                    ls_OrderNumSuffix = ls_LastVBNum.Substring(li_FollowingBraceMarkLoc + 1)
                    li_LenNumChars = ls_OrderNumNumericPrevious.Length
                    If ReducebyOne Then
                        ' CInt throws on non-numeric text between the braces.
                        li_NextBillNum = (CInt(ls_OrderNumNumericPrevious) - 1)
                    Else
                        li_NextBillNum = (CInt(ls_OrderNumNumericPrevious) + 1)
                    End If

                    ls_OrderNumNumeric = CStr(li_NextBillNum)

                    ' Padding keeps the width: "0099" + 1 = 100 → " 100" → "0100". A number that
                    ' outgrows the width, such as 999 + 1, simply gets longer.
                    If ls_OrderNumNumeric.Length < li_LenNumChars Then
                        ls_OrderNumNumeric = Space(li_LenNumChars - ls_OrderNumNumeric.Length) + ls_OrderNumNumeric
                        ls_OrderNumNumeric = ls_OrderNumNumeric.Replace(" ", "0")
                    End If

                    ls_LastVBNum = ls_OrderNumRoot & "{" & ls_OrderNumNumeric & "}" & ls_OrderNumSuffix
                    ls_InvNum = ls_OrderNumRoot & ls_OrderNumNumeric & ls_OrderNumSuffix

                    'Check for duplicates
                    Dim DBLastNumReturned As String = String.Empty
                    ' Single quotes are doubled for the literal; a count other than empty or "0"
                    ' means the number is taken.
                    DBLastNumReturned = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM VendorBill WHERE BillNumber='" & ls_InvNum.ToString.Replace("'", "''") & "';", Session("CnGlobal"))
                    If Not DBLastNumReturned = "" AndAlso Not DBLastNumReturned = "0" Then
                        Continue Do
                    End If
                End If
            End If
            Exit Do
        Loop

        ls_VBInvNumFull = ls_LastVBNum
        ViewState("VBInvNumFull") = ls_LastVBNum
        Return ls_InvNum
    End Function
    ''' <summary>
    ''' Puts braces around the numeric part of a bill number; blank input gives "{1000}".
    ''' li_FirstNumLoc is the 1-based position of the first digit. li_DigitLoc is the position of
    ''' the first character from "!"–"/", "A"–"Z" or "a"–"~"; characters ":"–"@", "["–"`" and spaces
    ''' are not searched.
    ''' </summary>
    Friend Function ff_AddCurlyBrackets(ByVal pLastInvNum As String, Optional ByVal lbUpdate As Boolean = True)
        Dim ldr_Row As DataRow
        Try
            'Add curly brackets to the Last Sales Invoice number or insert curly brackets in the appropriate
            'spot on a new Last Invoice Number.
            Dim li_Loop As Short
            Dim li_FirstNumLoc As Short
            Dim li_DigitLoc As Short
            Dim li_temp As Short
            Dim ls_NonNumPart As String
            Dim ls_Numeric As String
            Dim ls_Nondigit As String
            Dim ls_SQL As String
            If Trim(pLastInvNum) = "" Then
                ff_AddCurlyBrackets = "{1000}"
                Exit Function
            End If

            '++ Trim leading and trailing spaces
            ls_Nondigit = Trim(pLastInvNum)

            '++ Get location of beginning of first digit
            li_FirstNumLoc = 9999

            For li_Loop = 0 To 9

                '++ Find the first number in string
                li_temp = InStr(1, ls_Nondigit, CStr(li_Loop))
                If li_temp < li_FirstNumLoc And li_temp <> 0 Then li_FirstNumLoc = li_temp
            Next
            li_DigitLoc = 9999
            For li_Loop = Asc("!") To Asc("/")
                li_temp = InStr(1, ls_Nondigit, Chr(li_Loop))
                If li_temp < li_DigitLoc And li_temp <> 0 Then li_DigitLoc = li_temp

            Next

            For li_Loop = Asc("A") To Asc("Z")
                li_temp = InStr(1, ls_Nondigit, Chr(li_Loop))
                If li_temp < li_DigitLoc And li_temp <> 0 Then li_DigitLoc = li_temp

            Next

            For li_Loop = Asc("a") To Asc("~")
                li_temp = InStr(1, ls_Nondigit, Chr(li_Loop))
                If li_temp < li_DigitLoc And li_temp <> 0 Then li_DigitLoc = li_temp

            Next

            ' All-digit input gets braces around its Val, so leading zeros are lost: "0042"
            ' becomes "{42}".
            If li_DigitLoc = 9999 Then
                pLastInvNum = "{" & Val(pLastInvNum) & "}"

            Else
                Select Case li_FirstNumLoc

                    ' Leading digits: the digits before the first searched character are braced
                    ' and the rest kept, so "123AB" (li_DigitLoc 4) gives "{123}AB".
                    Case 1

                        '++ Check for user input on numeric +0000
                        ls_NonNumPart = Right(ls_Nondigit, Len(Trim(pLastInvNum)) - li_DigitLoc + 1)

                        ls_Numeric = Left(ls_Nondigit, li_DigitLoc - 1)

                        ls_Numeric = Val(ls_Numeric)

                        pLastInvNum = "{" & ls_Numeric & "}" & ls_NonNumPart

                    Case Else

                        ' With no digit at all, a "0" is appended and treated as the numeric part,
                        ' so "INV" becomes "INV{0}".
                        If li_FirstNumLoc = 9999 Then

                            '++ Check for user input on numeric 0000
                            ls_Nondigit = ls_Nondigit + "0"

                            pLastInvNum = ls_Nondigit

                            li_FirstNumLoc = Len(ls_Nondigit)

                        End If

                        ' Prefix case: "INV-042" has its first digit at 5, giving prefix "INV-"
                        ' and numeric Val("042") = 42, so the result is "INV-{42}".
                        ls_NonNumPart = Left(ls_Nondigit, li_FirstNumLoc - 1)


                        ls_Numeric = Right(ls_Nondigit, Len(Trim(pLastInvNum)) - li_FirstNumLoc + 1)
                        ls_Numeric = Val(ls_Numeric)
                        pLastInvNum = ls_NonNumPart & "{" & ls_Numeric & "}"

                End Select
            End If

            pLastInvNum = Trim(pLastInvNum)

            ff_AddCurlyBrackets = pLastInvNum

            ls_SQL = String.Empty

        Catch ex As Exception
            ' Exceptions go to gp_ExceptionHandler, and the function then returns Nothing.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ldr_Row = Nothing
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Matching is trimmed and case-insensitive, and any mode other than the two listed changes
    ''' nothing. "Hide Edit Panel" shows the grid with save locked and delete allowed per
    ''' giVB_AllowDelete. "Hide Grid" shows the item editor with delete off.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        'hide unneeded controls if we're editing a vendor bill item
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                pnlVBItemDetails.Style.Add("display", "none")
                gridVendorBillsItems.Style.Add("display", "block")

                lnkSave.Enabled = False
                txtBillNo.Enabled = False

                lnkClose.Text = "Close"
                lnkClose.ToolTip = "Close"
                LblDetails.Visible = False
                hrDetails.Style.Add("visibility", "hidden")
                lnkDelete.Enabled = Session("giVB_AllowDelete")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Vendor_Bills_Overview.htm',false)")

            Case "Hide Grid".Trim.ToUpper
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/vendor_bills_-_general_tab.htm',false)")
                pnlVBItemDetails.Style.Add("display", "block")
                gridVendorBillsItems.Style.Add("display", "none")

                lnkClose.Text = "Return"
                lnkClose.ToolTip = "Back"
                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")
                ' For an approved bill (ApprovalStatusVB "2") without edit rights, lnkSave is left
                ' as it already was rather than enabled.
                If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
                    'Disable saving if secured
                Else
                    lnkSave.Enabled = True
                End If

                lnkDelete.Enabled = False
                txtBillNo.Enabled = True
        End Select
    End Sub
    ''' <summary>
    ''' Re-enables the form. When blnDeleteWholeVB is set, it deletes the whole bill, clears the
    ''' flag so the next OK is not taken as another whole-bill delete, refills the previous-bills
    ''' grid and stops. Otherwise the confirmation is treated as an item delete through
    ''' btnDel_Click, and the grid selection is cleared.
    ''' </summary>
    Protected Sub cmdAlertOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAlertOk.Click
        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        gridVendorBillsItems.Enabled = True
        lnkUpdateVB.Visible = True
        lnkUpdateVB.Enabled = True
        If IsNothing(ViewState("blnDeleteWholeVB")) = False Then
            If ViewState("blnDeleteWholeVB") = True Then
                fp_DeleteWholeBill()
                ViewState("blnDeleteWholeVB") = False
                fp_fillGridPreviousVendorBill(0, "", 10)
                Exit Sub
            End If
        End If
        btnDel_Click(Nothing, Nothing)
        gridVendorBillsItems.SelectedIndex = -1
    End Sub


    ''' <summary>
    ''' Clearing the flag keeps a later item-delete confirmation from being taken as a whole-bill
    ''' delete.
    ''' </summary>
    Protected Sub cmdAlertCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAlertCancel.Click
        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        Panel1.Enabled = True
        pnlVBItemDetails.Enabled = True
        gridVendorBillsItems.Enabled = True
        ViewState("blnDeleteWholeVB") = False
    End Sub
    Protected Sub chkChangeBillNo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkChangeBillNo.CheckedChanged
    End Sub

    ''' <summary>
    ''' Opens the project journal for the selected row's cell 3 project ID, linked to the bill GUID.
    ''' With no selected row, the error is swallowed and no window opens.
    ''' </summary>
    Protected Sub lnklistProjJournal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnklistProjJournal.Click
        Try
            Dim sStringEx As String
            Dim sID As String
            sID = ViewState("VendorBillGuidID_AsString")
            sStringEx = "<script language=Javascript> var Nwnd=window.open('../Project/ProjectJournal.aspx?jProjectID=" + gridVendorBillsItems.SelectedItem.Cells(3).Text
            sStringEx = sStringEx + "&jLinkID=" + sID + "&JType=9'"
            If Not sID = "" Then
                ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "MyWin", sStringEx & ",'ProjectJournal','status=0,top=200,left=50,toolbar=0,width=980,height=650,scrollbars=0,resizable=0');Nwnd.focus()</script>")
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Resets the item entry fields: both checkboxes off, units back to 1, memo empty.
    ''' </summary>
    Private Sub fp_ClearPreviousItemDetails()
        chkBillable.Checked = False
        chkXtra.Checked = False
        txtUnits.Text = "1"
        txtNewMemo.Text = ""
    End Sub
End Class
