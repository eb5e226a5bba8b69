' Deletes the time entries checked in the time-entry grid and sets which editing controls the
' current user may use, based on session security flags and view-state preferences. fp_DeleteTE
' walks the grid rows and loads each checked entry through a TimeEntry object. It runs the entry
' through a chain of blocking checks and deletes it only if every check passes, then shows one
' alert or confirmation for the whole batch, clears the edit fields and refreshes the grid.
' setSecurity enables, disables or hides controls from the same Session flags that fp_DeleteTE
' reads, such as giTEAllowDelete and gi_TEAllowBilledEdit. Both methods depend on Session values
' being populated beforehand, and fp_DeleteTE uses txtTEID as the carrier for the ID of the row
' being processed.
#Region " Imports "
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections.Generic
Imports System.Web
Imports WebSuite.BQWS_TimeEntry
#End Region
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region " Variables/Objects/Arrays Declarations "

#End Region

#Region " Code Scope Section "

#Region " Private "

#Region " Functions "
    ''' <summary>
    ''' Deletes every checked grid row that passes all checks and silently skips the rest. Despite
    ''' its name, bHasClosingDate records that at least one checked entry was skipped for any
    ''' reason, and that choice decides which message is shown afterward.
    ''' </summary>
    Private Sub fp_DeleteTE()

        Dim IntX As Int16
        Dim lTESQL As String
        Dim bHasClosingDate As Boolean
        Dim lTENonDeleteMsg As String = String.Empty

        ' The reason list is generic and built once, not per entry. The literal backslash-n
        ' sequences become line breaks only because this text is later placed inside a JavaScript
        ' string literal.
        lTENonDeleteMsg = "Some of the time entries were not deleted due to the following reason(s):" & "\n" &
                          "\n"
        lTENonDeleteMsg = lTENonDeleteMsg + ("1. They were linked to " & Session("VNDRCustonLabel") & " bill(s) or\n")

        lTENonDeleteMsg = lTENonDeleteMsg + "2. They were Billed/Approved or" & "\n"

        lTENonDeleteMsg = lTENonDeleteMsg + "3. May have time entry date prior to the closing date or" & "\n"
        lTENonDeleteMsg = lTENonDeleteMsg + "4. May have DCAA restriction or" & "\n"
        lTENonDeleteMsg = lTENonDeleteMsg + "5. Do not have proper permission to delete or" & "\n"
        lTENonDeleteMsg = lTENonDeleteMsg + "6. Your security settings restrict you from deleting an expense record(s) " & "\n"
        lTENonDeleteMsg = lTENonDeleteMsg + "whose entry date falls before and after the specified date range as set in Global Settings."

        bHasClosingDate = False

        '#1427
        Dim lcTEDate As String
        Dim TimeEntry As TimeEntry

        ' A provider value of "JET" maps to the Access database type; any other value maps to SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            TimeEntry = New TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            TimeEntry = New TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        ' The value read from txtTEDate is replaced by each checked row's own date, so it never
        ' reaches the closing-date test.
        lcTEDate = ""
        lcTEDate = txtTEDate.Text.Trim

        ' The grid's column layout is fixed here: cell 0 holds the checkbox, cell 2 the entry ID,
        ' cell 3 the entry date and cell 4 the owning user ID.
        For IntX = 0 To gridTE.Items.Count - 1
            If (CType(gridTE.Items(IntX).Cells(0).FindControl("chkSelected"), CheckBox)).Checked Then
                Dim lcBilled As String

                lcTEDate = gridTE.Items(IntX).Cells(3).Text.Trim
                ' The ID is written into txtTEID so the later calls can read it. After the loop,
                ' that textbox holds the ID of the last checked row.
                txtTEID.Text = gridTE.Items(IntX).Cells(2).Text.Trim

                ' This loads the BillStatus, IsApproved and ApprovalStatus values that the checks
                ' below read.
                TimeEntry.GetTimeEntryDetails(txtTEID.Text.Trim)

                ' The two branches repeat the same check chain, except that this one first
                ' compares the entry date to the closing date. Any change to the chain must be
                ' made in both branches.
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    ' The comparison is inclusive, so an entry dated on the closing date itself is
                    ' also blocked. CDate parses both values using the current culture.
                    If CDate(lcTEDate) <= CDate(Session("gs_ClosingDate")) Then
                        bHasClosingDate = True
                    ElseIf TimeEntry.BillStatus <> "" AndAlso (TimeEntry.BillStatus = "P" Or TimeEntry.BillStatus = "B") AndAlso Session("gi_TEAllowBilledEdit") = False Then
                        bHasClosingDate = True
                    ElseIf TimeEntry.IsApproved = True AndAlso TimeEntry.BillStatus <> "" AndAlso (Not (TimeEntry.BillStatus = "P")) And (Not (TimeEntry.BillStatus = "B")) AndAlso Session("gi_TEAllowPostedEdit") = False Then
                        bHasClosingDate = True
                    Else
                        lcBilled = ""

                        Dim lTEGuid As Guid
                        ' An ID that is not a GUID is skipped. Only the parsed GUID's canonical
                        ' text is concatenated into the query below.
                        If Not Guid.TryParse(txtTEID.Text.Trim, lTEGuid) Then
                            bHasClosingDate = True
                            Continue For
                        End If

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ' The SQL Server form wraps the braced GUID in quotes; the other
                            ' provider takes the braced GUID unquoted.
                            lTESQL = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & lTEGuid.ToString & "}'  "
                        Else
                            lTESQL = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {" & lTEGuid.ToString & "}  "
                        End If

                        ' A non-empty VendorBillID means the entry is tied to a vendor bill, which
                        ' is reason 1 in the message.
                        lcBilled = gf_ExecuteQueryScalar(lTESQL, Session("cnGlobal"))
                        If lcBilled <> "" Then
                            bHasClosingDate = True
                        ElseIf (Me.ViewState("DCAA_Compliant") = True Or Session("giTE_SelfEditingOnly") = True) AndAlso Session("gs_UserID") <> gridTE.Items(IntX).Cells(4).Text.Trim Then
                            bHasClosingDate = True
                        ElseIf gf_TEELLinkedToAP(txtTEID.Text.Trim, "") Then
                            bHasClosingDate = True
                        Else 'If user is not allowed to edit submitted timeentry, do not delete submitted time entry
                            ' Approval statuses 1 and 3 are treated as submitted. Continue For
                            ' drops the row without reaching the delete-permission check.
                            If TimeEntry.ApprovalStatus = 1 OrElse TimeEntry.ApprovalStatus = 3 Then
                                If Session("giAllowEditSubmittedTE") = False Then
                                    bHasClosingDate = True
                                    Continue For 'skip to the next time entry
                                End If
                            End If
                            ' Delete permission is checked again for each row, independent of
                            ' whether setSecurity disabled lnkDelete.
                            If Session("giTEAllowDelete") = False Then
                                bHasClosingDate = True
                            Else

                                'Added 07.30.2015
                                Dim hdnTransactionID As HiddenField = CType(gridTE.Items(IntX).FindControl("hdnTransactionID"), HiddenField)

                                ' Any value in the row's hidden transaction field blocks the
                                ' delete.
                                If hdnTransactionID.Value <> String.Empty Then
                                    bHasClosingDate = True
                                Else
                                    ' The entry is deleted first, then it is removed from the
                                    ' workflow, then an ID-history record is written, in that
                                    ' order.
                                    TimeEntry.DeleteTimeEntry(txtTEID.Text)
                                    gf_DeleteFromWorkFlow(txtTEID.Text, True, , 8)
                                    gp_ChangeIDHistoryAddRecord(1, "TimeEntry", txtTEID.Text.Trim, txtTEID.Text.Trim, CStr(Session("gs_UserID")))
                                End If
                            End If

                        End If
                    End If
                Else
                    ' This branch runs when no closing date is configured; it applies the same
                    ' checks without the date test.
                    If TimeEntry.BillStatus <> "" AndAlso (TimeEntry.BillStatus = "P" Or TimeEntry.BillStatus = "B") AndAlso Session("gi_TEAllowBilledEdit") = False Then
                        bHasClosingDate = True
                    ElseIf TimeEntry.IsApproved = True AndAlso TimeEntry.BillStatus <> "" AndAlso (Not (TimeEntry.BillStatus = "P")) And (Not (TimeEntry.BillStatus = "B")) AndAlso Session("gi_TEAllowPostedEdit") = False Then
                        bHasClosingDate = True
                    Else
                        lcBilled = ""

                        Dim lTEGuid As Guid
                        ' As in the closing-date branch, an ID that does not parse as a GUID skips
                        ' the row.
                        If Not Guid.TryParse(txtTEID.Text.Trim, lTEGuid) Then
                            bHasClosingDate = True
                            Continue For
                        End If

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lTESQL = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & lTEGuid.ToString & "}'  "
                        Else
                            lTESQL = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {" & lTEGuid.ToString & "}  "
                        End If

                        ' A non-empty result again marks the entry as linked to a vendor bill.
                        lcBilled = gf_ExecuteQueryScalar(lTESQL, Session("cnGlobal"))
                        If lcBilled <> "" Then
                            bHasClosingDate = True
                        ElseIf (Me.ViewState("DCAA_Compliant") = True Or Session("giTE_SelfEditingOnly") = True) AndAlso Session("gs_UserID") <> gridTE.Items(IntX).Cells(4).Text.Trim Then
                            bHasClosingDate = True
                        ElseIf gf_TEELLinkedToAP(txtTEID.Text.Trim, "") Then
                            bHasClosingDate = True
                        Else 'If user is not allowed to edit submitted timeentry, do not delete submitted time entry
                            ' As above, submitted entries are left alone unless editing submitted
                            ' entries is allowed.
                            If TimeEntry.ApprovalStatus = 1 OrElse TimeEntry.ApprovalStatus = 3 Then
                                If Session("giAllowEditSubmittedTE") = False Then
                                    bHasClosingDate = True
                                    Continue For 'skip to the next time entry
                                End If
                            End If
                            If Session("giTEAllowDelete") = False Then
                                bHasClosingDate = True
                            Else
                                'Added 07.30.2015
                                Dim hdnTransactionID As HiddenField = CType(gridTE.Items(IntX).FindControl("hdnTransactionID"), HiddenField)

                                If hdnTransactionID.Value <> String.Empty Then
                                    bHasClosingDate = True
                                Else
                                    ' The delete, workflow removal and history record follow the
                                    ' same order as in the closing-date branch.
                                    TimeEntry.DeleteTimeEntry(txtTEID.Text)
                                    gf_DeleteFromWorkFlow(txtTEID.Text, True, , 8)
                                    gp_ChangeIDHistoryAddRecord(1, "TimeEntry", txtTEID.Text.Trim, txtTEID.Text.Trim, CStr(Session("gs_UserID")))
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' One message covers the whole batch. TimeEntry.ReturnMessage reflects whatever the
        ' TimeEntry object last set, followed by the generic reason list.
        If bHasClosingDate = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','" & TimeEntry.ReturnMessage & "\n" & lTENonDeleteMsg & "') </script>")
        Else
            ' When no row was skipped, the confirmation is shown through
            ' gf_DisplayUpdateAddMessage with the "MID" argument.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & TimeEntry.ReturnMessage & "','MID'); </script>")
        End If

        ' View-by indexes 0 and 2 also clear the project name; any other index keeps it and clears
        ' only the second employee/project box.
        If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
            txtProjectName.Text = String.Empty
            txtEmpProj2.Text = String.Empty
        Else
            txtEmpProj2.Text = String.Empty
        End If

        txtTEBillRate.Text = String.Empty
        txtTECostRate.Text = String.Empty
        txtTEDescription.Text = String.Empty
        txtTEMemo.Text = String.Empty

        txtTETax1.Text = String.Empty
        txtTETax2.Text = String.Empty
        txtTETax3.Text = String.Empty

        txtActivity.Text = String.Empty

        ' The grid is reloaded at the same page index, so the deleted rows disappear while the
        ' user stays on the current page.
        fp_Refresh(gridTE.CurrentPageIndex)

        ' If the current page is empty after the refresh, the cancel-all handler runs to reset the
        ' form.
        If gridTE.Items.Count = 0 Then
            lnkCancelAll_Click(lnkCancelAll, Nothing)
        End If

        ' This clears the selection so no deleted row stays highlighted.
        gridTE.SelectedIndex = -1
    End Sub
#End Region

#Region " Sub Routines "
    ''' <summary>
    ''' Applies session security to the page controls. When security is off, only print, submit and
    ''' the approved checkbox are forced on, and every other control keeps its existing state. A
    ''' user lacking either module flag gets the permission message, and Response.End stops the rest
    ''' of the page from processing.
    ''' </summary>
    Private Sub setSecurity()
        If Session("gb_SecurityOn") = True Then
            If Session("MainSecurity_Find") = False Then lnkFind.Enabled = False Else lnkFind.Enabled = True
            If Session("giAllowToUseTC") = False OrElse Session("Module_AllowToUse_SV_Only") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ''''''''''Record Security-Updates                                
            If Session("giTEAllowUpdate") = True Then
                lnkUpdate.Enabled = True
            Else
                lnkUpdate.Enabled = False
                lnkUpdate.Enabled = False
            End If
            ''''''''''Record Security-Deletes                                
            If Session("giTEAllowDelete") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If
            ''''''''''Record Security-Adds                                
            If Session("giTEAllowAddNew") = True Then
                lnkSave.Enabled = True
                lnkNew.Enabled = True
            Else
                lnkSave.Enabled = False
                lnkNew.Enabled = False
            End If
            '*************************************************************************************
            If Session("giTERUDNUrTEs") = True Then
            End If
            ''''''''''Record Security-Allow Transfer to Billing                 
            If Session("giAllowBN_NB") = True Then
                chkBillable.Enabled = True
            Else
                chkBillable.Enabled = False
            End If
            If Session("giAllowToApproveTEs") = True Then
                chkApproved.Enabled = True
                lnkApprove.Enabled = True
            Else
                lnkApprove.Enabled = False
                chkApproved.Enabled = False
            End If

            If Session("giTEAllowPrint") = True Then
                lnkPrint.Enabled = True
            Else
                lnkPrint.Enabled = False
                ' Removing the onclick attribute also stops the client-side print script, not just
                ' the server link.
                lnkPrint.Attributes.Remove("onclick") 'Disable javascript calling for printing report if user isn't authorized to print
            End If
            '*************************************************************************************
            If Session("giTEAdjustDateBeyondSystemSettings") = True Then
            End If
            If Session("gi_TEAllowBilledEdit") = True Then
            End If
            If Session("giTEAllowMemo") = True Then
                txtTEMemo.Enabled = True
            Else
                txtTEMemo.Enabled = False
            End If

            ' Bill and cost rates are shown or hidden together here. The separate hide-cost-rate
            ' check below runs afterward, so it can still hide the cost rate alone; reordering
            ' these blocks would undo that override.
            If Session("gi_TEShowBill_CostRates") = True Then
                SetVisibilityCssStyle(txtTEBillRate, True)
                SetVisibilityCssStyle(txtTECostRate, True)
                lblTECostRate.Visible = True
                lblTEBillRate.Visible = True
            Else
                SetVisibilityCssStyle(txtTEBillRate, False)
                SetVisibilityCssStyle(txtTECostRate, False)
                lblTECostRate.Visible = False
                lblTEBillRate.Visible = False
            End If

            'Added 04.08.2013
            If Session("gi_TEHideCostRate") = True Then
                SetVisibilityCssStyle(txtTECostRate, False)
                lblTECostRate.Visible = False
            End If

            If Session("gi_TEAllowPostedEdit") = True Then
            End If
            If Session("gi_TEAllowDescriptionEdit") = True Then
                txtTEDescription.Enabled = True
            Else
                txtTEDescription.Enabled = False
            End If

            If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
            End If

            If Session("gi_TEAllow_OT") = True Then
                chkOT.Enabled = True
            Else
                chkOT.Enabled = False
            End If

            If Session("giTEAccesTopEval") = True Then
            End If

            ' Classification visibility is set here, while its read-only state is set separately
            ' below. A visible classification box can therefore still be read-only, with its list
            ' hidden.
            If Session("gi_TEShowClassification") = False Then
                txtClassification.Style.Add("display", "none")
                txtClassification.Style.Add("visibility", "hidden")
                lblClassification.Style.Add("display", "none")
                lstClassification.Style.Add("display", "none")
            Else
                txtClassification.Style.Add("display", "block")
                txtClassification.Style.Add("visibility", "visible")
                lblClassification.Style.Add("display", "block")
                lstClassification.Style.Add("display", "block")
            End If

            ' Without classification permission, the textbox becomes read-only and its picker list
            ' is hidden.
            If Session("giAllowClassificationTE") = False Then
                txtClassification.Attributes.Add("readonly", "readonly")
                SetVisibilityCssStyle(lstClassification, False)
            Else
                txtClassification.Attributes.Remove("readonly")
                SetVisibilityCssStyle(lstClassification, True)
            End If

            ' For each custom field, a session flag of False hides it outright. Otherwise
            ' visibility follows the per-user ViewState preference, and a preference that was
            ' never stored converts to False and hides the field.
            If Session("gi_TEShowCustom_1") = False Then
                txtOther1.Visible = False
                lblOther1.Visible = False
            Else
                txtOther1.Visible = ViewState("ShowCustomTE_1_UserPref")
                lblOther1.Visible = ViewState("ShowCustomTE_1_UserPref")
            End If

            If Session("gi_TEShowCustom_2") = False Then
                txtOther2.Visible = False
                lblOther2.Visible = False
            Else
                txtOther2.Visible = ViewState("ShowCustomTE_2_UserPref")
                lblOther2.Visible = ViewState("ShowCustomTE_2_UserPref")
            End If

            If Session("gi_TEShowCustom_3") = False Then
                txtOther3.Visible = False
                lblOther3.Visible = False
            Else
                txtOther3.Visible = ViewState("ShowCustomTE_3_UserPref")
                lblOther3.Visible = ViewState("ShowCustomTE_3_UserPref")
            End If

            If Session("gi_TEShowCustom_4") = False Then
                txtOther4.Visible = False
                lblOther4.Visible = False
            Else
                txtOther4.Visible = ViewState("ShowCustomTE_4_UserPref")
                lblOther4.Visible = ViewState("ShowCustomTE_4_UserPref")
            End If

            If Session("gi_TEShowCustom_5") = False Then
                txtOther5.Visible = False
                lblOther5.Visible = False
            Else
                txtOther5.Visible = ViewState("ShowCustomTE_5_UserPref")
                lblOther5.Visible = ViewState("ShowCustomTE_5_UserPref")
            End If

            If Session("gi_TEShowCustom_6") = False Then
                txtOther6.Visible = False
                lblOther6.Visible = False
            Else
                txtOther6.Visible = ViewState("ShowCustomTE_6_UserPref")
                lblOther6.Visible = ViewState("ShowCustomTE_6_UserPref")
            End If

            ' The extra-time checkbox is enabled only when marking time as extra is allowed.
            If Session("gi_TEAllowMarkTimeAsXtra") = False Then
                chkXtra.Enabled = False
            Else
                chkXtra.Enabled = True
            End If

            ' The income and expense account fields are driven by ViewState flags rather than
            ' Session, so those flags must be stored before this method runs.
            If Me.ViewState("giTE_HideIncomeAccount") = True Then
                txtIncomeAccount.Style.Add("display", "none")
                txtIncomeAccount.Style.Add("visibility", "hidden")
                lblIncomeAcount.Style.Add("display", "none")
                lstIncomeAccount.Style.Add("display", "none")
            Else
                txtIncomeAccount.Style.Add("display", "block")
                txtIncomeAccount.Style.Add("visibility", "visible")
                lblIncomeAcount.Style.Add("display", "block")
                lstIncomeAccount.Style.Add("display", "block")
            End If

            If Me.ViewState("giTE_HideExpenseAccount") = True Then
                txtExpenseAccount.Style.Add("display", "none")
                txtExpenseAccount.Style.Add("visibility", "hidden")
                lblExpenseAccount.Style.Add("display", "none")
                lstExpenseAccount.Style.Add("display", "none")
            Else
                txtExpenseAccount.Style.Add("display", "block")
                txtExpenseAccount.Style.Add("visibility", "visible")
                lblExpenseAccount.Style.Add("display", "block")
                lstExpenseAccount.Style.Add("display", "block")
            End If

            If Session("gi_TEAllow_RUD_ProjMgrOnly") = True Then
            End If
        Else
            ' With security off, these three controls are enabled unconditionally.
            lnkPrint.Enabled = True
            lnkSubmit.Enabled = True
            chkApproved.Enabled = True
        End If
    End Sub

#End Region

#End Region
#End Region
End Class
