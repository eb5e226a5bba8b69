Imports System.Math
Imports System.Web.Security
Imports BQTimeLock2015Netx64

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebinds cmbEmp from ff_Build_ddTables using the same session filters each time. The only
    ''' thing that changes is the last argument, which follows the checkbox. After binding, a
    ''' SUPERVISOR entry is appended and the list is enabled to match rbSubmitTo.
    ''' </summary>
    Protected Sub chk_ShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_ShowVendors.CheckedChanged
        If chk_ShowVendors.Checked = True Then
            cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
        Else
            cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), False)
        End If
        ' The "ID" column supplies both the stored value and the visible text of each item.
        cmbEmp.DataValueField = "ID"
        cmbEmp.DataTextField = "ID"
        cmbEmp.DataBind()
        ' SUPERVISOR is added after DataBind so it always ends up as the last item. fp_SubmitPO
        ' and fp_SubmitVB recognise this exact text, ignoring case, as a submit target.
        cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")
        ' Choosing a person only makes sense for "submit to", so the list is disabled for every
        ' other action.
        If rbSubmitTo.Checked Then
            cmbEmp.Enabled = True
        Else
            cmbEmp.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Attaches the client-side click script to lnkOK according to the checked action button, just
    ''' before the page renders. The script either asks for confirmation, runs custom validation, or
    ''' shows an alert and cancels the postback.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Dim StrText As String = String.Empty
        ' When cmbEmp has no selection, none of these branches runs, so this method adds no
        ' onclick script.
        If Not cmbEmp.SelectedIndex = -1 Then
            If rbReject.Checked Then
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to reject the entries?');")
            ElseIf rbUnSubmit.Checked Then
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to Unsubmit the entries?');")
            ElseIf rbApprove.Checked Then
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to approve the entries?');")
            ElseIf rbClientmanager.Checked Then
                StrText = fp_getMsgForSubmitingToManager("Client", Session("Client_CustomLabel"))
                ' The confirmation text comes from fp_getMsgForSubmitingToManager, built from the
                ' "Client" kind and its session custom label, and is placed inside the
                ' single-quoted confirm argument.
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('" & StrText & "');")
            ElseIf rbEmpManager.Checked Then
                StrText = fp_getMsgForSubmitingToManager("Employee", Session("gs_Employee_CusLabels_0"))
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('" & StrText & "');")
            ElseIf rbProjManager.Checked Then
                ' With custom validation switched on in the session, the click calls
                ' CustomSubmitalValidate with the dropdown id instead of showing a confirm dialog.
                If Session("UseCustomSubmitalValidation") = True Then
                    lnkOK.Attributes.Add("onclick", "javascript:return CustomSubmitalValidate('cmbCustomValidationDropDown');")
                Else
                    StrText = fp_getMsgForSubmitingToManager("Project", Session("gs_Project_CusLabels_0"))
                    lnkOK.Attributes.Add("onclick", "javascript:return confirm('" & StrText & "');")
                End If

            ElseIf rbSubmitTo.Checked Then
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit the entries?');")
                If Session("FROM_Workflow") = True Then
                    ' Adding the same "onclick" key again replaces the value set just above, so
                    ' workflow pages ask about forwarding instead of submitting.
                    lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to forward the entry?');")
                End If
            Else
                ' No action is checked, so the script shows a modal alert titled with the page
                ' title and returns false, which stops the postback.
                lnkOK.Attributes.Add("onclick", "javascript:BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please specify whom to submit the entries to');return false;")


            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves one purchase order through its approval states. It reads the order's current status,
    ''' approver and ids from the request, picks the new ApprovalStatus and ApprovedBy from the
    ''' checked action button, and writes them with a single UPDATE. It then notifies either the
    ''' vendor's user list for approve/reject or the workflow list for submit. In this code status 1
    ''' pairs with "Submit", 2 with "Approved", 3 with "Forwarded", 4 with "Rejected", and 0 is the
    ''' reset value.
    ''' </summary>
    Private Sub fp_SubmitPO(ByVal conn As OleDbConnection)
        Try
            Dim lsql As String

            Dim lblnEncrypt As Boolean = True

            If Not lblnEncrypt Then Exit Sub

            Dim strUserName As String
            Dim lintAprStatus As Integer
            Dim strWFData() As String = Nothing
            Dim boolNotapp As Boolean
            Dim boolrej As Boolean
            Dim AppRejStr As String = ""
            Dim vaArr() As Object
            Dim FromApproval As String
            ' These request values are read into variables whose names do not match them.
            ' FromApproval holds pVendorIDPO and receives approve/reject notices. strFromManager
            ' and strNextManType hold the client and project ids passed to gp_GetSubmitToID_PO.
            Dim AprStatus As String = Request.Params("pPO_ApprovalStatus")
            Dim FromApprovedBy As String = Request.Params("pPO_ApprovedBy")
            Dim FromShipTo As String = Request.Params("pShipToAdres_ProjCliOrCliCon")
            FromApproval = Request.Params("pVendorIDPO")
            Dim strFromManager As String = Request.Params("pClientID")
            Dim strNextManType = Request.Params("pProjectID")
            Dim strNextMan As String = ""
            Dim flagsubmitted As Boolean = False
            Dim strEmp As String = Nothing
            ' Takes the id from the selected text before the "|. " separator. For example, "JSMITH
            ' |. John Smith" gives "JSMITH". Because the test is > 0, a separator at position 0 is
            ' ignored. Any other text leaves strEmp as Nothing. cmbEmp must have a selected item
            ' here.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                strEmp = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                strEmp = cmbEmp.SelectedItem.Text
            End If
            Dim vaEmpEmail() As String
            Dim boolOKToContinue As Boolean = True
            Dim strMessage As String = "Selected entries are successfully Submitted for Approval"
            'WF START
            vaArr = New Object() {Request.Params("pPOID"), Request.Params("pPO_ApprovalStatus"), Request.Params("pVendorIDPO"), Request.Params("pProjectID"), Request.Params("pClientID")}
            ' Passes the order id, status, vendor, project and client to the workflow step.
            ' strWFData is handed over here and later serves as the recipient list for submit
            ' notifications.
            mdlGProc.gp_ProcessWorkFlow(Me.Page, vaArr, "PurchaseOrder", Nothing, strWFData)


            If AprStatus = "" Then
                lintAprStatus = 0
            End If
            ' An order that is already approved (status 2) is never changed. flagsubmitted makes
            ' the method return before the UPDATE.
            If AprStatus = "2" Then
                flagsubmitted = True
            Else
                ' Un-submit works only from empty or status 1. It resets to 0 with the current
                ' user as ApprovedBy. Any other status leaves the row untouched.
                If rbUnSubmit.Checked = True Then
                    If AprStatus = "" Or AprStatus = "1" Then  'If not approved then reject it
                        lintAprStatus = 0
                        strUserName = Session("gs_UserID")
                        strNextMan = ""
                        boolNotapp = True
                    Else
                        flagsubmitted = True
                    End If
                ElseIf rbApprove.Checked = True Then
                    ' Approve sets status 2 from whatever state the order is in, apart from 2,
                    ' which was already excluded. The "Approved" notice is only prepared if the
                    ' vendor's recipient list could be built.
                    If boolOKToContinue = True Then
                        lintAprStatus = 2
                        strUserName = Session("gs_UserID")
                        strNextMan = ""

                        If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(vaEmpEmail, FromApproval.Trim) = True Then
                            AppRejStr = "Approved"
                        Else
                            AppRejStr = ""
                        End If
                    End If
                ElseIf rbReject.Checked = True Then  'Reject
                    ' Reject is allowed only from submitted (1) or forwarded (3) and moves the
                    ' order to 4. An empty or any other status skips the UPDATE.
                    If Not AprStatus = "" Then
                        If AprStatus = "1" Or AprStatus = "3" Then
                            lintAprStatus = 4
                            strUserName = Session("gs_UserID")
                            strNextMan = ""
                            boolrej = True


                            If mdlGProc.gf_BuildListOfUsersForEmailAndNotification(vaEmpEmail, FromApproval.Trim) = True Then
                                AppRejStr = "Rejected"
                            Else
                                AppRejStr = ""
                            End If

                        Else
                            flagsubmitted = True
                        End If
                    Else
                        flagsubmitted = True
                    End If
                Else
                    ' This branch covers the client, employee and project manager buttons. The
                    ' target user comes from gp_GetSubmitToID_PO rather than from cmbEmp.
                    If Not rbSubmitTo.Checked Then
                        'NOW SUBMIT type operation
                        'sub whom to submit
                        Dim strSubmitTO As String = ""
                        strSubmitTO = mdlGProc.gp_GetSubmitToID_PO(Me.Page, strNextManType, strFromManager)
                        ' Empty, 0 and 4 all become a fresh submission (status 1) assigned to the
                        ' looked-up manager.
                        If AprStatus = "" Then
                            lintAprStatus = 1
                            strUserName = strSubmitTO
                            strNextMan = strSubmitTO

                        ElseIf AprStatus = "0" Then
                            'NOT YET SUBMITED
                            lintAprStatus = 1
                            strUserName = strSubmitTO
                            strNextMan = strSubmitTO
                        ElseIf AprStatus = "1" Then
                            ' The comparison ignores case. A different manager means status 1 when
                            ' the employee-manager button is checked and 3 (forwarded) otherwise.
                            ' The same manager keeps the current status and approver and clears
                            ' the next person.
                            If strSubmitTO.ToUpper <> FromApprovedBy.ToUpper Then
                                If rbEmpManager.Checked Then
                                    lintAprStatus = 1
                                Else
                                    lintAprStatus = 3
                                End If
                                strUserName = strSubmitTO
                                strNextMan = strSubmitTO
                            Else
                                ' The status string converts implicitly, so "1" becomes 1.
                                lintAprStatus = AprStatus
                                strUserName = FromApprovedBy
                                strNextMan = ""
                            End If
                        ElseIf AprStatus = "4" Then
                            lintAprStatus = 1
                            strUserName = strSubmitTO
                            strNextMan = strSubmitTO
                        End If


                        ' The notice wording depends on the final status: "Submit" for 1 and
                        ' "Forwarded" for 3. If the recipient list cannot be built, no notice is
                        ' sent.
                        If gf_BuildListOfUsersForEmailAndNotification(strWFData, strSubmitTO) = True Then
                            If lintAprStatus = 1 Then
                                AppRejStr = "Submit"
                            ElseIf lintAprStatus = 3 Then
                                AppRejStr = "Forwarded"
                            End If
                        Else
                            AppRejStr = ""
                        End If
                    ElseIf AprStatus = "" Then

                        ' "Submit to" uses the id picked in cmbEmp, or SUPERVISOR, as both the
                        ' approver and the next person.
                        lintAprStatus = 1
                        strUserName = strEmp
                        strNextMan = strEmp
                    ElseIf AprStatus = "0" Then

                        lintAprStatus = 1
                        strUserName = strEmp
                        strNextMan = strEmp

                    ElseIf AprStatus = "1" Then

                        ' This comparison is case-sensitive, unlike the manager branch. With
                        ' strEmp "jsmith" and approver "JSMITH", the order becomes forwarded (3).
                        If strEmp <> FromApprovedBy Then
                            lintAprStatus = 3
                        Else
                            lintAprStatus = AprStatus
                        End If
                        strUserName = strEmp
                        strNextMan = strEmp

                    ElseIf AprStatus = "4" Then

                        lintAprStatus = 1
                        strUserName = strEmp
                        strNextMan = strEmp
                    ElseIf AprStatus = "3" Then
                        ' A forwarded order keeps status 3 and its current ApprovedBy. If the
                        ' picked person is already that approver, nothing is written.
                        lintAprStatus = AprStatus
                        strUserName = FromApprovedBy
                        strNextMan = strEmp
                        If strEmp = FromApprovedBy Then
                            flagsubmitted = True
                        End If
                    End If
                    'SUBMIT - CHECK IF ALERTS ARE TO BE GENERATED
                    If rbSubmitTo.Checked Then
                        ' Builds the submit recipients for the picked person. AppRejStr is what
                        ' later allows the workflow notification to go out.
                        If gf_BuildListOfUsersForEmailAndNotification(strWFData, strEmp) = True Then
                            AppRejStr = "Submit"
                        Else
                            AppRejStr = ""
                        End If
                    End If
                End If
            End If
            Dim Alerttext As String
            If boolrej = True Or boolNotapp = True Then
                If boolrej = True Then
                    Alerttext = "Do you want to give reasons for rejection?"
                Else
                    Alerttext = "Do you want to give reasons for Un-Submit?"
                End If
            End If
            If AprStatus = "2" Then
                lintAprStatus = 2
                strUserName = FromApprovedBy
            End If
            boolNotapp = False
            lsql = ""
            ' Every case that must leave the row unchanged sets flagsubmitted, and the method
            ' returns here before any SQL runs.
            If flagsubmitted = True Then
                Exit Sub
            End If
            ' SubmittedBy is always the current user. Single quotes in the user names are doubled
            ' so they stay inside the SQL literals.
            lsql = "Update PurchaseOrder set ApprovalStatus=" & lintAprStatus & ", SubmittedBy='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "',  ApprovedBy='" & Replace(strUserName, "'", "''") & "' WHERE POID= "
            ' Strips everything except hex digits and hyphens, so a value such as "{AB12-...}"
            ' loses its braces, which are then added back in the provider's own format.
            Dim strPOID As String = System.Text.RegularExpressions.Regex.Replace(Request.Params("pPOID") & "", "[^0-9A-Fa-f-]", "")
            ' The Jet provider needs a {guid {...}} literal. Other providers compare against a
            ' quoted string in braces.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsql = lsql & " {guid {" & strPOID & "}}"
            Else
                lsql = lsql & " '{" & strPOID & "}'"
            End If

            If gf_ExecuteQuery(conn, lsql) > 0 Then
            End If
            ' vaEmpEmail is only filled by the approve and reject branches. Sending that notice
            ' returns at once, so the workflow notice below is never sent as well. Using And here
            ' is harmless because the array check itself uses AndAlso.
            If Not AppRejStr = "" And (Not IsNothing(vaEmpEmail) AndAlso vaEmpEmail.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, vaEmpEmail, Session("gs_UserID"), "Submit Purchase Order", conn, AppRejStr, Nothing)
                Exit Sub
            End If
            ' Submit paths notify the workflow recipients. The action text passed is always
            ' "Submit", even when AppRejStr is "Forwarded".
            If Not AppRejStr = "" And (Not IsNothing(strWFData) AndAlso strWFData.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, strWFData, Session("gs_UserID"), "Submit PO", conn, "Submit", Nothing)
            End If
        Catch ex As Exception
            ' Rethrows with the original stack trace and leaves the handling to the caller.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same state rules as fp_SubmitPO to a vendor bill, with a few differences. The
    ''' ids come from the pVB_ parameters, and the bill id comes from the query string only. The
    ''' manager comes from gp_GetSubmitToID_VB using the project and vendor. A changed manager on
    ''' status 1 always gives 3. The "submit to" comparison trims and ignores case.
    ''' </summary>
    Private Sub fp_SubmitVB(ByVal conn As OleDbConnection)
        Try
            Dim lsql As String

            Dim lblnEncrypt As Boolean = True

            If Not lblnEncrypt Then Exit Sub
            Dim strUserName As String
            Dim lintAprStatus As Integer
            Dim strWFData() As String
            Dim boolNotapp As Boolean
            Dim boolrej As Boolean
            Dim AppRejStr As String
            Dim vaArr() As Object
            Dim strFromClientID As String
            Dim strFromVendorID As String
            Dim strFromProjectID As String
            Dim strNextMan As String
            Dim flagsubmitted As Boolean
            Dim AprStatus As String
            Dim strEmp As String = Nothing
            Dim vaEmpEmail() As String
            Dim FromApprovedBy As String
            ' Uses the same "|. " parsing as the purchase-order path. strEmp stays Nothing for
            ' text in any other form.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                strEmp = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                strEmp = cmbEmp.SelectedItem.Text
            End If

            AprStatus = Request.Params("pVB_ApprovalStatus")
            FromApprovedBy = Request.Params("pVB_ApprovedBy")
            strFromVendorID = Request.Params("pVB_VendorID")
            strFromClientID = Request.Params("pVB_SubmittedBy")
            strFromProjectID = Request.Params("pVB_ProjectID")
            AppRejStr = ""
            strNextMan = ""
            flagsubmitted = False
            Dim boolOKToContinue As Boolean = True
            Dim strMessage As String = "Selected entries are successfully Submitted for Approval"

            ' The bill id is read from the query string here, and again when the UPDATE is built,
            ' while the other values may come from any request source.
            vaArr = New Object() {Request.QueryString("pVB_GuidID"), Request.Params("pVB_ApprovalStatus"), Request.Params("pVB_VendorID"), Request.Params("pVB_ProjectID")}
            mdlGProc.gp_ProcessWorkFlow(Me.Page, vaArr, "VendorBills", Nothing, strWFData)
            If AprStatus = "" Then
                lintAprStatus = 0
            End If
            If AprStatus = "2" Then
                flagsubmitted = True
            Else
                If rbUnSubmit.Checked = True Then

                    If AprStatus = "" Or AprStatus = "1" Then  'If not approved then reject it
                        lintAprStatus = 0
                        strUserName = Session("gs_UserID")
                        strNextMan = ""
                        boolNotapp = True
                    Else
                        flagsubmitted = True
                    End If
                ElseIf rbApprove.Checked = True Then
                    If boolOKToContinue = True Then
                        lintAprStatus = 2
                        strUserName = Session("gs_UserID")
                        strNextMan = ""

                        ' For approve and reject, the vendor's users are the recipients of the
                        ' notice.
                        If gf_BuildListOfUsersForEmailAndNotification(vaEmpEmail, strFromVendorID.Trim) = True Then
                            AppRejStr = "Approved"
                        Else
                            AppRejStr = ""
                        End If
                    End If

                ElseIf rbReject.Checked = True Then  'Reject

                    If Not AprStatus = "" Then
                        If AprStatus = "1" Or AprStatus = "3" Then
                            lintAprStatus = 4
                            strUserName = Session("gs_UserID")
                            strNextMan = ""
                            boolrej = True

                            If gf_BuildListOfUsersForEmailAndNotification(vaEmpEmail, strFromVendorID.Trim) = True Then
                                AppRejStr = "Rejected"
                            Else
                                AppRejStr = ""
                            End If
                        Else
                            flagsubmitted = True
                        End If
                    Else
                        flagsubmitted = True
                    End If
                Else
                    If Not rbSubmitTo.Checked Then
                        'NOW SUBMIT type operation
                        'sub whom to submit
                        Dim strSubmitTO As String = ""
                        ' The project is passed before the vendor, which is the reverse of the
                        ' order used for purchase orders.
                        strSubmitTO = mdlGProc.gp_GetSubmitToID_VB(Me.Page, strFromProjectID, strFromVendorID)

                        If AprStatus = "" Then
                            lintAprStatus = 1
                            strUserName = strSubmitTO
                            strNextMan = strSubmitTO
                        ElseIf AprStatus = "0" Then
                            lintAprStatus = 1
                            strUserName = strSubmitTO
                            strNextMan = strSubmitTO

                        ElseIf AprStatus = "1" Then
                            ' Unlike the purchase-order path, any change of manager is recorded as
                            ' forwarded (3). When the manager is unchanged, only the status and
                            ' approver are kept, and the next person is not cleared here.
                            If strSubmitTO.ToUpper <> FromApprovedBy.ToUpper Then
                                lintAprStatus = 3
                                strUserName = strSubmitTO
                                strNextMan = strSubmitTO
                            Else
                                lintAprStatus = AprStatus
                                strUserName = FromApprovedBy
                            End If

                        ElseIf AprStatus = "4" Then
                            lintAprStatus = 1
                            strUserName = strSubmitTO
                            strNextMan = strSubmitTO
                        End If


                        If gf_BuildListOfUsersForEmailAndNotification(strWFData, strSubmitTO) = True Then
                            If lintAprStatus = 1 Then
                                AppRejStr = "Submit"
                            ElseIf lintAprStatus = 3 Then
                                AppRejStr = "Forwarded"
                            End If
                        Else
                            AppRejStr = ""
                        End If

                    ElseIf AprStatus = "" Then
                        lintAprStatus = 1
                        strUserName = strEmp
                        strNextMan = strEmp
                    ElseIf AprStatus = "0" Then
                        lintAprStatus = 1
                        strUserName = strEmp
                        strNextMan = strEmp
                    ElseIf AprStatus = "1" Then
                        ' strEmp must be set at this point, because Trim and ToUpper are called on
                        ' it. The comparison ignores case, so "jsmith" matching "JSMITH" keeps
                        ' status 1.
                        If Not strEmp.Trim.ToUpper = FromApprovedBy.ToUpper Then
                            lintAprStatus = 3
                        Else
                            lintAprStatus = AprStatus
                        End If
                        strUserName = strEmp
                        strNextMan = strEmp

                    ElseIf AprStatus = "4" Then

                        lintAprStatus = 1
                        strUserName = strEmp
                        strNextMan = strEmp
                    ElseIf AprStatus = "3" Then
                        ' A forwarded bill keeps status 3 and its approver. Picking that same
                        ' approver again causes the UPDATE to be skipped.
                        lintAprStatus = AprStatus
                        strUserName = FromApprovedBy
                        strNextMan = strEmp
                        If strEmp = FromApprovedBy Then
                            flagsubmitted = True
                        End If
                    End If
                    If rbSubmitTo.Checked Then
                        If gf_BuildListOfUsersForEmailAndNotification(strWFData, strEmp) = True Then


                            AppRejStr = "Submit"
                        Else
                            AppRejStr = ""
                        End If
                    End If
                End If
            End If
            If AprStatus = "2" Then
                lintAprStatus = 2
                strUserName = FromApprovedBy
            End If
            ' Returns before building SQL whenever the chosen action must not change the bill.
            If flagsubmitted = True Then
                Exit Sub
            End If
            lsql = ""
            lsql = "Update VendorBill set ApprovalStatus=" & lintAprStatus & ", SubmittedBy='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "',  ApprovedBy='" & Replace(strUserName, "'", "''") & "' WHERE VendorBillID= "
            ' The id must be in the query string. If it is missing, the empty concatenation leaves
            ' only the braces around an empty id.
            Dim strVBID As String = System.Text.RegularExpressions.Regex.Replace(Request.QueryString("pVB_GuidID") & "", "[^0-9A-Fa-f-]", "")
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsql = lsql & " {guid {" & strVBID & "}}"
            Else
                lsql = lsql & " '{" & strVBID & "}'"
            End If


            If gf_ExecuteQuery(conn, lsql) > 0 Then
            End If
            ' An approve or reject notice to the vendor's users ends the method, so the workflow
            ' "Submit VB" notice is not sent as well.
            If Not AppRejStr = "" And (Not IsNothing(vaEmpEmail) AndAlso vaEmpEmail.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, vaEmpEmail, Session("gs_UserID"), "Submit Vendor Bill", conn, AppRejStr, Nothing)
                Exit Sub
            End If
            If Not AppRejStr = "" And (Not IsNothing(strWFData) AndAlso strWFData.Length > 0) Then
                mdlGProc.gf_SendNotification(Me.Page, strWFData, Session("gs_UserID"), "Submit VB", conn, "Submit", Nothing)
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
