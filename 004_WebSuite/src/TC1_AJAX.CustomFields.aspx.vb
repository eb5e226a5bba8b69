' Handles the custom-field and edit-mode parts of a time-entry page. It checks custom text boxes
' against type names, and loads the captions and types of six custom fields from the CustomLabel
' table into labels and session. It also opens a file-attachment popup through a registered client
' script, and switches the page between a list view and an edit view by showing and hiding
' controls. The loader keeps each field's cFieldType in session under the OtherNTypeAct keys. The
' validator takes a parallel array of type names and matches them against NUMERIC, DATE and
' CURRENCY. Both the validator and the popup routine write the focus key gs_TC1FocusID.
#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web.Configuration.WebConfigurationManager
Imports WebSuite.SharedFunctions
Imports WebSuite.APPCODE.Helper

#End Region

Partial Class TC1_AJAX
     Inherits System.Web.UI.Page

#Region "Page Variables"
#End Region

#Region "Validate Entries"

    ''' <summary>
    ''' Bad entries are cleared rather than reported, and the method still returns True, so the
    ''' caller sees a failure only as an emptied box and a changed focus key. txtOther and othertype
    ''' are parallel arrays. If othertype is shorter, or an element is Nothing, the exception is
    ''' swallowed and the function ends with the Boolean default False.
    ''' </summary>
    Private Function fp_ValidateActivity_CustomFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean

        Try
            '******************************************************************************************
            ' Procedure:        fp_ValidateActivity_CustomFields
            ' Description:      Validate custom field entry on Activity screen
            ' Created:          22/June/06, v8.1
            '******************************************************************************************

            'Check for valid dates or numeric input . . . 
            Dim iEvalLoop As Short
            ' The loop counter is a Short, so the loop works for up to 32767 boxes.
            For iEvalLoop = 0 To txtOther.Length - 1
                ' Blank or whitespace-only entries are skipped, so an empty custom field always
                ' passes.
                If txtOther(iEvalLoop).Text.Trim <> "" Then
                    ' ToUpper makes the type match case-insensitive. A type other than the three
                    ' below leaves the text unchecked and unchanged.
                    Select Case othertype(iEvalLoop).ToUpper
                        Case ("NUMERIC")
                            If Not IsNumeric(txtOther(iEvalLoop).Text.Trim) Then
                                txtOther(iEvalLoop).Text = ""
                                ' Stores the client ID of the field that failed so the page can
                                ' focus it. If several fields fail, the last one checked wins.
                                Session("gs_TC1FocusID") = txtOther(iEvalLoop).ClientID
                            End If
                            Exit Select
                        Case ("DATE")
                            ' IsDate accepts any text Visual Basic can convert to a date under the
                            ' current culture.
                            If Not IsDate(txtOther(iEvalLoop).Text.Trim) Then
                                txtOther(iEvalLoop).Text = ""
                                Session("gs_TC1FocusID") = txtOther(iEvalLoop).ClientID
                            End If
                            Exit Select
                        Case ("CURRENCY")
                            'Can either be numeric or currency . . .
                            Try
                                ' Currency style accepts currency symbols, group separators and
                                ' parentheses for negatives. For example, "$1,234.5" under an
                                ' en-US culture parses to 1234.5 and is first written back as
                                ' "1234.5".
                                txtOther(iEvalLoop).Text = Convert.ToString(Double.Parse(txtOther(iEvalLoop).Text.Trim, System.Globalization.NumberStyles.Currency))
                                ' The normalised number is then re-rendered with the Visual Basic
                                ' named format "Currency".
                                txtOther(iEvalLoop).Text = Format(txtOther(iEvalLoop).Text.Trim, "Currency")
                            Catch ex As Exception
                                ' Any parse or format exception, such as letters or an
                                ' out-of-range value, clears the box the same way as the other
                                ' types.
                                txtOther(iEvalLoop).Text = ""
                                Session("gs_TC1FocusID") = txtOther(iEvalLoop).ClientID
                            End Try
                            Exit Select
                    End Select
                End If
            Next iEvalLoop
            Return True

        Catch ex As Exception
        End Try

    End Function

#End Region

#Region "Local/Private subs"
    ''' <summary>
    ''' Runs in two stages. First it applies project, employee, activity, tax, hours and comp-time
    ''' captions to grid headers and labels. Then it reads every Time Entry row of CustomLabel to
    ''' caption the six custom fields and keep their types in session. Errors are swallowed, so the
    ''' controls keep whatever was applied before the failure.
    ''' </summary>
    Private Sub fp_GetCustomLabelAndTypes_CustomFields()
        'sets Time Entry Screen Label text values from the DB
        Dim rdoDataReader As IDataReader = Nothing
        Dim strSql, strCusVal As String
        strSql = String.Empty

        ' Clears the six type keys first, so a field with no CustomLabel row has an empty type and
        ' not one left from an earlier load.
        Session("Other1TypeAct") = "" : Session("Other2TypeAct") = "" : Session("Other3TypeAct") = "" : Session("Other4TypeAct") = "" : Session("Other5TypeAct") = "" : Session("Other6TypeAct") = ""
        ' B-Hrs stays empty unless a Time Entry B-Hrs caption is configured further down.
        Session("B-Hrs") = "" 'resest the session B-Hrs variable

        'Project and Employee Labels . . .
        If Session("gs_Project_CusLabels_0") = "" Then
            ' Fills in default captions when none are stored, so the header renames below always
            ' get a non-empty name.
            Session("gs_Project_CusLabels_0") = "Project"
        End If
        If Session("gs_Employee_CusLabels_0") = "" Then
            Session("gs_Employee_CusLabels_0") = "Employee"
        End If
        Dim column = GetColumnByHeaderText(gridTE, "Project")
        If Not column Is Nothing Then GetColumnByHeaderText(gridTE, "Project").HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project", Session("gs_Project_CusLabels_0"))
        Dim column1 = GetColumnByHeaderText(gridTE, "Employee")
        If Not column1 Is Nothing Then GetColumnByHeaderText(gridTE, "Employee").HeaderText = IIf(Session("gs_Employee_CusLabels_0") = "", "Employee", Session("gs_Employee_CusLabels_0"))

        ' TE Lables . . . (grid column header is also changed for Act Caption Change)
        Dim column2 = GetColumnByHeaderText(gridTE, "Activity")
        ' Takes the activity caption straight from session, with no default applied here.
        If Not column2 Is Nothing Then GetColumnByHeaderText(gridTE, "Activity").HeaderText = Session("Activity_CustomLabel")

        Dim column3 = GetColumnByHeaderText(gridTE, "Project Name")
        ' Derived from the project caption. For example, a stored caption of "Job" gives the
        ' header "Job Name".
        If Not column3 Is Nothing Then GetColumnByHeaderText(gridTE, "Project Name").HeaderText = Session("gs_Project_CusLabels_0") & " Name"


        ' TE Lables . . . 
        strCusVal = "" : strCusVal = mdlGProc.gf_GetSingleCustomLabelSetting("Activity Code", "Tax1", _
                                                       "cFieldCaption", "")
        ' An empty setting leaves the label's existing text. A found caption gets " :" appended,
        ' so "VAT" shows as "VAT :".
        If strCusVal <> "" Then
            lblTETax1.Text = strCusVal & " :"
        End If

        strCusVal = mdlGProc.gf_GetSingleCustomLabelSetting("Activity Code", "Tax2", _
                                                       "cFieldCaption", "")
        If strCusVal <> "" Then
            lblTETax2.Text = strCusVal & " :"
        End If

        strCusVal = mdlGProc.gf_GetSingleCustomLabelSetting("Activity Code", "Tax3", _
                                                       "cFieldCaption", "")
        If strCusVal <> "" Then
            lblTETax3.Text = strCusVal & " :"
        End If

        strCusVal = mdlGProc.gf_GetSingleCustomLabelSetting("Time Entry", "B-Hrs", _
                                                       "cFieldCaption", "")
        If strCusVal <> "" Then
            lblTEHours.Text = strCusVal & " :"
            ' Stores the hours caption in session only when one is configured.
            Session("B-Hrs") = strCusVal
        End If

        strCusVal = mdlGProc.gf_GetSingleCustomLabelSetting("Time Entry", "C-Time", _
                                                       "cFieldCaption", "")
        If strCusVal <> "" Then
            chkComp.Text = strCusVal
        End If

        ' Fetches all custom-label rows for the Time Entry table. Rows are told apart by
        ' cFieldName in the loop below.
        strSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Time Entry'"

        Try
            ' Runs the query over the connection held in Session("cnGlobal").
            rdoDataReader = mdlGDataAccess.gf_ExecuteReader(strSql, Session("cnGlobal"))

            Do While rdoDataReader.Read = True
                ' The field name is matched case-insensitively, and rows other than OTHER1 to
                ' OTHER6 are ignored. A null cFieldName makes CStr throw, which ends the loop
                ' early through the Catch below.
                Select Case CStr(rdoDataReader("cFieldName")).ToUpper
                    Case "OTHER1"
                        ' Act_CustomLabel_Other1 is written only for a non-null caption, so a null
                        ' caption keeps any value stored earlier in the session.
                        If Not IsDBNull(rdoDataReader("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other1") = rdoDataReader("cFieldCaption")
                        End If

                        ' DBNull.ToString gives an empty string, so a null caption and an empty
                        ' caption both fall back to "Custom 1:".
                        If rdoDataReader("cFieldCaption").ToString <> "" Then
                            lblOther1.Text = rdoDataReader("cFieldCaption") & ":"
                        Else
                            lblOther1.Text = "Custom 1:"
                        End If
                        ' The caption key takes the raw column value, which can be DBNull. The
                        ' type key appends "" so a null type becomes an empty string.
                        Session("Other1CaptionAct") = rdoDataReader("cFieldCaption")
                        Session("Other1TypeAct") = rdoDataReader("cFieldType") & ""
                    ' OTHER2 to OTHER6 repeat the OTHER1 steps with their own labels, default
                    ' texts and session keys.
                    Case "OTHER2"
                        If Not IsDBNull(rdoDataReader("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other2") = rdoDataReader("cFieldCaption")
                        End If

                        If rdoDataReader("cFieldCaption").ToString <> "" Then
                            lblOther2.Text = rdoDataReader("cFieldCaption") & ":"
                        Else
                            lblOther2.Text = "Custom 2:"
                        End If
                        Session("Other2CaptionAct") = rdoDataReader("cFieldCaption")
                        Session("Other2TypeAct") = rdoDataReader("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(rdoDataReader("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other3") = rdoDataReader("cFieldCaption")
                        End If

                        If rdoDataReader("cFieldCaption").ToString <> "" Then
                            lblOther3.Text = rdoDataReader("cFieldCaption") & ":"
                        Else
                            lblOther3.Text = "Custom 3:"
                        End If
                        Session("Other3CaptionAct") = rdoDataReader("cFieldCaption")
                        Session("Other3TypeAct") = rdoDataReader("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(rdoDataReader("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other4") = rdoDataReader("cFieldCaption")
                        End If

                        If rdoDataReader("cFieldCaption").ToString <> "" Then
                            lblOther4.Text = rdoDataReader("cFieldCaption") & ":"
                        Else
                            lblOther4.Text = "Custom 4:"
                        End If
                        Session("Other4CaptionAct") = rdoDataReader("cFieldCaption")
                        Session("Other4TypeAct") = rdoDataReader("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(rdoDataReader("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other5") = rdoDataReader("cFieldCaption")
                        End If

                        If rdoDataReader("cFieldCaption").ToString <> "" Then
                            lblOther5.Text = rdoDataReader("cFieldCaption") & ":"
                        Else
                            lblOther5.Text = "Custom 5:"
                        End If
                        Session("Other5CaptionAct") = rdoDataReader("cFieldCaption")
                        Session("Other5TypeAct") = rdoDataReader("cFieldType") & ""
                    ' If CustomLabel holds more than one row for the same field name, the last row
                    ' read decides that field's caption and type.
                    Case "OTHER6"
                        If Not IsDBNull(rdoDataReader("cFieldCaption")) Then
                            Session("Act_CustomLabel_Other6") = rdoDataReader("cFieldCaption")
                        End If

                        If rdoDataReader("cFieldCaption").ToString <> "" Then
                            lblOther6.Text = rdoDataReader("cFieldCaption") & ":"
                        Else
                            lblOther6.Text = "Custom 6:"
                        End If
                        Session("Other6CaptionAct") = rdoDataReader("cFieldCaption")
                        Session("Other6TypeAct") = rdoDataReader("cFieldType") & ""

                End Select
            Loop
            ' The reader is also closed in Finally, so it is released when an exception cuts the
            ' loop short.
            gp_CloseReader(rdoDataReader)
        Catch ex As Exception
        Finally
            gp_CloseReader(rdoDataReader)
            strSql = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Delegates to fp_AttachFiles, which builds and registers the popup script.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(sender As Object, e As EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    ''' <summary>
    ''' Picks the time-entry ID and its billing status, then emits a script that opens
    ''' FileAttach.aspx in a window named FileAttach. The ID comes from the text box, then the TEID
    ''' query string, then a session GUID. The script is registered only when an ID was found.
    ''' </summary>
    Private Sub fp_AttachFiles()
        ' Puts the "DoNotFocus" value in the focus key, replacing any control ID stored there by
        ' validation.
        Session("gs_TC1FocusID") = "DoNotFocus"
        Dim strID As String = txtTEID.Text.Trim
        Dim strStringSES As StringBuilder
        Dim str_TEBillStatus As String = ""
        If strID = "" Then
            ' A non-empty TEID query value takes priority over the session GUID.
            If Request.QueryString("TEID") IsNot Nothing AndAlso Request.QueryString("TEID") <> String.Empty Then
                strID = Request.QueryString("TEID")
            ElseIf Session("TC1_AJAX_LinkFileGuid") IsNot Nothing Then
                strID = CStr(Session("TC1_AJAX_LinkFileGuid"))
                Dim guidTE As Guid
                ' The database is queried only when the session value parses as a GUID. Otherwise
                ' it is used as the ID, and the billing status stays empty unless a grid row is
                ' selected.
                If Guid.TryParse(strID, guidTE) Then
                    ' The SQL provider gets the braced GUID inside single quotes. Every other
                    ' provider gets the unquoted braced literal.
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            str_TEBillStatus = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT TEBillStatus FROM TimeEntry WHERE TEID =  '{" & strID & "}';", Session("cnGlobal"))
                        Case Else
                            str_TEBillStatus = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT TEBillStatus FROM TimeEntry WHERE TEID = {" & strID & "};", Session("cnGlobal"))
                    End Select
                End If
            End If
        End If
        ' A selected grid row overrides any status read from the database, because its
        ' TEBillStatus cell is read last.
        If gridTE IsNot Nothing AndAlso gridTE.Items.Count > 0 AndAlso gridTE.SelectedIndex <> -1 Then
            With gridTE.SelectedItem.Cells
                ' The column index is looked up by bound-field name, so reordering grid columns
                ' does not change which cell is read.
                str_TEBillStatus = .Item(GetDataGridBoundColumnIndexByName(gridTE, "TEBillStatus")).Text
            End With
        End If
        strStringSES = New StringBuilder
        strStringSES.Append("<script language=javascript> ")
        strStringSES.Append("function openWindow() {")
        ' JavaScriptStringEncode escapes quotes and backslashes so the ID stays inside the
        ' single-quoted URL string.
        strStringSES.Append("var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(strID))
        ' The Type parameter is fixed at 2 for time entries in this call. The billing status is
        ' encoded the same way as the ID.
        strStringSES.Append("&Type=" & 2 & "&Billed=" & System.Web.HttpUtility.JavaScriptStringEncode(str_TEBillStatus) & "'")
        strStringSES.Append(",'FileAttach',")
        ' Window features come from session and are inserted as raw script text for the third
        ' window.open argument.
        strStringSES.Append("" & "" & Session("FileLinkingWindowsOpenParams") & ");")
        strStringSES.Append("Wnd.focus();")
        strStringSES.Append("return false;")
        strStringSES.Append("}")
        ' The function is defined and then called at once, so the popup opens as soon as the block
        ' runs on the client.
        strStringSES.Append("openWindow();")
        strStringSES.Append("</script>")
        ' The "MyWin" key means only one such block is registered per page type and request.
        If strID <> "" Then ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", strStringSES.ToString)
    End Sub

    ''' <summary>
    ''' True switches to the list view, which shows the selection panel, the grid, quick entry and
    ''' list links. False switches to the edit view, which shows pnlEdit with save, update, delete
    ''' and navigation links. hdnIsInEditMode holds the matching "false" or "true" for client
    ''' script. Both branches apply the start/stop time visibility in the same way.
    ''' </summary>
    Private Sub fp_HideEditPanel(ByVal bln_HideEditPanel As Boolean)

        If bln_HideEditPanel = True Then
            divLink.Style("visibility") = "visible"
            hdnIsInEditMode.Value = "false"
            lnkApprove.Visible = True
            Session("TCViewMode") = "View"
            pnlEdit.Style.Add("display", "none")
            pnlSelection.Style.Add("display", "block")
            pnlSelection.Style.Add("border-bottom", "solid 1px #CCCCCC")
            gridTE.Style.Add("display", "block")
            gridTE.Style.Add("top", "120px")
            pnlNewEntry.Style.Add("display", "block")
            lblQuickEntry.Style.Add("display", "block")
            ' When the page is opened with a non-empty ShowTimeEntryDetails value, new entries are
            ' blocked in list view.
            If Not Request.QueryString("ShowTimeEntryDetails") Is Nothing Then
                If Request.QueryString("ShowTimeEntryDetails") <> "" Then
                    pnlNewEntry.Enabled = False
                    lnkNew.Enabled = False
                End If
            End If
            lnkSave.Enabled = False
            lnkUpdate.Enabled = False
            lnkSave.Visible = False
            lnkUpdate.Visible = False
            lnkCancelAll.Visible = False
            lnkAttachFiles.Visible = False
            lnkWorkFlow.Visible = False
            lnkFind.Visible = True
            lnkDelete.Visible = False
            lnkWorkFlow.Enabled = False
            ' Removing the href stops the hidden, disabled workflow link from still being followed
            ' on the client.
            lnkWorkFlow.Attributes.Remove("href")
            lnkSubmit.Visible = True
            lblRows.Style.Add("display", "inline-block")
            ddRows.Style.Add("display", "inline-block")
            pnlViewBy.Enabled = True
            lstcmbEmp1.Visible = True
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Time_Entry_List.htm','false')")
            lnkNext.Enabled = False
            lnkPrevious.Enabled = False
            lnkNext.Visible = False
            lnkPrevious.Visible = False
            pnlTotal.Style("visibility") = "visible"
            ' The totals panel follows the Show Totals checkbox, and is both hidden and
            ' undisplayed when that box is unchecked.
            If chkShowTotals.Checked = True Then
                pnlTotal.Style("display") = "block"
            Else
                pnlTotal.Style("display") = "none"
                pnlTotal.Style("visibility") = "hidden"
            End If
            LnkPaste.Visible = True
            LnkPasteSpecial.Visible = True
            chkShowTotals.Style("display") = "block"

            chkShowControlHours.Style("display") = "none"

            pnlSummary.Style("display") = "none"

            lnkChange.Visible = True

            ' The start and stop dropdowns and their labels are shown only when the
            ' SHOW_START_STOP session flag is True.
            If Session("SHOW_START_STOP") = True Then

                SetVisibilityCssStyle(ddStartTime, True)
                SetVisibilityCssStyle(ddStopTime, True)
                SetVisibilityCssStyle(Label1, True)
                SetVisibilityCssStyle(Label2, True)
                'Added for Show Start/Stop hours (11 May 2018)

            Else

                SetVisibilityCssStyle(ddStartTime, False)
                SetVisibilityCssStyle(ddStopTime, False)
                SetVisibilityCssStyle(Label1, False)
                SetVisibilityCssStyle(Label2, False)
                'Added for Show Start/Stop hours (11 May 2018)

            End If

        Else

            divLink.Style("visibility") = "hidden"
            hdnIsInEditMode.Value = "true"
            LnkPaste.Visible = False
            lnkApprove.Visible = False
            chkShowTotals.Style("display") = "none"
            chkShowControlHours.Style("display") = "block"
            ' The control-hours summary sits above the edit panel. Showing it pushes pnlEdit down
            ' from 110px to 140px, 30px more, to make room.
            If chkShowControlHours.Checked = True Then
                pnlSummary.Style("display") = "block"
                pnlEdit.Style.Add("top", "140px")
            Else
                pnlSummary.Style("display") = "none"
                pnlEdit.Style.Add("top", "110px")
            End If
            pnlNewEntry.Style.Add("display", "none")
            lblQuickEntry.Style.Add("display", "none")
            LnkPasteSpecial.Visible = False
            pnlEdit.Style.Add("display", "block")
            pnlSelection.Style.Add("display", "none")
            gridTE.Style.Add("display", "none")
            ' The grid is hidden and moved to 640px while editing. The list branch puts it back at
            ' 120px.
            gridTE.Style.Add("top", "640px")
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            lnkSave.Visible = True
            ' Update is enabled only when Session("giTEAllowUpdate") converts to True. Save stays
            ' enabled as it was.
            lnkUpdate.Enabled = CBool(Session("giTEAllowUpdate"))
            lnkUpdate.Visible = True
            lnkCancelAll.Visible = True
            lnkAttachFiles.Visible = True
            lnkWorkFlow.Visible = True
            lnkFind.Visible = False
            lnkDelete.Visible = True
            lnkWorkFlow.Enabled = True
            lnkSubmit.Visible = False
            lblRows.Style.Add("display", "none")
            ddRows.Style.Add("display", "none")
            pnlViewBy.Enabled = False
            lstcmbEmp1.Visible = False
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Time_Entry_Details.htm','false')")

            lnkNext.Visible = True
            lnkPrevious.Visible = True
            lnkNext.Enabled = True
            lnkPrevious.Enabled = True

            If Session("SHOW_START_STOP") = True Then

                SetVisibilityCssStyle(ddStartTime, True)
                SetVisibilityCssStyle(ddStopTime, True)
                SetVisibilityCssStyle(Label1, True)
                SetVisibilityCssStyle(Label2, True)
                'Added for Show Start/Stop hours (11 May 2018)

            Else

                SetVisibilityCssStyle(ddStartTime, False)
                SetVisibilityCssStyle(ddStopTime, False)
                SetVisibilityCssStyle(Label1, False)
                SetVisibilityCssStyle(Label2, False)
                'Added for Show Start/Stop hours (11 May 2018)
            End If

            'reset UseProjectCtrl flag . . . based on the project selected
            Dim strPrjNm As String = "" : Dim strEmp As String = ""
            ' In view modes 0 and 2, the employee comes from txtEmpProj. In other modes it comes
            ' from the EmployeeID cell of the selected grid row, and stays empty when no row is
            ' selected.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                strEmp = txtEmpProj.Text
            Else
                If Not gridTE.DataSource Is Nothing AndAlso gridTE.Items.Count > 0 AndAlso gridTE.SelectedIndex <> -1 Then
                    With gridTE.SelectedItem.Cells
                        strEmp = .Item(GetDataGridBoundColumnIndexByName(gridTE, "EmployeeID")).Text
                    End With
                End If
            End If
            ' The approval checkbox needs the approve right.
            If Session("giAllowToApproveTEs") = True Then chkApproved.Enabled = True Else chkApproved.Enabled = False

            ' Even with that right, approval is disabled for the user's own entries unless
            ' gi_TEAllowApproveOwnTime is True. User IDs are compared case-insensitively.
            If strEmp.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_TEAllowApproveOwnTime") = False Then chkApproved.Enabled = False
            ' Outside view mode 1, the project-control flag is refreshed from the selected row's
            ' ProjectID. With no selection, the previous session value is kept.
            If cmbViewBy.SelectedIndex <> 1 Then
                If Not gridTE.DataSource Is Nothing AndAlso gridTE.Items.Count > 0 AndAlso gridTE.SelectedIndex <> -1 Then
                    With gridTE.SelectedItem.Cells
                        strPrjNm = .Item(GetDataGridBoundColumnIndexByName(gridTE, "ProjectID")).Text 'ProjectID
                    End With
                    Session("UseProjectCtrl") = mdlTimeExpense.gf_IsProjectControlON(strPrjNm, CType(Session("cnGlobal"), OleDbConnection))

                End If
            End If

            ' Keeps the selected row index in ViewState so the grid selection can be restored when
            ' leaving edit mode.
            If gridTE.DataSource IsNot Nothing AndAlso gridTE.Items.Count > 0 AndAlso gridTE.SelectedIndex <> -1 Then ViewState("ReturnGridSelectedIndex") = gridTE.SelectedIndex

            ' Passes the project-control setting to obj_GetDataTable, defaulting to False when the
            ' session key was never set.
            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            lnkChange.Visible = False

        End If
    End Sub

End Class
