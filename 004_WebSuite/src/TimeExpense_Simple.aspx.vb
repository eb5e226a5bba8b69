' Prepares each row of the simple weekly time-entry grid as it binds. It wires client-side script
' to the project, activity, description and seven daily hour boxes. For each day it decides
' whether the hours box is read-only, from session permission flags, the DCAA or self-editing
' mode, the entry's posting, approval and billing status, and whether the entry is linked to AP.
' It then colours and badges the cell, marks the outcome of the last save, and adds the hours into
' row, column and grid totals shown in the footer. Column totals live in the page field
' fb_ColumnTotals and add up across every row bound in a request. The save-outcome lists
' fs_InsertedGUIDArray and its siblings must already be filled before the grid binds.
Imports System.Drawing
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Declared here because RowDataBound reads or toggles them. lnkAttachFiles is disabled when
    ''' the sheet or a billed entry may not be edited.
    ''' </summary>
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkShowWeekends As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Holds the employee whose sheet is shown. Under DCAA or self-editing mode, any value other
    ''' than blank or the signed-in user's ID makes the row read-only.
    ''' </summary>
    Protected WithEvents txtEmpProj As Global.System.Web.UI.WebControls.TextBox

#Region "Grid Events"
    ''' <summary>
    ''' Runs once per grid row. Attribute, ReadOnly and colour settings go onto that row's controls,
    ''' while totals and footer text build up across calls through fb_ColumnTotals.
    ''' </summary>
    Private Sub gridTESimple_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTESimple.RowDataBound
        Dim i As Integer
        Dim x As Integer
        Dim fd_GridTotal As Decimal
        ' Per-day lock flag for the current H box. Any rule below may set it, and it is cleared at
        ' the end of each day so one day's lock does not leak into the next.
        Dim fb_ReadOnlyProjCodeTE As Boolean = False
        Dim fb_ReadOnlyTE As Boolean = False
        Dim fd_RowTotal As Decimal
        Dim fb_TELinkedToAP As Boolean = False
        Dim fs_ErrMsg As String
        Dim fs_Status As String
        Dim fb_Posted As Boolean
        Dim fs_TEPosted As String
        ' Row-wide flag, not reset inside the day loop. Once any day has bill status "L", later
        ' days in the same row cannot make the project ID and name editable again.
        Dim fb_RowBillLocked As Boolean = False

        ' Everything below runs only for rows whose template holds a txtProjectID box; other rows
        ' pass through unchanged.
        If e.Row.FindControl("txtProjectID") IsNot Nothing Then
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
            ' The onclick handler is added only when the user agent string does not contain
            ' "Chrome"; the same test repeats for every box below.
            If Not Request.UserAgent.Contains("Chrome") Then
                CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
            End If
            ' The project boxes get a fixed 225px width whenever weekends are off globally or the
            ' page checkbox is unchecked.
            If CBool(Session("GlobalShowWeekends")) = False OrElse chkShowWeekends.Checked = False Then
                CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("style", "width:225px; overflow: hidden; text-align: left !important;")
                CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("style", "width:225px; overflow: hidden; text-align: left !important;")
            End If

            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")

            If Not Request.UserAgent.Contains("Chrome") Then
                CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
            End If

            ' The activity box passes an extra 'false' argument to GetItemsTE, unlike the project
            ' ID and name boxes.
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false');")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("autocomplete", "off")

            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this);")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")

            If Not Request.UserAgent.Contains("Chrome") Then
                CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
            End If

            ' When description editing is off, the box is read-only and gets none of the focus or
            ' blur handlers.
            If Session("gi_TEAllowDescriptionEdit") = False Then
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = True
            Else
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = False
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this);CleanStringTimeExpense(this);")
                If Not Request.UserAgent.Contains("Chrome") Then
                    CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this);")
                End If
            End If

            ' In DCAA or self-editing mode, the whole row is locked unless the sheet belongs to
            ' the signed-in user (case-insensitive) or no employee is entered.
            If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
                If Session("gs_UserID").ToString.ToUpper = txtEmpProj.Text.Trim.ToUpper Or txtEmpProj.Text.Trim.ToUpper = "" Then
                    fb_ReadOnlyTE = False
                Else
                    fb_ReadOnlyTE = True
                End If

                If fb_ReadOnlyTE = True Then
                    CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                    CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                    CType(e.Row.FindControl("txtActivityID"), TextBox).ReadOnly = True
                    CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = True
                    ' These are page-level controls, not row controls. Every bound row sets them
                    ' again, but the condition does not depend on the row, so each row gives the
                    ' same result.
                    txtMemo.Enabled = False
                    txtMemo.ReadOnly = True
                    chkBillable.Enabled = False
                    chkOT.Enabled = False
                    chkXtra.Enabled = False
                    lnkAttachFiles.Enabled = False
                Else
                    txtMemo.Enabled = True
                    txtMemo.ReadOnly = False
                    chkBillable.Enabled = True
                    chkOT.Enabled = True
                    chkXtra.Enabled = True
                    lnkAttachFiles.Enabled = True
                End If
                ' Cleared once the row-level boxes are set; the hour boxes get their own per-day
                ' decision below.
                fb_ReadOnlyTE = False
            End If

            fd_RowTotal = 0

            ' Days 0 to 6 map to boxes H0..H6 and to grid cells 4..10, so a day's cell index is
            ' always i + 4.
            For i = 0 To 6
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleTEOnBlur(this);getControlHoursSummary(this);ValidateRowSimpleTE(this);")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridTESimple',this.id,event);SimpleTEHrsOnKeyUp(this,event)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
                If Not Request.UserAgent.Contains("Chrome") Then
                    CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
                End If

                If Not e.Row.DataItem Is Nothing Then
                    Dim fo_DataRow As DataRowView = e.Row.DataItem
                    Dim fb_MemoBit As Boolean = False

                    ' A non-empty memo for the day puts the memo badge on the cell. The attachment
                    ' check below then swaps it for the combined badge when files are linked too.
                    If CType(e.Row.FindControl("TEMemo" & i), TextBox).Text.Trim <> "" Then
                        e.Row.Cells(i + 4).Style.Add("background", "transparent url('../Theme/CustomImages/MemoOnly.png') no-repeat right top")
                        fb_MemoBit = True
                    End If

                    ' Any exception while reading HasLinkedFiles is swallowed, so the cell keeps
                    ' whatever badge the memo check gave it.
                    Try
                        If Not IsDBNull(fo_DataRow.Row("HasLinkedFiles" & i)) Then
                            If CInt(fo_DataRow.Row("HasLinkedFiles" & i)) <> 0 Then
                                If fb_MemoBit = False Then
                                    e.Row.Cells(i + 4).Style.Add("background", "transparent url('../Theme/CustomImages/AttachmentOnly.png') no-repeat right top")
                                Else
                                    e.Row.Cells(i + 4).Style.Add("background", "transparent url('../Theme/CustomImages/MemoAndAttachment.png') no-repeat right top")
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                    ' Only a non-null, non-empty entry ID is checked against AP. A linked entry
                    ' makes this day's hours box read-only further down, whatever the other rules
                    ' decide.
                    If Not IsDBNull(fo_DataRow.Row("TEID" & i)) Then
                        If fo_DataRow.Row("TEID" & i) <> String.Empty Then
                            Dim fs_GUID As String = CStr(fo_DataRow.Row("TEID" & i))
                            fs_ErrMsg = ""
                            fb_TELinkedToAP = gf_TEELLinkedToAP(fs_GUID, fs_ErrMsg)
                        End If
                    End If

                    If Session("giTEAllowDelete") <> False Then
                        If Session("giTEAllowUpdate") <> True Then
                            If Session("giTEAllowDelete") <> True Then
                                If Session("giTEAllowUpdate") <> False Then
                                    If Session("giTEAllowDelete") = False Or Session("giTEAllowUpdate") = False Then
                                        If fo_DataRow.Row("H" & i) & "" <> "" Then
                                            fb_ReadOnlyProjCodeTE = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Blank hours add nothing. For example, H0 = 2.5 and H3 = 4 give a row total
                    ' of 6.5, and 2.5 and 4 are also added into the running totals of columns 0
                    ' and 3.
                    If (fo_DataRow.Row("H" & i) & "") <> "" Then
                        fd_RowTotal = fd_RowTotal + CDec(fo_DataRow.Row("H" & i))

                        ' fb_ColumnTotals is a page field, not a local variable, so each data row
                        ' bound adds to the same seven sums.
                        fb_ColumnTotals(i) = fb_ColumnTotals(i) + Convert.ToDouble(CDec(fo_DataRow.Row("H" & i)))
                    End If

                    fs_TEPosted = ""
                    ' Here True means posting does not block the edit. It turns False only when
                    ' the entry is posted ("-1") and posted edits are not allowed.
                    fb_Posted = True
                    If Not IsDBNull(fo_DataRow.Row("TEPosted" & i)) Then
                        fs_TEPosted = fo_DataRow.Row("TEPosted" & i) & ""
                        If Session("gi_TEAllowPostedEdit") = False And fs_TEPosted = "-1" Then
                            fb_ReadOnlyProjCodeTE = True
                            fb_Posted = False
                            ' The letter passed to SimpleTEOnFocus marks why the day is locked.
                            ' AttributeCollection.Add replaces an existing key, so a later onfocus
                            ' set in this same iteration wins.
                            CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'P');")
                        End If
                    End If

                    Dim fs_Status2 As String = ""

                    ' Like fb_Posted, True means approval does not block the edit. Statuses "1"
                    ' and "3" set it False unless editing submitted entries is allowed.
                    Dim fb_HourStatus As Boolean = True

                    If Not IsDBNull(fo_DataRow.Row("ApprovalStatus" & i)) Then
                        fs_Status2 = fo_DataRow.Row("ApprovalStatus" & i) & ""

                        If fs_Status2 = "1" OrElse fs_Status2 = "3" Then
                            If Session("giAllowEditSubmittedTE") = False Then
                                fb_ReadOnlyProjCodeTE = True
                                fb_HourStatus = False
                                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'P');")
                            End If
                        End If
                    End If

                    fs_Status = ""
                    If Not IsDBNull(fo_DataRow.Row("TEBillStatus" & i)) Then
                        fs_Status = fo_DataRow.Row("TEBillStatus" & i) & ""
                        ' Bill status "L" locks the hours and the project ID and name for the
                        ' whole row, through fb_RowBillLocked.
                        If fs_Status = "L" Then
                            fb_ReadOnlyProjCodeTE = True
                            CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'L');")
                            fb_RowBillLocked = True
                            CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                            CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                        Else
                            ' Statuses "B" and "P" lock the day only when billed edits are not
                            ' allowed; otherwise the cases below decide.
                            If Session("gi_TEAllowBilledEdit") = False And (fs_Status = "B" Or fs_Status = "P") Then
                                fb_ReadOnlyProjCodeTE = True
                                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'P');")
                            Else
                                ' An existing entry with memos turned off gets the 'M' focus flag.
                                ' This branch does not itself lock the hours.
                                If fo_DataRow.Row("TEID" & i) <> "" AndAlso Session("giTEAllowMemo") = False Then
                                    CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'M');")
                                Else
                                    ' The entry is already known to be posted-locked here. The
                                    ' extra status test only adds a lock for statuses other than
                                    ' blank, "P" and "B", and the focus attribute set earlier
                                    ' stays in place.
                                    If fb_Posted = False Then
                                        If fs_Status <> "" And fs_Status <> "P" And fs_Status <> "B" Then
                                            fb_ReadOnlyProjCodeTE = True
                                        End If
                                    Else
                                        If fb_HourStatus = False Then
                                            fb_ReadOnlyProjCodeTE = True
                                        Else
                                            ' Project ID and name become editable again only
                                            ' outside DCAA and self-editing mode, and only if no
                                            ' earlier day in this row was bill-locked.
                                            If ViewState("DCAA_Compliant") = False AndAlso Session("giTE_SelfEditingOnly") = False AndAlso fb_RowBillLocked = False Then
                                                CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = False
                                                CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = False
                                            End If
                                            CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' A null bill status skips all bill-based locking and gives the plain
                        ' focus handler.
                        CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                    End If


                    ' Text colour depends on the billable flag and the bill status. A non-billable
                    ' ("0") entry shows the billed colour only for status "P". Billable or null
                    ' entries show default for "N" or blank, locked for "L", and billed for any
                    ' other status.
                    If Not IsDBNull(fo_DataRow.Row("TEBill" & i)) Then
                        If fo_DataRow.Row("TEBill" & i) = "0" Then
                            If fs_Status = "P" Then
                                CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                            Else
                                CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                            End If
                        Else
                            If fs_Status = "N" OrElse fs_Status = "" Then
                                CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                            Else
                                If fs_Status = "L" Then
                                    CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_LockedGridRowTextColor
                                Else
                                    CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                                End If
                            End If
                        End If
                    Else
                        If fs_Status = "N" OrElse fs_Status = "" Then
                            CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                        Else
                            If fs_Status = "L" Then
                                CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_LockedGridRowTextColor
                            Else
                                CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                            End If
                        End If
                    End If

                    '************Even if the T&E record has been Approved or submitted, go see if there are other reasons to lock the row

                    If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
                        ' This second pass replaces the per-day lock with its own result, ending
                        ' with an explicit False. In these modes the lock depends only on the
                        ' owner check, billed status, posting, approval and "L", whatever was set
                        ' above.
                        If Session("gs_UserID").ToString.ToUpper <> txtEmpProj.Text.Trim.ToUpper And txtEmpProj.Text.Trim.ToUpper <> "" Then
                            fb_ReadOnlyProjCodeTE = True
                        Else
                            If Session("gi_TEAllowBilledEdit") = False And (fs_Status = "B" Or fs_Status = "P") Then
                                fb_ReadOnlyProjCodeTE = True
                                ' Disables the page-level attach link for the whole page as soon
                                ' as any bound day is billed and billed edits are not allowed.
                                lnkAttachFiles.Enabled = False
                            Else
                                If fb_Posted = False OrElse fb_HourStatus = False OrElse fs_Status = "L" Then
                                    fb_ReadOnlyProjCodeTE = True
                                Else
                                    fb_ReadOnlyProjCodeTE = False
                                End If
                            End If
                        End If
                    End If

                    If Not IsDBNull(fo_DataRow.Row("TEID" & i)) Then
                        ''***************  Highlight the rows changed during insert, delete, or update
                        ''***************  ---> second part of procedure in ((InsertRows,DeleteRows, And UpdateRows))

                        If fo_DataRow.Row("TEID" & i) = "" Then
                            ' Hours that have no entry ID yet are unsaved, and get a PapayaWhip
                            ' background.
                            If (fo_DataRow.Row("H" & i) & "") <> "" Then
                                CType(e.Row.FindControl("H" & i), TextBox).BackColor = Color.PapayaWhip
                            End If
                        End If

                        ' The five lists are checked in order and each match overwrites border and
                        ' tooltip. An ID found in more than one list shows the last match, for
                        ' example "not updated" over "saved".
                        If fo_DataRow.Row("TEID" & i) <> "" Then
                            If fs_InsertedGUIDArray.Contains(fo_DataRow.Row("TEID" & i) & "") Then
                                CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Blue
                                CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                            End If
                            If fs_deletedGUIDArray.Contains(fo_DataRow.Row("TEID" & i) & "") Then
                                CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Red
                                CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was deleted Successfully!"
                            End If
                            If fs_notdeletedGUIDArray.Contains(fo_DataRow.Row("TEID" & i) & "") Then
                                CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Red
                                CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This entry was not deleted!"
                            End If
                            If fs_updatedGUIDArray.Contains(fo_DataRow.Row("TEID" & i) & "") Then
                                CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Blue
                                CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                            End If
                            ' A failed update is the only case that also changes the background,
                            ' to DarkKhaki, so it stands out from failed deletes, which share the
                            ' red border.
                            If fs_notupdatedGUIDArray.Contains(fo_DataRow.Row("TEID" & i) & "") Then
                                CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Color.Red
                                CType(e.Row.FindControl("H" & i), TextBox).BackColor = Color.DarkKhaki
                                CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not updated!"
                            End If
                        End If
                    End If
                Else
                    CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                End If

                ' The AP link and the per-day lock can each make the hours box read-only. Neither
                ' path turns ReadOnly back off, so a box the markup makes read-only stays that
                ' way.
                If fb_TELinkedToAP = True Then
                    CType(e.Row.FindControl("H" & i), TextBox).ReadOnly = True
                End If

                If fb_ReadOnlyProjCodeTE = True Then
                    CType(e.Row.FindControl("H" & i), TextBox).ReadOnly = True
                End If

                ' Both flags are cleared so the next day starts unlocked. fb_RowBillLocked is
                ' deliberately kept.
                fb_TELinkedToAP = False
                fb_ReadOnlyProjCodeTE = False
            Next i

            If Not e.Row.DataItem Is Nothing Then
                Dim fo_DataRow As DataRowView = e.Row.DataItem

                ' The row total is written back into the bound data row as text with two decimals,
                ' for example 6.5 becomes "6.50".
                fo_DataRow.Row("RowTotal") = FormatNumber(fd_RowTotal, 2)
                For x = 0 To 6
                    ' Footer text for columns 4..10 is rewritten on every data row from the
                    ' running sums, so the footer reflects all rows bound so far. After the last
                    ' row it holds the full column totals.
                    gridTESimple.Columns(x + 4).FooterText = FormatNumber(fb_ColumnTotals(x), 2)
                    fd_GridTotal = fd_GridTotal + CDec(fb_ColumnTotals(x))
                Next x

                ' fd_GridTotal is local and starts at zero on each call, so it is exactly the sum
                ' of the seven column totals. For example, 8 + 8 and five zeros give "16.00" in
                ' column 11.
                gridTESimple.Columns(11).FooterText = FormatNumber(fd_GridTotal, 2)
            End If

        End If
    End Sub
#End Region


End Class
