Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports BQL = BQTimeLock2015Netx64.BQueryCls
Imports Microsoft.Exchange.WebServices
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports Microsoft.Exchange.WebServices.Data

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits BasePage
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

        ' Walks f_DT and grdReviewer in step, assuming table row i is shown as grid item i. For
        ' each row it hides the classification cell when the user lacks the right, then sets the
        ' linked-file icon, its tooltip and its double-click popup.
        For i = 0 To f_DT.Rows.Count - 1
            Dim imgBtnAddLinkFile As WebControls.Image

            'Get The datagrid Row to be updated
            If grdReviewer.Items.Count = i Then
                Exit For
            End If

            str_AppType = CType(grdReviewer.Items(i).FindControl("LBLType"), Label).Text.Trim

            ' Only the labels Time and Expense set the entry type and ID. Any other label keeps
            ' the values from the previous row, because both variables live outside the loop.
            Select Case str_AppType
                Case "Time"
                    i_EntryType = FileAttachmentEntryType.TimeEntry
                    lstrEntryID = f_DT.Rows(i)("ID").ToString
                    ' When the Time classification right in ViewState is off, cell 36 is emptied,
                    ' greyed and italicised and given an explanatory tooltip. Expense rows check
                    ' their own flag in the next case.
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
            ' Appending an empty string turns a database null into an empty string. So a null, or
            ' any value other than -1, falls to Case Else and gets the add-file icon.
            Select Case f_DT.Rows(i)("HasLinkedFiles") & ""
                Case "-1" 'has link
                    If Not imgBtnAddLinkFile Is Nothing Then
                        ' The count comes from one scalar query per row and is shown only in the
                        ' tooltip. The LinkedRecordID text is formatted by
                        ' gf_GetFileLinkedRecordIDFormat for this entry type.
                        v_result = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT COUNT(LinkedFileID) FROM LinkedFiles " & _
                                             "WHERE LinkedRecordID=" & gf_GetFileLinkedRecordIDFormat(CType(i_EntryType, mdlGProc.FileAttachmentEntryType), lstrEntryID) & " and EntryType=" & i_EntryType & ";", Session("cnGlobal"))

                        imgBtnAddLinkFile.ImageUrl = "~/Theme/CustomImages/AttachmentOnly.png"
                        imgBtnAddLinkFile.ToolTip = "Has (" & v_result & ") Linked File(s)"
                        ' The entry ID is URI-escaped before it goes into the popup URL, while the
                        ' window options from Session("FileLinkingWindowsOpenParams") are inserted
                        ' as they are. Returning false cancels the default double-click action.
                        imgBtnAddLinkFile.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(lstrEntryID) & "&Type=" & _
                         i_EntryType & "',''," & Session("FileLinkingWindowsOpenParams") & ");Nwnd.focus(); return false;")
                    End If

                Case Else
                    If Not imgBtnAddLinkFile Is Nothing Then
                        imgBtnAddLinkFile.ImageUrl = "~/Theme/CustomImages/AttachmentAdd.png"
                        imgBtnAddLinkFile.ToolTip = "Double click to attach a file"
                        ' The attach handler is wired only when the row has a TeEl_ID text box
                        ' whose text differs from the all-zero GUID literal. Otherwise the add
                        ' icon still shows, but a double click opens nothing.
                        If CType(grdReviewer.Items(i).FindControl("TeEl_ID"), TextBox) IsNot Nothing Then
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
    ''' The from/to combos are refilled first, so the list attributes set next act on the refreshed
    ''' lists.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged
        fp_FillFromToCombos()
        fp_setListAttributes()
    End Sub
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterEmpVen.Click
        ' Clears the stored return URL, then opens the employee filter window with txtFrom passed
        ' as the target control.
        Session("ReturnURL") = ""
        mdlGProc.gp_OpenFilterWindow("Employee", Me.Page, "txtFrom")

    End Sub
    Protected Sub lnkFilterProj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterProj.Click
        Session("ReturnURL") = ""
        mdlGProc.gp_OpenFilterWindow("Project", Me.Page, "txtFrom")

    End Sub
    Private Sub lnkPrintRV1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintRV1.Click
        ' Both print links call fp_PrintReport and differ only in the relative report path they
        ' pass.
        Call fp_PrintReport("TimeExpense\Time & Expense details.rpt")
    End Sub
    Private Sub lnkPrintRV2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintRV2.Click
        Call fp_PrintReport("TimeExpense\Approved TimeExpense.rpt")
    End Sub
    Private Sub LnkBtnMarkBilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnMarkBilled.Click
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.Billed)
    End Sub
    Private Sub LnkBtnMarkUnBilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnMarkUnBilled.Click
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.UnBilled)
    End Sub
    ''' <summary>
    ''' Builds and runs UPDATE statements that set TEBillStatus or ELBilled to 'P' (billed) or 'N'
    ''' (unbilled) for the checked grid rows. Skipped rows are recorded in three flags that drive
    ''' one alert, and the current grid page is reloaded at the end.
    ''' </summary>
    Private Sub fp_MarkTEEL_BilledOrUnBilled(ByVal pSetBilledFlag As ApprovalTypes)
        Dim RowIterator As Integer
        Dim str_AppType, str_BSQL, str_ELSQL, str_TESQL, str_ELSQL_UB, str_TESQL_UB As String
        Dim ApprovalStatus As ApprovalTypes
        Dim ChkBox As CheckBox
        Dim ELUserRights As Boolean
        Dim TEUserRights As Boolean
        Dim WrongClosingDate As Boolean
        Try
            str_TESQL = String.Empty
            str_ELSQL = String.Empty
            str_BSQL = String.Empty
            str_ELSQL_UB = String.Empty
            str_TESQL_UB = String.Empty
            ApprovalStatus = pSetBilledFlag

            For RowIterator = 0 To grdReviewer.Items.Count - 1

                ' A grid item without a chkSelected control ends the scan, so items after it are
                ' not examined.
                ChkBox = grdReviewer.Items(RowIterator).FindControl("chkSelected")
                If Not ChkBox Is Nothing Then
                    If ChkBox.Checked Then
                        ' A closing date is enforced only when one is in session. A row whose cell
                        ' 1 date is on or before it is skipped and flagged, including a row dated
                        ' on the closing day itself.
                        If Not IsNothing(Session("gs_ClosingDate")) Then
                            If CDate(grdReviewer.Items(RowIterator).Cells(1).Text.Trim) <= Session("gs_ClosingDate") Then
                                WrongClosingDate = True
                                Continue For
                            End If
                        End If

                        str_AppType = CType(grdReviewer.Items(RowIterator).FindControl("LBLType"), Label).Text.Trim
                        ' Unbilling needs the per-type edit right. Without it, the flag is set and
                        ' Exit For stops the whole scan, so no later row is processed either. Any
                        ' label other than Time is checked against the Expense right.
                        If ApprovalTypes.UnBilled = ApprovalStatus Then
                            If str_AppType = "Time" Then
                                If Session("gi_TEAllowBilledEditPC") = False Then
                                    TEUserRights = True
                                    Exit For
                                End If
                            ElseIf Session("gi_ELAllowBilledEditPC") = False Then
                                ELUserRights = True
                                Exit For
                            End If
                        End If

                        Select Case str_AppType

                            Case "Time"
                                Select Case ApprovalStatus
                                Case ApprovalTypes.Billed
                                    ' Billing a row whose hidden approval value is "0" is refused.
                                    ' It is reported through the rights flag, and the final alert
                                    ' words that case as unapproved.
                                    If CType(grdReviewer.Items(RowIterator).FindControl("HdnApprovalSatusValue"), HiddenField).Value = "0" Then
                                        TEUserRights = True
                                        Continue For
                                    End If
                                    ' Cell 15 holds the current bill status, and a row already at
                                    ' 'P' builds no statement. The IN list comes from
                                    ' ff_getSelectedTEID, given cell 16's text and the entry type.
                                    If Not grdReviewer.Items(RowIterator).Cells(15).Text.Trim = "P" Then
                                        str_TESQL = "UPDATE TimeEntry SET TEBillStatus = 'P' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(RowIterator).Cells(16).Text, "Time", ApprovalTypes.Billed) & " )"
                                    End If
                                Case ApprovalTypes.UnBilled
                                    ' Unbilling goes ahead only when cell 9 is blank, counting the
                                    ' &nbsp; a DataGrid writes into empty cells as blank. It also
                                    ' requires that cell 15 is not already 'N'.
                                    If grdReviewer.Items(RowIterator).Cells(9).Text.Replace("&nbsp;", "") = "" Then
                                        If Not grdReviewer.Items(RowIterator).Cells(15).Text.Trim = "N" Then
                                            str_TESQL_UB = "UPDATE TimeEntry SET TEBillStatus  = 'N' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(RowIterator).Cells(16).Text, "Time", ApprovalTypes.UnBilled) & " )"
                                        End If
                                    End If
                                End Select

                            Case "Expense"
                                Select Case ApprovalStatus
                                Case ApprovalTypes.Billed
                                    If CType(grdReviewer.Items(RowIterator).FindControl("HdnApprovalSatusValue"), HiddenField).Value = "0" Then
                                        ELUserRights = True
                                        Continue For
                                    End If
                                    If Not grdReviewer.Items(RowIterator).Cells(15).Text.Trim = "P" Then
                                        ' Expense rows follow the same rules as Time rows but
                                        ' update ExpenseLog.ELBilled, passing "Expense" as the
                                        ' type argument to ff_getSelectedTEID.
                                        str_ELSQL = "UPDATE ExpenseLog SET ELBilled = 'P' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(RowIterator).Cells(16).Text, "Expense", ApprovalTypes.Billed) & " )"
                                    End If
                                Case ApprovalTypes.UnBilled
                                    If grdReviewer.Items(RowIterator).Cells(9).Text.Replace("&nbsp;", "") = "" Then
                                        If Not grdReviewer.Items(RowIterator).Cells(15).Text.Trim = "N" Then
                                            str_ELSQL_UB = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(RowIterator).Cells(16).Text, "Expense", ApprovalTypes.UnBilled) & " )"
                                        End If
                                    End If

                                End Select
                        End Select
                    End If
                Else
                    Exit For
                End If

            Next

            'remove last comma 
            If Not String.IsNullOrEmpty(str_TESQL) Then
                str_TESQL = Mid(str_TESQL, 1, str_TESQL.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(str_TESQL_UB) Then
                str_TESQL_UB = Mid(str_TESQL_UB, 1, str_TESQL_UB.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(str_ELSQL) Then
                str_ELSQL = Mid(str_ELSQL, 1, str_ELSQL.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(str_ELSQL_UB) Then
                str_ELSQL_UB = Mid(str_ELSQL_UB, 1, str_ELSQL_UB.LastIndexOf(",")) & " )"
            End If

            ' The four statements run one at a time in this order. A negative result throws, so
            ' later statements are skipped, and nothing here undoes the ones already run.
            If Not String.IsNullOrEmpty(str_TESQL) AndAlso gf_ExecuteQuery(Session("cnGlobal"), str_TESQL) < 0 Then
                Throw New Exception("A billed-status update failed.")
            End If
            If Not String.IsNullOrEmpty(str_TESQL_UB) AndAlso gf_ExecuteQuery(Session("cnGlobal"), str_TESQL_UB) < 0 Then
                Throw New Exception("A billed-status update failed.")
            End If
            If Not String.IsNullOrEmpty(str_ELSQL) AndAlso gf_ExecuteQuery(Session("cnGlobal"), str_ELSQL) < 0 Then
                Throw New Exception("A billed-status update failed.")
            End If
            If Not String.IsNullOrEmpty(str_ELSQL_UB) AndAlso gf_ExecuteQuery(Session("cnGlobal"), str_ELSQL_UB) < 0 Then
                Throw New Exception("A billed-status update failed.")
            End If


            ' One combined alert covers all three skip reasons: closing date, missing right and
            ' unapproved. It does not say which rows were affected.
            If TEUserRights Or ELUserRights Or WrongClosingDate Then
                Alert.Show("Some entries were skipped,due to your settings\nor they were found unapproved.", "", False, "", Me.Page.Title)
            End If

        Catch ex As Exception
            Alert.Show("The billed status could not be updated.\n" & ex.Message, "", False, "", Me.Page.Title)
        End Try
        ' This call sits after the Try, so the grid reloads at its current page after both success
        ' and failure.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub
    ''' <summary>
    ''' Billed and UnBilled select the direction in fp_MarkTEEL_BilledOrUnBilled. SUBMIT, APPROVE,
    ''' REJECT and UNSUBMIT line up with the ApprovalStatus values 1, 2, 4 and 0 that the query
    ''' filters compare against.
    ''' </summary>
    Private Enum ApprovalTypes
        SUBMIT = 1
        APPROVE = 2
        FORWARD = 3
        REJECT = 4
        UNSUBMIT = 0
        UNAPPROVE = 5
        Billed = 8
        UnBilled = 9
    End Enum
End Class
