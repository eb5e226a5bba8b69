' Runs as each row of gridELSimple is bound and sets that row up. It attaches client-side script
' handlers to the row's text boxes, decides which boxes are read-only, and colours and marks each
' of the seven numbered H/A box pairs from the bound DataRowView. Each pair's editability comes
' from session permission flags, the DCAA_Compliant view-state flag, whether the sheet owner in
' txtEmpProj is the logged-in user, and the pair's posted, approval, billed and AP-link values.
' Page-level controls such as txtMemo and the check boxes are also switched here. Because every
' bound row sets them again, the last row bound leaves their final state. Arrays of entry IDs
' filled elsewhere in the class flag entries that were just saved, updated or deleted.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleEL
    Inherits BasePage

    ''' <summary>
    ''' Works with two flags. b_ReadOnly collects every reason to lock the current pair, and
    ''' b_IsLinkedToAP records an AP link. Both are cleared at the end of each column pass so that
    ''' one pair's state never carries over to the next.
    ''' </summary>
    Private Sub gridELSimple_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridELSimple.RowDataBound
        Dim b_ReadOnly As Boolean = False
        Dim b_IsLinkedToAP As Boolean = False
        ' Rows that do not contain txtProjectID are skipped entirely. Every FindControl cast below
        ' therefore assumes a row built from the full item template.
        If e.Row.FindControl("txtProjectID") Is Nothing Then Exit Sub
        ' With weekend columns hidden there is spare width, so the expense ID and description
        ' boxes are widened to 150 and 215 pixels.
        If chkShowWeekends.Checked = False Then
            CType(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("style", "width:150px; overflow: hidden; text-align: left !important; ")
            CType(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("style", "width:215px; overflow: hidden; text-align: left !important; ")
        End If
        ' The project ID, project name and expense ID boxes each get the same autocomplete wiring.
        ' Key-up fills the shared lstMatch list through GetItemsTE, blur hides it, and
        ' autocomplete is turned off so the browser's own suggestions do not cover it.
        CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
        CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
        CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

        CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("autocomplete", "off")
        CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
        CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

        ' The expense ID box passes an extra 'false' argument to GetItemsTE, which the project
        ' boxes do not.
        CType(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false');")
        CType(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("autocomplete", "off")
        CType(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
        CType(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

        ' The description box only gets focus and blur handlers when description editing is
        ' allowed. When it is read-only, no client handlers are attached to it.
        If Session("gi_ELAllowDescriptionEdit") = False Then
            CType(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = True
        Else
            CType(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = False
            CType(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)")
            CType(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this);CleanStringTimeExpense(this);")
        End If

        'update code so that if current logged user = day owner and viewstate DCAA compliant is true AND FROM 11SEP2014 DO NOT ALLOW TO EDITTING PROJID/PROJECT
        'OR USER PERMISSION IS SELF EDITING ONLY then make project ID read only
        If ViewState("DCAA_Compliant") = True OrElse Session("giEL_SelfEditingOnly") = True Then
            ' If txtEmpProj is blank, the sheet is treated as the user's own. The box is locked
            ' only when it names a different user, compared case-insensitively after trimming.
            ' Both sides of And are always evaluated.
            If Session("gs_UserID").ToString.ToUpper <> txtEmpProj.Text.Trim.ToUpper And txtEmpProj.Text.Trim.ToUpper <> "" Then
                b_ReadOnly = True
            Else
                b_ReadOnly = False
            End If
            ' Locks the row's project and description boxes and disables the page-level memo,
            ' check boxes and attachment link. chkApproved is the one exception: it stays enabled
            ' when the user is limited to self-editing, so approval can still be toggled.
            If b_ReadOnly = True Then
                CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                CType(e.Row.FindControl("txtExpID"), TextBox).ReadOnly = True
                CType(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = True
                txtMemo.Enabled = False
                txtMemo.ReadOnly = True
                chkBillable.Enabled = False
                If Session("giEL_SelfEditingOnly") = True Then chkApproved.Enabled = True Else chkApproved.Enabled = False
                chkBillStatus.Enabled = False
                chkReimb.Enabled = False
                chkPaid.Enabled = False
                chkELXtra.Enabled = False
                lnkAttachFiles.Enabled = False
            Else
                txtMemo.Enabled = True
                txtMemo.ReadOnly = False
                chkBillable.Enabled = True
                chkApproved.Enabled = True
                chkBillStatus.Enabled = True
                chkReimb.Enabled = True
                chkPaid.Enabled = True
                chkELXtra.Enabled = True
                lnkAttachFiles.Enabled = True
            End If
            ' The header-level decision is cleared so each column pair below starts unlocked. Any
            ' lock on the pairs comes only from the per-pair checks and the DCAA recheck inside
            ' the loop.
            b_ReadOnly = False
        End If
        ' Handles the seven column pairs 0 to 6. Each pair is a text box named H plus the index
        ' and one named A plus the index, and both get the same blur, key-up and numeric-only
        ' key-press handlers.
        For iCol As Integer = 0 To 6
            CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this);getControlUnitsSummary(this);")
            CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridELSimple',this.id,event);SimpleELUnitsOnKeyUp(this,event);")
            CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
            CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this);getControlUnitsSummary(this);")
            CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridELSimple',this.id,event);SimpleELUnitsOnKeyUp(this,event);")
            CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
            ' DataItem is set only while the grid is data-bound. Otherwise the else branch at the
            ' end of the loop just gives both boxes the plain focus handler.
            If Not e.Row.DataItem Is Nothing Then
                Dim drv As DataRowView = CType(e.Row.DataItem, DataRowView)
                Dim sApprovalstatus As String
                Dim sELBilled As String
                Dim b_Editable As Boolean = True
                Dim b_adminEditable As Boolean = True

                ' Any exception while choosing the indicator icons, for example a missing
                ' HasLinkedFiles column, is swallowed. The cells are then simply left without an
                ' icon.
                Try
                    Dim bAddedMemo As Boolean = False
                    'check to see if there are no memos, but more than 0 linked files
                    If CType(e.Row.FindControl("ELMemo" & iCol), TextBox).Text.Trim <> "" Then
                        ' Each pair covers two adjacent grid cells starting at index 4. For
                        ' example, column 0 uses cells 4 and 5 and column 6 uses cells 16 and 17,
                        ' and both cells get the same corner image.
                        e.Row.Cells(2 * iCol + 4).Style.Add("background", "transparent url('../Theme/CustomImages/MemoOnly.png') no-repeat right top")
                        e.Row.Cells(2 * iCol + 5).Style.Add("background", "transparent url('../Theme/CustomImages/MemoOnly.png') no-repeat right top")
                        bAddedMemo = True
                    End If
                    ' CInt of the flag is used as a Boolean, so any nonzero count of linked files
                    ' counts as true. The image is MemoAndAttachment when a memo was already found
                    ' and AttachmentOnly when it was not.
                    If Not IsDBNull(drv.Row("HasLinkedFiles" & iCol)) AndAlso CInt(drv.Row("HasLinkedFiles" & iCol)) Then
                        If Not bAddedMemo Then
                            e.Row.Cells(2 * iCol + 4).Style.Add("background", "transparent url('../Theme/CustomImages/AttachmentOnly.png') no-repeat right top")
                            e.Row.Cells(2 * iCol + 5).Style.Add("background", "transparent url('../Theme/CustomImages/AttachmentOnly.png') no-repeat right top")
                        Else
                            e.Row.Cells(2 * iCol + 4).Style.Add("background", "transparent url('../Theme/CustomImages/MemoAndAttachment.png') no-repeat right top")
                            e.Row.Cells(2 * iCol + 5).Style.Add("background", "transparent url('../Theme/CustomImages/MemoAndAttachment.png') no-repeat right top")

                        End If
                    End If
                Catch ex As Exception
                End Try
                ' Only pairs with a stored entry ID are checked for an AP link. The result is used
                ' after all the other checks and locks only the H box of the pair.
                If Not IsDBNull(drv.Row("ELID" & iCol)) AndAlso drv.Row("ELID" & iCol) <> String.Empty Then
                    Dim sELID As String = CType(drv.Row("ELID" & iCol), String)
                    Dim sDLNum As String = ""
                    b_IsLinkedToAP = gf_TEELLinkedToAP(sELID, sDLNum)
                    'step : 2-check if linked to an AP
                End If

                If Session("giELAllowDelete") <> False Then
                    If Session("giELAllowUpdate") = True Then
                    ElseIf Session("giELAllowDelete") <> True Then
                        If Session("giELAllowUpdate") = False Then
                        ElseIf Session("giELAllowDelete") = False Or Session("giELAllowUpdate") = False Then 'then it can only be edited @ daily level
                            'then dont update if only certain fields have values
                            If CType(drv.Row("H" & iCol) & "", String) <> "" Then
                                b_ReadOnly = True
                            End If
                            If CType(drv.Row("A" & iCol) & "", String) <> "" Then
                                b_ReadOnly = True
                            End If
                        End If
                    End If
                End If
                ' A posted entry, meaning ELPosted equals "-1", becomes read-only when posted
                ' editing is not allowed. b_Editable records this for the billed branch and for
                ' the DCAA recheck. The 'P' argument passed to SimpleELOnFocus is the same one
                ' used for billed entries.
                Dim sELPosted As String = ""
                b_Editable = True
                '1b.2check if Posted, if ELPosted column not found,
                If Not IsDBNull(drv.Row("ELPosted" & iCol)) Then
                    sELPosted = drv.Row("ELPosted" & iCol) & ""
                    If Session("gi_ELAllowPostedEdit") = False And sELPosted = "-1" Then
                        b_ReadOnly = True 'step:11 no edit
                        b_Editable = False
                        CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")
                        CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")
                    End If
                End If
                'step:6
                sApprovalstatus = ""
                b_adminEditable = True
                ' Approval status "1" or "3" locks the pair when submitted entries may not be
                ' edited. In that case only the H box gets the 'P' focus handler.
                If Not IsDBNull(drv.Row("ApprovalStatus" & iCol)) Then
                    sApprovalstatus = drv.Row("ApprovalStatus" & iCol) & ""
                    'step: 6.1 approver status = 1 ;awaiting approval -2 = approved
                    If sApprovalstatus = "1" OrElse sApprovalstatus = "3" Then
                        'step 6.2 check if admin allow editting of submitted entries
                        If Session("gi_AllowEditSubmittedEL") = False Then
                            'step: 6.3 javascript
                            b_ReadOnly = True 'step:6.5
                            b_adminEditable = False
                            CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")

                        End If
                    End If
                End If
                'step:7 check if billed or not
                'step: 7.2 check if approval status is ok

                sELBilled = ""
                ' The ElseIf chain is ordered, and only the first matching case runs. A billed
                ' code of "L" always locks the pair and its project boxes. "B" or "P" locks only
                ' when billed editing is off. A stored entry with memos disallowed gets the 'M'
                ' handler. After that come the posted and approval outcomes, and otherwise the
                ' pair stays editable.
                If Not IsDBNull(drv.Row("ELBilled" & iCol)) Then
                    sELBilled = drv.Row("ELBilled" & iCol) & ""
                    'step:7.4 check if Billed
                    If sELBilled = "L" Then
                        b_ReadOnly = True 'step:11no edit
                        CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'L');")
                        CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'L');")
                        CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                        CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True

                    ElseIf Session("gi_ELAllowBilledEdit") = False And (sELBilled = "B" Or sELBilled = "P") Then
                        b_ReadOnly = True
                        CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")
                        CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")
                    ElseIf drv.Row("ELID" & iCol) <> "" AndAlso Session("giELAllowMemo") = False Then
                        CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'M');")
                        CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'M');")
                        'step 7.2check if approval ok
                    ElseIf b_Editable = False Then
                        ' Reached only for a posted entry whose billed code did not match an
                        ' earlier case. It locks unless the code is blank.
                        If sELBilled <> "" AndAlso sELBilled <> "P" And sELBilled <> "B" Then
                            b_ReadOnly = True
                        End If
                    ElseIf b_adminEditable = False Then
                        b_ReadOnly = True
                    Else ' both edits ok
                        'step: 8- check if DCAA compliant by user is True
                        If ViewState("DCAA_Compliant") = False AndAlso Session("giEL_SelfEditingOnly") = False Then
                            CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = False
                            CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = False
                        End If

                        CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                        CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                    End If
                Else ' not billed
                    CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                    CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                End If
                'posted checking is done
                If Session("gi_ELAllowBilledEdit") = False And (sELBilled = "B" Or sELBilled = "P") Then
                    b_ReadOnly = True
                End If
                ' Text colour follows ELBillable and the billed code. A non-billable entry ("0")
                ' uses the billed colour if its code is "P" and the non-billable colour otherwise.
                ' Billable entries use the default colour for "N" or blank, the locked colour for
                ' "L", and the billed colour for any other code.
                If Not IsDBNull(drv.Row("ELBillable" & iCol)) AndAlso drv.Row("ELBillable" & iCol) = "0" Then
                    If sELBilled = "P" Then
                        CType(e.Row.FindControl("H" & iCol), TextBox).ForeColor = gColor_BilledGridRowTextColor
                        CType(e.Row.FindControl("A" & iCol), TextBox).ForeColor = gColor_BilledGridRowTextColor
                    Else
                        CType(e.Row.FindControl("H" & iCol), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                        CType(e.Row.FindControl("A" & iCol), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                    End If
                ElseIf sELBilled = "N" OrElse sELBilled = "" Then
                    CType(e.Row.FindControl("H" & iCol), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                    CType(e.Row.FindControl("A" & iCol), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                ElseIf sELBilled = "L" Then
                    CType(e.Row.FindControl("H" & iCol), TextBox).ForeColor = gColor_LockedGridRowTextColor
                    CType(e.Row.FindControl("A" & iCol), TextBox).ForeColor = gColor_LockedGridRowTextColor
                Else
                    CType(e.Row.FindControl("H" & iCol), TextBox).ForeColor = gColor_BilledGridRowTextColor 'other 3rd party interface that is identified with some othe code +/_ with CPAS
                    CType(e.Row.FindControl("A" & iCol), TextBox).ForeColor = gColor_BilledGridRowTextColor
                End If

                ' Under DCAA or self-editing, b_ReadOnly is worked out again from scratch,
                ' replacing the result above. Another user's sheet is locked. On the user's own
                ' sheet, only a billed code under the billed-edit rule or a posted entry locks the
                ' pair. For example, an own entry with approval status "1" and no billed or posted
                ' lock ends up editable here.
                If ViewState("DCAA_Compliant") = True OrElse Session("giEL_SelfEditingOnly") = True Then
                    'update code so that if current logged user = day owner or GIsAdmin and viewstate DCAA is true AND FROM 11SEP2014 DO NOT ALLOW TO EDITTING PROJID/PROJECT
                    'or user permission allows self entry only  then make only certain fields read only
                    If Session("gs_UserID").ToString.ToUpper <> txtEmpProj.Text.Trim.ToUpper And txtEmpProj.Text.Trim.ToUpper <> "" Then
                        b_ReadOnly = True
                    Else
                        If Session("gi_ELAllowBilledEdit") = False And (sELBilled = "B" Or sELBilled = "P") Then
                            b_ReadOnly = True
                            ' The page-wide attachment link is disabled as soon as any pair on an
                            ' own sheet hits the billed-edit lock.
                            lnkAttachFiles.Enabled = False
                        Else
                            If b_Editable = False Then
                                'already posted
                                b_ReadOnly = True
                            Else
                                b_ReadOnly = False
                            End If ' editable- false then
                        End If 'posted
                    End If 'no habilitar grid si es diferente user
                End If 'dcaacompliant = true

                ' Compares the entry ID with the ID arrays kept after the last save or delete.
                ' Blue borders mark success and red borders mark a delete or update that failed. A
                ' failed update also gets a khaki background. If an ID is in several arrays, the
                ' last matching check sets the final tooltip and border.
                If Not IsDBNull(drv.Row("ELID" & iCol)) AndAlso drv.Row("ELID" & iCol) <> "" Then
                    If fs_InsertedGUIDArray.Contains(CStr(drv.Row("ELID" & iCol) & "")) Then 'comment:15
                        CType(e.Row.FindControl("H" & iCol), TextBox).BorderColor = System.Drawing.Color.Blue
                        CType(e.Row.FindControl("H" & iCol), TextBox).ToolTip = "This Expense Entry was saved successfully!"
                        CType(e.Row.FindControl("A" & iCol), TextBox).BorderColor = System.Drawing.Color.Blue
                        CType(e.Row.FindControl("A" & iCol), TextBox).ToolTip = "This Expense Entry was saved successfully!"
                    End If
                    If fs_deletedGUIDArray.Contains(CStr(drv.Row("ELID" & iCol) & "")) Then 'comment:15
                        CType(e.Row.FindControl("H" & iCol), TextBox).BorderColor = System.Drawing.Color.Red
                        CType(e.Row.FindControl("H" & iCol), TextBox).ToolTip = "This Entry was deleted Successfully!"
                        CType(e.Row.FindControl("A" & iCol), TextBox).BorderColor = System.Drawing.Color.Red
                        CType(e.Row.FindControl("A" & iCol), TextBox).ToolTip = "This Entry was deleted Successfully!"
                    End If
                    If fs_notdeletedGUIDArray.Contains(CStr(drv.Row("ELID" & iCol) & "")) Then 'comment:15
                        CType(e.Row.FindControl("H" & iCol), TextBox).BorderColor = System.Drawing.Color.Red
                        CType(e.Row.FindControl("H" & iCol), TextBox).ToolTip = "This Entry was not deleted!"
                        CType(e.Row.FindControl("A" & iCol), TextBox).BorderColor = System.Drawing.Color.Red
                        CType(e.Row.FindControl("A" & iCol), TextBox).ToolTip = "This Entry was not deleted!"
                    End If
                    If fs_updatedGUIDArray.Contains(CStr(drv.Row("ELID" & iCol) & "")) Then 'comment:15
                        CType(e.Row.FindControl("H" & iCol), TextBox).BorderColor = System.Drawing.Color.Blue
                        CType(e.Row.FindControl("H" & iCol), TextBox).ToolTip = "This Entry was Saved Successfully!"
                        CType(e.Row.FindControl("A" & iCol), TextBox).BorderColor = System.Drawing.Color.Blue
                        CType(e.Row.FindControl("A" & iCol), TextBox).ToolTip = "This Entry was Saved Successfully!"
                    End If
                    If fs_notupdatedGUIDArray.Contains(CStr(drv.Row("ELID" & iCol) & "")) Then 'comment:15
                        CType(e.Row.FindControl("H" & iCol), TextBox).BorderColor = System.Drawing.Color.Red
                        CType(e.Row.FindControl("H" & iCol), TextBox).ToolTip = "This Entry was not updated!"
                        CType(e.Row.FindControl("H" & iCol), TextBox).BackColor = System.Drawing.Color.DarkKhaki
                        CType(e.Row.FindControl("A" & iCol), TextBox).BorderColor = System.Drawing.Color.Red
                        CType(e.Row.FindControl("A" & iCol), TextBox).ToolTip = "This Entry was not updated!"
                        CType(e.Row.FindControl("A" & iCol), TextBox).BackColor = System.Drawing.Color.DarkKhaki
                    End If
                End If 'check for nulls in ELID adn TEGuid values
            Else 'no data row for this grid row
                CType(e.Row.FindControl("H" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                CType(e.Row.FindControl("A" & iCol), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
            End If 'end of if statement for datarowview null
            ' Applies the collected decision to both boxes of the pair. A box is only ever set
            ' read-only here, never reopened, so any lock set earlier in this handler stays.
            If b_ReadOnly Then
                CType(e.Row.FindControl("H" & iCol), TextBox).ReadOnly = True
                CType(e.Row.FindControl("A" & iCol), TextBox).ReadOnly = True
            End If
            ' An entry linked to an AP document locks only the H box. The A box keeps whatever the
            ' other checks decided.
            If b_IsLinkedToAP = True Then CType(e.Row.FindControl("H" & iCol), TextBox).ReadOnly = True
            ' Both flags are cleared so that the next column pair, which may have no entry ID at
            ' all, starts unlocked and unlinked.
            b_IsLinkedToAP = False
            b_ReadOnly = False
        Next

    End Sub

End Class
