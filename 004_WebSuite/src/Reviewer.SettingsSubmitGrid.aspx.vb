Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Drawing

' The reviewer's own filter settings, ID lists and linked-file images. The page shares these
' with the Project Center's time and expense review, whose copies they follow; this page keeps its
' filters under its own session names (TERevViewBy, TERevEmpFrom, ...), the ones its load reads.
Partial Public Class Reviewer
    Inherits BasePage
    ''' <summary>
    ''' Holds one growing ID list per record type and action, keyed as the type, a bar and the
    ''' approval type's integer value, so "Time" and "Expense" lists for the same action stay apart.
    ''' Because it is an instance field, each request's page starts with no lists.
    ''' </summary>
    Private ReadOnly fd_SelectedIDs As New Dictionary(Of String, String)

    ''' <summary>
    ''' Builds the ID list for one record type ("Time" or "Expense") and action, one selected ID
    ''' per call: each call appends to this page instance's list for that pair and returns the
    ''' whole list, which always ends with a comma. Non-JET example: two calls with "A" then "B"
    ''' return "'{A}','{B}',"; under JET the same calls return "{guid {A}},{guid {B}},".
    ''' </summary>
    Private Function ff_getSelectedTEID(ByVal ls_SelectedList As String, ByVal strType As String, ByVal approvalType As ApprovalTypes) As String
        Dim ls_Key As String = strType & "|" & CInt(approvalType)
        Dim ls_List As String = ""
        ' When the pair has no list yet, TryGetValue sets ls_List to Nothing, which VB's &= treats
        ' as an empty string, so the first call for a pair starts a fresh list.
        fd_SelectedIDs.TryGetValue(ls_Key, ls_List)
        ' UCase makes the provider check case-insensitive, so "jet" and "Jet" also take the braced
        ' guid form.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_List &= "{guid {" & ls_SelectedList & "}},"
        Else
            ls_List &= "'{" & ls_SelectedList & "}',"
        End If
        ' Storing the extended list back is what lets the next call for the same pair append to it
        ' rather than start over.
        fd_SelectedIDs(ls_Key) = ls_List
        Return ls_List
    End Function

    Private Sub fp_GetReviewerSettings()

        ' Reads back the index that ddRows_SelectedIndexChanged writes under the same setting name
        ' and upper-cased user ID, so the row count chosen earlier is restored.
        Me.ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_REVIEWER", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)

    End Sub
    ''' <summary>
    ''' Saves the filters to session and to the user's "TEREV_Setting" record as one comma-separated
    ''' string. Field order is the stored format.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            ' View-by and both employee bounds are written to session before the date conversions,
            ' so they stay set even when a bad date ends the Try early.
            Session("TERevViewBy") = cmbViewBy.SelectedIndex
            Session("TERevEmpFrom") = txtFrom.Text.Trim
            Session("TERevEmpTo") = txtTo.Text.Trim
            ' CDate throws on an unparsable date. The Catch then drops the error and nothing is
            ' written, although view-by and the employee range are already in session.
            Session("TERevDateFrom") = (gf_ConvertDateToString(CDate(txtDateFrom.Text).Day, CDate(txtDateFrom.Text).Month, CDate(txtDateFrom.Text).Year))
            ' Both dates are rebuilt from their day, month and year parts through
            ' gf_ConvertDateToString, so the stored form comes from that helper rather than from
            ' the text box as typed.
            Session("TERevDateTo") = (gf_ConvertDateToString(CDate(txtDateTo.Text).Day, CDate(txtDateTo.Text).Month, CDate(txtDateTo.Text).Year))
            ' Upper-casing matches the user name that fp_GetLastUserInfo reads the record under,
            ' so the save and the load find the same record.
            Dim ls_UserId As String = Session("gs_UserID").ToUpper
            Dim ls_Setting As String
            ' Fields 0 to 4 are view-by index, employee from, employee to, date from and date to.
            ls_Setting = CInt(Session("TERevViewBy"))
            ls_Setting += "," & Session("TERevEmpFrom")
            ls_Setting += "," & Session("TERevEmpTo")
            ls_Setting += "," & Session("TERevDateFrom")
            ls_Setting += "," & Session("TERevDateTo")

            ' Leaves field 5 empty. The ten checkbox flags that follow store True as -1 and False
            ' as 0.
            ls_Setting += ","

            ' fp_GetLastUserInfo reads these ten flags back from fields 6 to 15 with CBool, which
            ' turns "-1" into True and "0" into False, so their order here must match that list.
            ls_Setting += "," & CInt(chkApprovedOnly.Checked)
            ls_Setting += "," & CInt(chkUnApprovedOnly.Checked)
            ls_Setting += "," & CInt(chkSubmittedOnly.Checked)
            ls_Setting += "," & CInt(chkUnSubmittedOnly.Checked)
            ls_Setting += "," & CInt(chkBilledOnly.Checked)
            ls_Setting += "," & CInt(chkUnBilledOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowBillableOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowNonBillableOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowTEntryOnly.Checked)
            ls_Setting += "," & CInt(Chck_ShowExpenseEntryOnly.Checked)

            ' Views 3, 4 and 6 each add six fields. The From/To combo indexes go in their own pair
            ' and -1 fills the rest. Example: view 3, From 2, To 5 appends ",2,5,-1,-1,-1,-1". Any
            ' other view adds no fields here.
            If cmbViewBy.SelectedIndex = 3 Then
                ls_Setting += "," & cmbFrom.SelectedIndex
                ls_Setting += "," & cmbTo.SelectedIndex
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
            End If

            ' Example: view 4 with From 1 and To 3 appends ",-1,-1,1,3,-1,-1", so fields 18 and 19
            ' hold 1 and 3, which is where fp_GetLastUserInfo looks for view 4. View 3 uses fields
            ' 16 and 17 and view 6 uses fields 20 and 21.
            If cmbViewBy.SelectedIndex = 4 Then
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & cmbFrom.SelectedIndex
                ls_Setting += "," & cmbTo.SelectedIndex
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
            End If

            If cmbViewBy.SelectedIndex = 6 Then
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & CInt(-1)
                ls_Setting += "," & cmbFrom.SelectedIndex
                ls_Setting += "," & cmbTo.SelectedIndex
            End If


            ' The whole string is written in one call, so either all fields are saved or, when an
            ' earlier step throws, none are.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TEREV_Setting", ls_Setting, True, ls_UserId)

        Catch ex As Exception

        End Try


    End Sub

    Private Sub fp_GetLastUserInfo()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''Function added for getting and if exist then fill the last user info/values   ''''''
        '''''saved on db level for the Time Expense review filters   ''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        On Error Resume Next
        Dim lsTemp As String = ""
        Dim sUserSettings() As String
        Dim ldTemp As Date
        Dim ls_User_Sett_Name As String


        'Check if setting already saved
        ls_User_Sett_Name = UCase(Session("gs_UserID"))

        ' The user name is upper-cased in the same way as in fp_SaveDisplaySettings, so this reads
        ' the record that method writes.
        lsTemp = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TEREV_Setting", "0", True, ls_User_Sett_Name)

        sUserSettings = Split(lsTemp, ",")
        ' UBound above 1 means at least three fields. A value with no commas gives UBound 0 and
        ' leaves every control as it was.
        If UBound(sUserSettings) > 1 Then
            Session("TERevViewBy") = sUserSettings(0)
            ' The stored text is converted implicitly to the integer index. With On Error Resume
            ' Next, a failed conversion skips only this assignment.
            cmbViewBy.SelectedIndex = Session("TERevViewBy")
            Session("TERevEmpFrom") = sUserSettings(1)
            txtFrom.Text = Session("TERevEmpFrom")
            Session("TERevEmpTo") = sUserSettings(2)
            txtTo.Text = Session("TERevEmpTo")
            Session("TERevDateFrom") = sUserSettings(3)
            ' The date text is turned into a Date and back into text, so the box shows it in the
            ' server's current date format rather than as stored.
            ldTemp = Session("TERevDateFrom")
            txtDateFrom.Text = ldTemp
            Session("TERevDateTo") = sUserSettings(4)
            ldTemp = Session("TERevDateTo")
            txtDateTo.Text = ldTemp
            ' Field 5 is skipped because the save leaves it empty. A record with fewer fields
            ' raises index errors here, which On Error Resume Next skips, leaving those checkboxes
            ' unchanged.
            chkApprovedOnly.Checked = CBool(sUserSettings(6))
            chkUnApprovedOnly.Checked = CBool(sUserSettings(7))
            chkSubmittedOnly.Checked = CBool(sUserSettings(8))
            chkUnSubmittedOnly.Checked = CBool(sUserSettings(9))
            chkBilledOnly.Checked = CBool(sUserSettings(10))
            chkUnBilledOnly.Checked = CBool(sUserSettings(11))
            Chck_ShowBillableOnly.Checked = CBool(sUserSettings(12))
            Chck_ShowNonBillableOnly.Checked = CBool(sUserSettings(13))
            Chck_ShowTEntryOnly.Checked = CBool(sUserSettings(14))
            Chck_ShowExpenseEntryOnly.Checked = CBool(sUserSettings(15))

            ' Each view reads the From/To pair from the slots the save reserved for it: 16 and 17
            ' for view 3, 18 and 19 for view 4, and 20 and 21 for view 6.
            If cmbViewBy.SelectedIndex = 3 Then
                cmbFrom.SelectedIndex = sUserSettings(16)
                cmbTo.SelectedIndex = sUserSettings(17)
            End If
            If cmbViewBy.SelectedIndex = 4 Then
                cmbFrom.SelectedIndex = sUserSettings(18)
                cmbTo.SelectedIndex = sUserSettings(19)
            End If
            If cmbViewBy.SelectedIndex = 6 Then
                cmbFrom.SelectedIndex = sUserSettings(20)
                cmbTo.SelectedIndex = sUserSettings(21)
            End If
        End If

    End Sub

    '
    '----Populate Bind_Link Image button for Linked Files col--------------------
    Sub fp_Bind_LinkFileImage()
        Dim i, i_EntryType As Integer
        Dim lstrEntryID As String = ""
        Dim SubDgrdRsrcKit As DataGrid, DgrRowRsrcKit As DataGridItem, imgBtnLinkFiles As WebControls.Image
        Dim str_AppType As String = ""
        Dim v_result As Object
        Dim i_nor As Int32
        Dim dr As DataRow
        Dim XLogoFileName As String = ""
        Dim lstrTmpImgUrl As String = ""
        Dim idr As Integer
        Dim bvis As Boolean

        DgrRowRsrcKit = Nothing
        imgBtnLinkFiles = Nothing
        lstrEntryID = ""

        ' Row i of f_DT is paired with grid item i, and the loop stops once the grid has no item
        ' i, so only as many rows as the grid shows are handled.
        For i = 0 To f_DT.Rows.Count - 1
            Dim imgBtnAddLinkFile As WebControls.Image

            'Get The datagrid Row to be updated
            If grdReviewer.Items.Count = i Then
                Exit For
            End If

            ' A label other than "Time" or "Expense" matches neither case, so i_EntryType and
            ' lstrEntryID keep the values set for the previous row.
            str_AppType = CType(grdReviewer.Items(i).FindControl("LBLType"), Label).Text.Trim

            Select Case str_AppType
                Case "Time"
                    i_EntryType = FileAttachmentEntryType.TimeEntry
                    lstrEntryID = f_DT.Rows(i)("ID").ToString
                    ' A missing ViewState entry is Nothing, which VB treats as equal to False, so
                    ' the classification cell is also blanked, greyed and italicised when the flag
                    ' was never set.
                    If Me.ViewState("gi_TEShowClassification") = False Then
                        grdReviewer.Items(i).Cells(36).ToolTip = "Your security setting prevents you from viewing classification"
                        grdReviewer.Items(i).Cells(36).Text = ""
                        grdReviewer.Items(i).Cells(36).ForeColor = Color.LightGray
                        grdReviewer.Items(i).Cells(36).Font.Italic = True
                    End If
                Case "Expense"
                    i_EntryType = FileAttachmentEntryType.ExpenseLog
                    lstrEntryID = f_DT.Rows(i)("ID").ToString
                    If Me.ViewState("gi_ELShowClassification") = False Then
                        grdReviewer.Items(i).Cells(36).ToolTip = "Your security setting prevents you from viewing classification"
                        grdReviewer.Items(i).Cells(36).Text = ""
                        grdReviewer.Items(i).Cells(36).ForeColor = Color.LightGray
                        grdReviewer.Items(i).Cells(36).Font.Italic = True
                    End If
            End Select

            imgBtnAddLinkFile = grdReviewer.Items(i).FindControl("imgBtnAddLinkFile")
            ' Appending "" turns a database null into an empty string. Only the text "-1" counts
            ' as having links, and any other value, including empty, gets the add image.
            Select Case f_DT.Rows(i)("HasLinkedFiles") & ""
                Case "-1" 'has link
                    If Not imgBtnAddLinkFile Is Nothing Then
                        ' The count is used only in the tooltip, for example "Has (3) Linked
                        ' File(s)". The record ID goes through gf_GetFileLinkedRecordIDFormat so
                        ' that it matches how LinkedRecordID is stored for this entry type.
                        v_result = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(LinkedFileID) FROM LinkedFiles " & _
                                             "WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(CType(i_EntryType, mdlGProc.FileAttachmentEntryType), lstrEntryID) & " and EntryType=" & i_EntryType & ";", Session("cnGlobal"))

                        imgBtnAddLinkFile.ImageUrl = "~/Theme/CustomImages/AttachmentOnly.png"
                        imgBtnAddLinkFile.ToolTip = "Has (" & v_result & ") Linked File(s)"
                        ' Double-clicking opens the attachment page in a new window, with the
                        ' escaped entry ID and the entry type in the query string and the window
                        ' options taken from session. The handler returns false so the image click
                        ' does not post back.
                        imgBtnAddLinkFile.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(lstrEntryID) & "&Type=" & _
                         i_EntryType & "',''," & Session("FileLinkingWindowsOpenParams") & ");Nwnd.focus(); return false;")
                    End If

                Case Else
                    If Not imgBtnAddLinkFile Is Nothing Then
                        imgBtnAddLinkFile.ImageUrl = "~/Theme/CustomImages/AttachmentAdd.png"
                        imgBtnAddLinkFile.ToolTip = "Double click to attach a file"
                        If CType(grdReviewer.Items(i).FindControl("TeEl_ID"), TextBox) IsNot Nothing Then
                            ' Only a row whose TeEl_ID box exists and differs from the all-zero
                            ' GUID gets the double-click handler. Other rows show the add image
                            ' and tooltip, but double-clicking them does nothing.
                            If CType(grdReviewer.Items(i).FindControl("TeEl_ID"), TextBox).Text <> "00000000-0000-0000-0000-000000000000" Then
                                imgBtnAddLinkFile.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(lstrEntryID) & "&Type=" & _
                                i_EntryType & "',''," & Session("FileLinkingWindowsOpenParams") & ");Nwnd.focus(); return false;")
                            End If
                        End If
                    End If
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Each toolbar link only forwards to its routine, so the behaviour lives in those routines.
    ''' </summary>
    Protected Sub lnkApprove_Click(sender As Object, e As EventArgs) Handles lnkApprove.Click
        Call fp_ApproveTEEL()
    End Sub

    Protected Sub lnkUnApprove_Click(sender As Object, e As EventArgs) Handles lnkUnApprove.Click
        Call fp_UnApproveTEEL()
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        Call fp_Refresh()
    End Sub

    Protected Sub lnkSubmit_Click(sender As Object, e As EventArgs) Handles lnkSubmit.Click
        Call fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Collects the IDs of checked rows, split into time and expense, and redirects to the submit
    ''' form. Does nothing when the grid is empty.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False

        If grdReviewer.Items.Count = 0 Then Exit Sub
        ' The previous submission's lists are cleared first, so an early exit when nothing is
        ' checked leaves these keys empty rather than stale.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing


        Dim item As DataGridItem
        Dim chkb As CheckBox
        Dim lb_count As Integer = 0
        Dim lb_count1 As Integer = 0
        ' Sized for the worst case of every row being checked, then trimmed after the loop.
        Dim str_SubmitTime(grdReviewer.Items.Count - 1) As String
        Dim str_SubmitTime2(grdReviewer.Items.Count - 1) As String
        For Each item In grdReviewer.Items
            ' The row checkbox is read as the second control in the first cell.
            chkb = item.Cells(0).Controls(1)
            If chkb.Checked Then
                ' Any row whose type label is not "Time" goes into the expense list.
                If CType(item.FindControl("LBLType"), Label).Text.Trim = "Time" Then
                    ' Column 16 holds the record ID passed on to the submit form.
                    str_SubmitTime(lb_count) = item.Cells(16).Text
                    lb_count += 1
                Else
                    str_SubmitTime2(lb_count1) = item.Cells(16).Text
                    lb_count1 += 1
                End If
            End If
        Next
        ' With no checked rows of a type, this leaves an empty array of length 0, which the check
        ' below relies on.
        ReDim Preserve str_SubmitTime(lb_count - 1)
        ReDim Preserve str_SubmitTime2(lb_count1 - 1)

        If str_SubmitTime.Length < 1 And str_SubmitTime2.Length < 1 Then
            ' The alert is shown through a client script block, and the page stays on the reviewer
            ' without redirecting.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Time & Expense Reviewer','None of the time or expense records have been selected.'); </script>")
            Exit Sub
        End If
        ' Session.Add replaces any existing value under the same key, so these keys hold only this
        ' submission's arrays. Either array may be empty, but not both.
        Session.Add("SubmitTEIDs", str_SubmitTime)
        Session.Add("SubmitELIDs", str_SubmitTime2)
        Session.Add("SubmitFilterOn", False)
        Session.Add("TEReviewer", True)

        Me.MaintainScrollPositionOnPostBack = False
        ' The filters are saved before the redirect, which ends this response, so the reviewer's
        ' current view is stored before leaving the page.
        Call fp_SaveDisplaySettings()

        ' The submitter is looked up only when one employee is chosen (From equals To and is not
        ' blank) and the view is not by the project label. Single quotes are doubled to keep the
        ' ID inside the SQL literal.
        If (cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") And txtFrom.Text.Trim = txtTo.Text.Trim And txtFrom.Text.Trim <> "") Then
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & txtFrom.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
        End If

        ' Redirect ends this response, so nothing after it runs.
        Response.Redirect("../TimeExpense/SubmitForm.aspx?PSubmit=FrmReveiwer")

    End Sub

    Protected Sub grdReviewer_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemDataBound
        ' blnBilled is never changed, so the ElseIf branch below simply runs when the Billed box
        ' is checked.
        Dim blnBilled As Boolean = True
        Select Case e.Item.ItemType
            Case ListItemType.Header
                ' The header checkbox calls selectAllChk with its own ClientID, the row checkbox
                ' ID "chkSelected", the grid ID and 3.
                If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", _
                                       "javascript:selectAllChk('" & _
                                       (CType(e.Item.FindControl("chkSelectHeader"), CheckBox)).ClientID & _
                                       "','" & "chkSelected" & "','" & "grdReviewer" & "',3)")

                End If

                ' Besides checking every approve box, the approve header also calls the script
                ' that updates each row's hidden approval status field.
                If e.Item.FindControl("chkSelectHeaderApprove") IsNot Nothing Then
                    CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).Attributes.Add("onclick", _
                                "javascript:selectAllChk('" & _
                                (CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox)).ClientID & _
                                "','" & "chkApproved" & "','" & "grdReviewer" & "',3);" & _
                                "fp_setRowHdnApprovalStatus_OnSelectAll('" & (CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox)).ClientID & "','" & "chkApproved" & "','" & "grdReviewer" & "',3,'HdnApprovalSatus');")
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem

                Dim chkSelectFromApproved As CheckBox = DirectCast(e.Item.FindControl("chkApproved"), CheckBox)
                ' The checkbox's server-side state at bind time is passed as the text "True" or
                ' "False", so the client handler receives the row's original approval state.
                chkSelectFromApproved.Attributes.Add("onclick", "javascript:return fp_setRowHdnApprovalStatus_OnCheckChange(this,'" & chkSelectFromApproved.Checked & "')")

                If CType(e.Item.FindControl("LBLType"), Label).Text = "Time" Then
                    ' Hours add up only for Time rows and units only for Expense rows. The footer
                    ' shows TotHrsTE as the hours total and TotUnitsEL as the units total. The
                    ' label text is converted implicitly.
                    TotHrsTE = TotHrsTE + CType(e.Item.FindControl("lblHrs"), Label).Text
                    If CBool(Session("giTEAllowMemo")) Then
                        ' The memo link gets true or false from the matching allow-memo session
                        ' flag, along with the text of cell 3 for this row.
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" & e.Item.Cells(3).Text & "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" & e.Item.Cells(3).Text & "')")
                    End If


                ElseIf CType(e.Item.FindControl("LBLType"), Label).Text = "Expense" Then
                    TotUnitsEL = TotUnitsEL + CType(e.Item.FindControl("lblHrs"), Label).Text
                    If CBool(Session("giELAllowMemo")) Then
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" & e.Item.Cells(3).Text & "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" & e.Item.Cells(3).Text & "')")
                    End If


                End If


                ' Any failure in this block, such as a label that cannot be parsed, skips the rest
                ' of the row's totals and its billed colouring, because the Catch swallows the
                ' error.
                Try
                    CType(e.Item.FindControl("LblCostRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblCostRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblBillRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblBillRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblChrgAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblChrgAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    CType(e.Item.FindControl("lblCostAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("lblCostAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    ' The rates and amounts added below are read back from the labels after
                    ' FormatCurrency has rewritten them above.
                    totHrs = totHrs + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("lblHrs"), Label).Text))
                    totCostRate = totCostRate + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblCostRate"), Label).Text))
                    totBillRate = totBillRate + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblBillRate"), Label).Text))
                    totCHargeAmnt = totCHargeAmnt + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblChrgAmount"), Label).Text))
                    totCostAmnt = totCostAmnt + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblCostAmount"), Label).Text))

                    totwud = totwud + gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("Lblwud"), Label).Text))

                    With e
                        Dim billedChecked As Boolean = CType(.Item.FindControl("chkBilled"), CheckBox).Checked

                        Dim strInfo As String = .Item.Cells(15).Text & ""

                        ' An empty billing code counts as "N", so a blank cell falls to the
                        ' non-billed branches.
                        If strInfo = "" Then
                            strInfo = "N"
                        End If

                        ' Example: an unchecked row with code "P" gets the billed colour and "Y".
                        ' An unchecked row with code "X" gets the non-billable colour and "N". A
                        ' checked row with code "X" gets "N" with the default colour instead.
                        If billedChecked = False Then
                            Select Case strInfo
                                Case "B", "P"
                                    .Item.ForeColor = gColor_BilledGridRowTextColor
                                    .Item.Cells(15).Text = "Y"
                                Case Else
                                    .Item.ForeColor = gColor_NonBillableGridRowTextColor
                                    .Item.Cells(15).Text = "N"
                            End Select
                        ElseIf billedChecked = blnBilled Then


                            Select Case strInfo
                                Case "B", "P"
                                    .Item.ForeColor = gColor_BilledGridRowTextColor
                                    .Item.Cells(15).Text = "Y"
                                Case Else
                                    .Item.Cells(15).Text = "N"

                                    .Item.ForeColor = gColor_DefaultGridRowTextColor
                            End Select
                        End If
                    End With
                Catch ex As Exception
                    'do nothing
                End Try


            Case ListItemType.Footer
                With CType(e.Item.FindControl("lblTotHrs"), Label)
                    ' The hours footer shows only the Time-row hours, unformatted, prefixed
                    ' "Hrs=".
                    .Text = "Hrs=" & CStr(TotHrsTE)
                End With
                With CType(e.Item.FindControl("LblTotCostRate"), Label)
                    .Text = FormatCurrency(totCostRate, gs_DecimalPlacesForRates)
                End With
                With CType(e.Item.FindControl("LblTotBillRate"), Label)
                    .Text = FormatCurrency(totBillRate, gs_DecimalPlacesForRates)
                End With
                With CType(e.Item.FindControl("LblTotChrgAmount"), Label)
                    .Text = FormatCurrency(totCHargeAmnt, gs_DecimalPlacesForAmounts)
                End With
                With CType(e.Item.FindControl("LblTotCostAmount"), Label)
                    .Text = FormatCurrency(totCostAmnt, gs_DecimalPlacesForAmounts)
                End With
                With CType(e.Item.FindControl("LblTotUnits"), Label)
                    ' Units use their own decimal setting and FormatNumber rather than a currency
                    ' format.
                    .Text = FormatNumber(TotUnitsEL, gs_DecimalPlacesForUnits)
                End With
        End Select
    End Sub

    Private Sub grdReviewer_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdReviewer.PageIndexChanged

        Try
            ' The new page index must be set before repopulating, because
            ' fp_PopulateTEReviewerGrid is passed CurrentPageIndex. Any error is swallowed and the
            ' grid stays as it was.
            grdReviewer.CurrentPageIndex = e.NewPageIndex
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            ' Clearing the selection keeps a row highlight from carrying over to a different
            ' record on the new page.
            grdReviewer.SelectedIndex = -1
        Catch Exc As Exception
        End Try
    End Sub

    Private Sub grdReviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdReviewer.SortCommand
        Try
            'set sort field
            If Not IsNothing(ViewState("SortExpression")) And ViewState("SortExpression") = "Approved" Then
                fs_sortField = ViewState("SortExpression")
            Else
                fs_sortField = e.SortExpression
            End If

            ' The grid is rebuilt on the current page with the new sort field, so the sort takes
            ' effect without changing pages.
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)

            grdReviewer.SelectedIndex = -1

            txtFrom.Focus()

        Catch Exc As Exception
        End Try
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Dim cn As OleDbConnection

        cn = Session("cnGlobal")

        ' The index is stored as text under the same setting name that fp_GetReviewerSettings
        ' reads, so the choice persists for this user.
        gf_WriteSettings(cn, "NUMBER_OF_ROWS_REVIEWER", CStr(ddRows.SelectedIndex), True, UCase(Session("gs_UserID")))

        grdReviewer.SelectedIndex = -1
        ' The grid is reloaded from page 0, because the old page index may not exist with the new
        ' page size.
        fp_PopulateTEReviewerGrid(0, False)
    End Sub
End Class
