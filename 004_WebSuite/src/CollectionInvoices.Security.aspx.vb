' Turns stored permission strings into per-user flags for the collection invoices page and applies
' them to its controls. fp_GetIRSecurity first grants every flag, then, when security is on,
' clears flags whose digit in the permission strings is 0, and stops the response if read access
' is denied. The flags go into Session and ViewState, and fp_ImplementSecurity reads them back to
' enable or disable links. fp_SetDateTextBoxVisibility shows or hides the date boxes based on the
' selected period.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports MeldaZa
Imports MeldaZa.clsGrid_WS
Imports MeldaZa.mdlGrid_WS
Imports MeldaZa.mdlGeneral
Imports MeldaZa.mdlGProc
Imports System.Data.OleDb
Partial Public Class CollectionInvoices
    Inherits BasePage


#Region "Fixed Position Form"

    ''' <summary>
    ''' Builds the permission flags for user UID. Every flag starts True, so if gb_SecurityOn is not
    ''' True, the user keeps full access and Hdn_AllowReadPayment is left untouched.
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)

        Dim lsPermissionList As String
        Dim lvAsciiArray(20) As Byte
        Dim liCol1 As Short
        Dim liCol2 As Short
        Dim liPos As Short

        ' These defaults are only lowered below, never raised, except the employee control flag,
        ' which is assigned outright.
        Session("Collection_AllowRead_IR") = True
        Session("Collection_AllowUpdate_IR") = True
        Session("Collection_AllowtoReverseInvs_IR") = True
        Session("Collection_AllowtoPrintPrevInvs_IR") = True
        Session("Collection_AllowEditMemo_IR") = True
        Session("Collection_AllowRUDAllEmpData_IR") = True '!! no remove
        Session("Collection_AllowEmailInvoices_IR") = True
        Session("Collection_AllowPrintStatements_IR") = True
        Session("Collection_AllowChangeInvNum_IR") = True
        Session("giCollection_SkipEmployeeControl") = True
        Session("Collection_AllowEditingOfPostedInvoice") = True
        Session("Collection_AllowToBill_BR") = True '!! no remove
        Session("Collection_AllowToPostInvoices_IR") = True
        Session("Collection_AllowApprove_IR") = True
        Session("Collection_AllowEditingofApprovedInvoice_IR") = True
        Session("Collection_AllowCreateLateFeeInvoices_IR") = True
        ViewState("AllowToReverseDraftedInv_IR") = True
        ViewState("AllowToReversePostedInv_IR") = True
        ViewState("AllowEditNetBillAmountOnLateFee_IR") = True

        ' Slots 0 to 19 default to 1, so a missing or unreadable digit counts as allowed.
        For liPos = 0 To 19
            lvAsciiArray(liPos) = CByte("1")
        Next liPos
        If Session("gb_SecurityOn") = True Then
            '----------
            lsPermissionList = gf_GetSecuritySettings(13, UID, Session("cnGlobal"), True, False)
            ' An empty field between pipes becomes 1. One Replace pass cannot fill adjacent
            ' empties, because matches do not overlap: "|||" becomes "|1||". Three passes fill
            ' longer runs.
            lsPermissionList = lsPermissionList.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Strips the leading and trailing pipe. For example, "|1|0||1|" becomes "|1|0|1|1|"
            ' after the replace and then "1|0|1|1".
            If (Left(lsPermissionList, 1) = "|") Then
                lsPermissionList = Mid(lsPermissionList, 2, lsPermissionList.Length - 2)
            End If

            liCol1 = 0
            ' Reads every second character, the digit of each single-character field. With
            ' "1|0|1|1", positions 0, 2, 4 and 6 give slots 1, 0, 1 and 1. Past slot 20 both
            ' assignments throw and are swallowed.
            For liCol2 = 0 To (Len(Trim(lsPermissionList)) - 1) Step 2
                Try
                    lvAsciiArray(liCol1) = CByte("1")
                Catch
                End Try
                ' A non-numeric character makes CByte throw, so the slot keeps the 1 set just
                ' above.
                Try
                    lvAsciiArray(liCol1) = CByte(lsPermissionList.Substring(liCol2, 1))
                Catch
                End Try
                liCol1 = liCol1 + 1
            Next liCol2

            'Collection_AllowRead_IR/
            If lvAsciiArray(0) = 0 Then
                Session("Collection_AllowRead_IR") = False
            End If

            ' Denied read access ends the response with the permission message, so nothing after
            ' this runs.
            If Session("Collection_AllowRead_IR") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' Even with slot 0 allowed, the page stops if the Collections module setting at index
            ' 0 is off.
            If gf_GetSingleSecuritySetting(SecurityModuleID.Collections, 0) = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            'Collection_AllowUpdate_IR
            If lvAsciiArray(1) = 0 Then
                Session("Collection_AllowUpdate_IR") = False
            End If

            'Collection_AllowtoReverseInvs_IR
            If lvAsciiArray(2) = 0 Then
                Session("Collection_AllowtoReverseInvs_IR") = False
            End If

            'Collection_AllowtoPrintPrevInvs_IR
            If lvAsciiArray(3) = 0 Then
                Session("Collection_AllowtoPrintPrevInvs_IR") = False
            End If

            'Collection_AllowEditMemo_IR
            If lvAsciiArray(4) = 0 Then
                Session("Collection_AllowEditMemo_IR") = False
            End If

            'Collection_AllowRUDAllEmpData_IR
            If lvAsciiArray(5) = 0 Then
                Session("Collection_AllowRUDAllEmpData_IR") = False
            End If

            'Collection_AllowEmailInvoices_IR
            If lvAsciiArray(6) = 0 Then
                Session("Collection_AllowEmailInvoices_IR") = False
            End If

            'Collection_AllowPrintStatements_IR
            If lvAsciiArray(7) = 0 Then
                Session("Collection_AllowPrintStatements_IR") = False
            End If

            'Collection_AllowChangeInvNum_IR
            If lvAsciiArray(8) = 0 Then
                Session("Collection_AllowChangeInvNum_IR") = False
            End If

            'giCollection_SkipEmployeeControl
            If TimeLockRegLic.gs_ProdFlavor = "BAS" OrElse TimeLockRegLic.gs_ProdFlavor = "LITE" Then
                Session("giCollection_SkipEmployeeControl") = True
            Else
                Session("giCollection_SkipEmployeeControl") = CBool(lvAsciiArray(11))
            End If

            'Collection_AllowEditingOfPostedInvoice
            If lvAsciiArray(12) = 0 Then
                Session("Collection_AllowEditingOfPostedInvoice") = False
            End If

            'Collection_ALLOWTOPOSTINVOICES_IR
            If lvAsciiArray(13) = 0 Then
                Session("Collection_AllowToPostInvoices_IR") = False
            End If

            'Collection_AllowApprove_IR
            If lvAsciiArray(14) = 0 Then
                Session("Collection_AllowApprove_IR") = False
            End If

            'Collection_AllowEditingofApprovedInvoice_IR
            If lvAsciiArray(15) = 0 Then
                Session("Collection_AllowEditingofApprovedInvoice_IR") = False
            End If

            'Collection_AllowCreateLateFeeInvoices_IR
            If lvAsciiArray(16) = 0 Then
                Session("Collection_AllowCreateLateFeeInvoices_IR") = False
            End If

            'Collection_AllowToReverseDraftedInvoices_IR
            If lvAsciiArray(17) = 0 Then
                ViewState("AllowToReverseDraftedInv_IR") = False
            End If

            'Collection_AllowToReversePostedInvoices_IR
            If lvAsciiArray(18) = 0 Then
                ViewState("AllowToReversePostedInv_IR") = False
            End If

            'Collection_AllowEditNetBillAmountOnLateFee_IR
            If lvAsciiArray(19) = 0 Then
                ViewState("AllowEditNetBillAmountOnLateFee_IR") = False
            End If

            '------------------------------

            lsPermissionList = gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True, False)
            lsPermissionList = lsPermissionList.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If (Left(lsPermissionList, 1) = "|") Then
                lsPermissionList = Mid(lsPermissionList, 2, lsPermissionList.Length - 2)
            End If

            ' The array is reset first, so digits from the group 13 string do not carry over into
            ' slots this shorter string leaves unset.
            For liPos = 0 To 19
                lvAsciiArray(liPos) = CByte("1")
            Next liPos
            liCol1 = 0
            For liCol2 = 0 To (Len(Trim(lsPermissionList)) - 1) Step 2
                Try
                    lvAsciiArray(liCol1) = CByte("1")
                Catch
                End Try
                Try
                    lvAsciiArray(liCol1) = CByte(lsPermissionList.Substring(liCol2, 1))
                Catch
                End Try
                liCol1 = liCol1 + 1
            Next liCol2

            'Collection_AllowToBill_BR
            If lvAsciiArray(2) = 0 Then
                Session("Collection_AllowToBill_BR") = False
            End If

            ' The session value is stored as text, so a Boolean True reads back as "True" in the
            ' check below.
            Hdn_AllowReadPayment.Value = Session("MainSecurity_PAYMENT")

            ' Payment access needs both the session flag and the Payment module setting at index
            ' 0.
            If Hdn_AllowReadPayment.Value = "True" Then
                Hdn_AllowReadPayment.Value = gf_GetSingleSecuritySetting(SecurityModuleID.Payment, 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets which date inputs are visible for the selected period. This runs on postbacks as well,
    ''' so the layout follows the current dropdown value.
    ''' </summary>
    Private Sub fp_SetDateTextBoxVisibility()

        ' Only on first load, when FRMBILLREV_BILLINGTHROUGH is on, the period defaults to "As
        ' Of". The start date comes from the session, and an empty end date becomes today.
        If Not IsPostBack Then
            If CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "False", False, "")) Then
                ddPTOPeriod.Text = "As Of"
                txtDateFrom1.Text = Session("gd_FromDate")
                If txtDateTo1.Text = "" Then
                    txtDateTo1.Text = Now.ToShortDateString
                End If
            End If
        End If

        ' The match ignores case. "As Of" shows only the end date, moved into the first date
        ' position at 680px.
        If ddPTOPeriod.Text.ToUpper = "AS OF" Then
            txtDateFrom1.Style.Add("display", "none")
            txtDateFrom1.Style.Add("visibility", "hidden")
            txtDateTo1.Style.Add("display", "block")
            txtDateTo1.Style.Add("visibility", "visible")
            txtDateTo1.Style.Add("left", "680px")

            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")
        ElseIf ddPTOPeriod.Text.ToUpper = "CUSTOM" Then
            txtDateFrom1.Style.Add("display", "block")
            txtDateFrom1.Style.Add("visibility", "visible")
            txtDateFrom1.Style.Add("left", "680px")
            txtDateTo1.Style.Add("display", "block")
            txtDateTo1.Style.Add("visibility", "visible")
            txtDateTo1.Style.Add("left", "800px")

            lblDateFrom.Style.Add("display", "block")
            lblDateTo.Style.Add("display", "block")
        Else
            ' Any other period hides both boxes but still sets their positions, so switching to
            ' "Custom" later finds them in place.
            txtDateFrom1.Style.Add("display", "none")
            txtDateFrom1.Style.Add("visibility", "hidden")
            txtDateTo1.Style.Add("display", "none")
            txtDateTo1.Style.Add("visibility", "hidden")

            txtDateFrom1.Style.Add("left", "680px")
            txtDateTo1.Style.Add("left", "800px")

            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")

        End If
    End Sub
    ''' <summary>
    ''' Reads the Session flags written by fp_GetIRSecurity, so the links reflect a user's
    ''' permissions only after that method has run.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        'enable/disable Reverse
        If Session("Collection_AllowUpdate_IR") = False Then
            lnkReverse.Enabled = False
            lnkCalLateFee.Enabled = False
        Else
            lnkReverse.Enabled = Session("Collection_AllowtoReverseInvs_IR")

        End If

        'enable/disable Print
        If Session("Collection_AllowtoPrintPrevInvs_IR") = True Then
            lnkPrint.Enabled = True
            lnkPrint.ToolTip = "Print the report"
        Else
            lnkPrint.Enabled = False
            lnkPrint.ToolTip = "You do not have proper permissions to view reports."
        End If

        'enable/disable Calculate LateFee
        lnkCalLateFee.Enabled = CBool(Session("Collection_AllowUpdate_IR")) AndAlso CBool(Session("Collection_AllowCreateLateFeeInvoices_IR"))

        'Approve
        lnkApprove.Enabled = CBool(Session("Collection_AllowApprove_IR"))

    End Sub

#End Region


End Class
