' Works out what the signed-in user may do on the workflow page and stores the answers as flags
' that the rest of the page reads. fp_GetSecurity first grants every flag, then narrows them only
' when security is on and the user is not SUPERVISOR. It uses a pipe-separated settings string for
' read and delete rights and single-setting lookups for each module's access, read-all,
' manager-data and approve rights. User-wide flags go in Session and display flags go in
' ViewState. If anything throws after narrowing began, fp_RevokeWorkflowSecurity sets every flag
' to its most restrictive value.
Imports System.Data.OleDb
Imports System.Web.UI

Partial Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    Private Sub fp_GetSecurity(ByVal UID As String)
        Dim liIndex As Short
        Dim lsSecurityLevels As String = ""
        Dim intVal As Short
        ' Three slots, for read, delete and delete-for-all, taken from the settings string.
        ' Assigning "1" converts to the Byte 1, and later comparisons with False treat 0 as False
        ' and any non-zero value as True.
        Dim abooleanarray(2) As Byte
        Dim lbSecurityChecked As Boolean = False

        ' Defaults every slot to allowed, so a short or empty settings string leaves the unlisted
        ' rights granted.
        For intVal = 0 To abooleanarray.Length - 1
            abooleanarray(intVal) = "1"
        Next

        ' Everything starts granted; only the security branch below turns flags off, so with
        ' security off or for SUPERVISOR all of these stay True.
        Session("AllowRead_Workflow") = True
        Session("AllowDelete") = True
        Session("AllowDeleteforAll") = True
        Session("fbAllowTE") = True
        Session("fbAllowEL") = True
        Session("fbAllowIR") = True
        Session("fbAllowPO") = True
        Session("fbAllowVB") = True
        Session("fbAllowPTO") = True
        Session("TEAllowReadAllEmpData") = True
        Session("TEAllowReadEmpMgrData") = True
        Session("ELAllowReadAllEmpData") = True
        Session("ELAllowReadEmpMgrData") = True
        Session("PTOAllowReadAllEmpData") = True
        Session("PTOAllowReadEmpMgrData") = True
        Session("INVAllowReadAllEmpData") = True
        Session("TEAllowApprove") = True
        Session("TEAllowApproveMy") = True
        Session("ELAllowApprove") = True
        Session("ELAllowApproveMy") = True
        Session("fbAllIsValid") = True
        Session("fbVBAllowApprove") = True
        Session("fbPOAllowApprove") = True
        Session("fbINVAllowApprove") = True
        Session("fbPTOAllowApprove") = True
        Session("fbBudgetAllowApprove") = True
        Session("fbEstimateAllowApprove") = True

        ' These display flags live in ViewState, so they apply to this page's postbacks rather
        ' than to the whole session.
        ViewState("TEHideCostRate") = False
        ViewState("TEShowBillRateCostRate") = True
        ViewState("TEShowAmount") = True
        ViewState("ELShowChargeAmount") = True
        ViewState("ELShowCostAmount") = True

        Try
            'Find Company level settings for Access and Delete Functionality
            '************************************************

            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                ' Marks that narrowing has begun, so the Catch below knows to revoke instead of
                ' leaving the all-granted defaults in place.
                lbSecurityChecked = True

                lsSecurityLevels = gf_GetSecuritySettings(56, UID, Session("cnGlobal"), True, False)
                ' Replace does not rescan its own output, so "|||" becomes "|1||" after one pass
                ' and "|1|1|" after two; each pass fills one more empty slot with 1, and three
                ' passes cover up to three adjacent empties.
                lsSecurityLevels = lsSecurityLevels.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(lsSecurityLevels, 1) = "|" Then
                    ' Drops the leading and trailing pipe, e.g. "|1|0|1|" becomes "1|0|1", so the
                    ' values sit at even offsets.
                    lsSecurityLevels = Mid(lsSecurityLevels, 2, lsSecurityLevels.Length - 2)
                End If

                ' Steps over the pipes: for "1|0|1" intVal takes 0, 2 and 4 and reads '1', '0',
                ' '1' into slots 0, 1 and 2.
                For intVal = 0 To Len(Trim(lsSecurityLevels)) - 1 Step 2
                    Try
                        ' Resets the slot to allowed first, so if the conversion on the next step
                        ' throws for a non-digit character, the slot stays 1.
                        abooleanarray(liIndex) = "1"
                    Catch
                        'if no value there will be an exception
                    End Try

                    Try
                        ' Past the third value the array index overflows; the empty Catch swallows
                        ' that, so extra values are ignored.
                        abooleanarray(liIndex) = lsSecurityLevels.Substring(intVal, 1)
                    Catch
                        'if no value there will be an exception
                    End Try

                    liIndex += 1

                Next

                ' Slot 0 is the read right for this module; a 0 there denies the whole page.
                If abooleanarray(0) = False Then
                    Session("AllowRead_Workflow") = False
                    'Only disable security if user selected does not have access to Workflow module
                End If

                If Session("AllowRead_Workflow") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    ' Writes the permission message and ends the response, so nothing after this
                    ' runs for a denied user. In ASP.NET, Response.End raises
                    ' ThreadAbortException, which the Catch below also receives, so this path
                    ' revokes every flag as well.
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If abooleanarray(1) = False Then
                    Session("AllowDelete") = False
                End If

                If abooleanarray(2) = False Then
                    Session("AllowDeleteforAll") = False
                End If

                ' Module access needs both the session-wide main switch and setting 0 of that
                ' module. Either one being False removes access; the same pattern repeats for EL,
                ' IR, PO, VB and PTO.
                If Session("MainSecurity_TC") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 0) = False Then
                    Session("fbAllowTE") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 4) = False Then
                    Session("TEAllowReadAllEmpData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 18) = False Then
                    Session("TEAllowReadEmpMgrData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 6) = False Then
                    Session("TEAllowApprove") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 21) = False Then
                    Session("TEAllowApproveMy") = False
                End If

                ' This one works the other way: a True setting hides the cost rate, while the
                ' surrounding checks remove a right when their setting is False.
                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 26) = True Then
                    ViewState("TEHideCostRate") = True
                End If
                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 15) = False Then
                    ViewState("TEShowBillRateCostRate") = False
                End If
                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.TimeEntry, 24) = False Then
                    ViewState("TEShowAmount") = False
                End If

                If Session("MainSecurity_EL") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 0) = False Then
                    Session("fbAllowEL") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 4) = False Then
                    Session("ELAllowReadAllEmpData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 19) = False Then
                    Session("ELAllowReadEmpMgrData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 6) = False Then
                    Session("ELAllowApprove") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 21) = False Then
                    Session("ELAllowApproveMy") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 24) = False Then 'hide ChargeAmount
                    ViewState("ELShowChargeAmount") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.ExpenseLog, 25) = False Then 'hide CostAmount
                    ViewState("ELShowCostAmount") = False
                End If

                If Session("MainSecurity_IR") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.InvoiceReview, 0) = False Then
                    Session("fbAllowIR") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.InvoiceReview, 5) = False Then
                    Session("INVAllowReadAllEmpData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.InvoiceReview, 14) = False Then
                    Session("fbINVAllowApprove") = False
                End If

                If Session("MainSecurity_PurchaseOrder") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.PurchaseOrder, 0) = False Then
                    Session("fbAllowPO") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.PurchaseOrder, 7) = False Then
                    Session("fbPOAllowApprove") = False
                End If

                If Session("MainSecurity_VendorBill") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.VendorBill, 0) = False Then
                    Session("fbAllowVB") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.VendorBill, 9) = False Then
                    Session("fbVBAllowApprove") = False
                End If

                If Session("MainSecurity_PTO") = False Or gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.PersonalTimeOff, 0) = False Then
                    Session("fbAllowPTO") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.PersonalTimeOff, 4) = False Then
                    Session("PTOAllowReadAllEmpData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.PersonalTimeOff, 5) = False Then
                    Session("PTOAllowReadEmpMgrData") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.PersonalTimeOff, 3) = False Then
                    Session("fbPTOAllowApprove") = False
                End If

                ' True only while all six module access flags survived; losing any one of them
                ' clears it.
                If (Not (Session("fbAllowTE") = True And Session("fbAllowEL") = True And Session("fbAllowIR") = True And Session("fbAllowPO") = True And Session("fbAllowVB") = True And Session("fbAllowPTO") = True)) Then
                    Session("fbAllIsValid") = False
                End If

                ' Budget and Estimate have no access flag of their own here and only affect their
                ' approve rights, so they play no part in fbAllIsValid above.
                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Budget, 9) = False Then
                    Session("fbBudgetAllowApprove") = False
                End If

                If gf_GetSingleSecuritySetting(mdlGProc.SecurityModuleID.Estimate, 9) = False Then
                    Session("fbEstimateAllowApprove") = False
                End If

                ' The type-ahead and list-popup behaviour for the action-by box is attached only
                ' inside the security branch, so it is not wired when security is off or for
                ' SUPERVISOR.
                txtActionBy.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'WorkflowActionByData',true)")
                txtActionBy.Attributes.Add("autocomplete", "off")
                txtActionBy.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActionBy')")
                imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtActionBy&flts=True&SkipEmployeeControl=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            End If
        Catch ex As Exception
            ' Only revoke when narrowing had started; an exception before that, for example from
            ' the condition itself, leaves the all-granted defaults.
            If lbSecurityChecked Then
                fp_RevokeWorkflowSecurity()
            End If
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Denies everything at once as the failure fallback: every Session permission becomes False
    ''' and every ViewState display flag takes its restrictive value. It must cover the same keys
    ''' that fp_GetSecurity sets, or a key missing here would keep its earlier value after a
    ''' failure.
    ''' </summary>
    Private Sub fp_RevokeWorkflowSecurity()
        Dim lsKeys() As String = {"AllowRead_Workflow", "AllowDelete", "AllowDeleteforAll", "fbAllowTE", "fbAllowEL", "fbAllowIR", "fbAllowPO", "fbAllowVB", "fbAllowPTO", _
            "TEAllowReadAllEmpData", "TEAllowReadEmpMgrData", "ELAllowReadAllEmpData", "ELAllowReadEmpMgrData", "PTOAllowReadAllEmpData", "PTOAllowReadEmpMgrData", _
            "INVAllowReadAllEmpData", "TEAllowApprove", "TEAllowApproveMy", "ELAllowApprove", "ELAllowApproveMy", "fbAllIsValid", "fbVBAllowApprove", _
            "fbPOAllowApprove", "fbINVAllowApprove", "fbPTOAllowApprove", "fbBudgetAllowApprove", "fbEstimateAllowApprove"}
        For Each lsKey As String In lsKeys
            Session(lsKey) = False
        Next

        ' Restrictive here means True for the hide flag and False for the show flags, the reverse
        ' of the defaults set in fp_GetSecurity.
        ViewState("TEHideCostRate") = True
        ViewState("TEShowBillRateCostRate") = False
        ViewState("TEShowAmount") = False
        ViewState("ELShowChargeAmount") = False
        ViewState("ELShowCostAmount") = False
    End Sub

End Class
