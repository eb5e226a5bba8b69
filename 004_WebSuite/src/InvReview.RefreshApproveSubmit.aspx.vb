' Code-behind for the invoice review page that sets which action links are enabled from session
' permission flags and loads custom column captions. It also rebuilds the multi-select filter
' lists after a postback and acts on the checked rows of gridIR. Refresh re-queries the grid and
' resizes its container. Approve writes the approval to TransactionTable and the workflow, then
' notifies the users found. Submit stores the chosen invoice numbers in session and redirects to
' the submit form. The methods share Session("cnGlobal") for database access, Session("gs_UserID")
' for auditing, Session("dtIR") as the table behind the grid, and the grid's chkSelected/chkIsVoid
' check boxes as the row selection.
#Region " Imports "

Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Math

#End Region

Partial Public Class InvReview
    Inherits BasePage

#Region " Variables "

#End Region

#Region " Controls "

#End Region

#Region " Implement Security "

    ''' <summary>
    ''' Enables or disables each action link from session permission flags; later assignments
    ''' override earlier ones, so order matters.
    ''' </summary>
    Private Sub fp_ImplementSecurity()

        ' Without the general update right, the five update links start disabled, but
        ' lnkCalLateFee and lnkMarkPrinted are reassigned further down regardless of this branch.
        If Session("AllowUpdate_IR") = False Then
            lnkUpdateInvNo.Enabled = False
            lnkMarkPrinted.Enabled = False
            lnkMemo.Enabled = False
            lnkReverse.Enabled = False
            lnkCalLateFee.Enabled = False
        Else
            lnkUpdateInvNo.Enabled = CBool(Session("AllowChangeInvNum_IR"))
            lnkMarkPrinted.Enabled = CBool(Session("AllowToBill_BR"))
            lnkMemo.Enabled = CBool(Session("AllowEditMemo_IR"))
            lnkReverse.Enabled = CBool(Session("AllowtoReverseInvs_IR"))
        End If

        ' Print and PDF share one permission and are set whatever the update right is.
        lnkPrint.Enabled = CBool(Session("AllowtoPrintPrevInvs_IR"))
        lnkPDF.Enabled = CBool(Session("AllowtoPrintPrevInvs_IR"))
        ' This overrides the value set in either branch above, so the late-fee link depends only
        ' on its own flag.
        lnkCalLateFee.Enabled = CBool(Session("AllowCreateLateFeeInvoices_IR"))

        ' Final rule for marking printed: it needs both the billing right and the posting right;
        ' with no billing right it is off even if the earlier branch enabled it.
        If CBool(Session("AllowToBill_BR")) Then
            lnkMarkPrinted.Enabled = CBool(Session("AllowToPostInvoices_IR"))
        Else
            lnkMarkPrinted.Enabled = False
        End If
        ' All five e-mail links follow the same single permission.
        lnkApprove.Enabled = CBool(Session("AllowApprove_IR"))
        lnkClient.Enabled = CBool(Session("AllowEmailInvoices_IR"))
        lnkClientManager.Enabled = CBool(Session("AllowEmailInvoices_IR"))
        lnkProjectManager.Enabled = CBool(Session("AllowEmailInvoices_IR"))
        lnkSWPreview.Enabled = CBool(Session("AllowEmailInvoices_IR"))
        lnkOther.Enabled = CBool(Session("AllowEmailInvoices_IR"))

    End Sub

#End Region

#Region " Invoice Review Custom Labels "

    ''' <summary>
    ''' Seeds default captions first, so they remain if the query returns nothing or fails partway,
    ''' then overwrites them from CustomLabel rows.
    ''' </summary>
    Private Sub fp_GetIRCustomLabel()

        Dim l_sSql As String = String.Empty
        Dim drCustomLabels As IDataReader = Nothing
        Dim l_sCustomFieldName As String

        'initializing with default values
        Session("gs_IR_CustLabel_1") = "Custom 1"
        Session("gs_IR_CustLabel_2") = "Custom 2"
        Session("gs_IR_CustLabel_3") = "Custom 3"
        Session("gs_IR_CustLabel_4") = "Custom 4"
        Session("gs_IR_CustLabel_5") = "Custom 5"
        ViewState("Company_CL_LateFee") = "Late Fee"

        ' Rows from both the Invoice and Company tables are read; only cFieldName and
        ' cFieldCaption are used below.
        l_sSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType,UIType FROM CustomLabel WHERE cTableName = 'Invoice' OR cTableName = 'Company'"

        Try
            drCustomLabels = gf_ExecuteReader(l_sSql, Session("cnGlobal"))
            'getting the custom fields and resetting the header
            While drCustomLabels.Read
                ' Names are upper-cased so matching ignores case; if two rows share a name, the
                ' later row's caption wins.
                l_sCustomFieldName = CStr(drCustomLabels.Item("cFieldName")).ToUpper
                If l_sCustomFieldName = "OTHER1" Then
                    ' A null caption leaves the default in place.
                    If Not IsDBNull(drCustomLabels.Item("cFieldCaption")) Then
                        Session("gs_IR_CustLabel_1") = drCustomLabels.Item("cFieldCaption")
                    End If
                ElseIf l_sCustomFieldName = "OTHER2" Then
                    If Not IsDBNull(drCustomLabels.Item("cFieldCaption")) Then
                        Session("gs_IR_CustLabel_2") = drCustomLabels.Item("cFieldCaption")
                    End If
                ElseIf l_sCustomFieldName = "OTHER3" Then
                    If Not IsDBNull(drCustomLabels.Item("cFieldCaption")) Then
                        Session("gs_IR_CustLabel_3") = drCustomLabels.Item("cFieldCaption")
                    End If
                ElseIf l_sCustomFieldName = "OTHER4" Then
                    If Not IsDBNull(drCustomLabels.Item("cFieldCaption")) Then
                        Session("gs_IR_CustLabel_4") = drCustomLabels.Item("cFieldCaption")
                    End If
                ElseIf l_sCustomFieldName = "OTHER5" Then
                    If Not IsDBNull(drCustomLabels.Item("cFieldCaption")) Then
                        Session("gs_IR_CustLabel_5") = drCustomLabels.Item("cFieldCaption")
                    End If
                ElseIf l_sCustomFieldName = "LATE FEE" Then
                    If Not IsDBNull(drCustomLabels.Item("cFieldCaption")) Then
                        ' The late-fee caption goes to ViewState rather than Session, so it lives
                        ' only with this page's postbacks.
                        ViewState("Company_CL_LateFee") = drCustomLabels.Item("cFieldCaption")
                    End If
                End If
            End While
            ' Leaving from inside Try still runs Finally, so the reader is closed on both the
            ' normal and the error path.
            Exit Sub

        Catch ex As Exception
            ' Errors are handled without rethrowing, so the page keeps whatever captions were set
            ' before the failure.
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        Finally
            gp_CloseReader(drCustomLabels)
            l_sSql = Nothing
        End Try

    End Sub

#End Region

#Region " Refresh / Approve / Submit "


    ''' <summary>
    ''' Rebuilds one ListBox from either a typed check-box filter or a posted hidden field, then
    ''' selects every item so the filter survives the postback; both names of a pair map to the same
    ''' list.
    ''' </summary>
    Private Sub fp_keepListsAlive(ByVal lstName As String)
        Select Case lstName
            Case "lbProject", "hdnSelectedProjects"
                ' The typed text is used only when its check box is on, it is non-empty, and it is
                ' not the "Items Selected" summary text.
                If chkProj.Checked = True And txtProj.Text.Trim <> "" And InStr(txtProj.Text.Trim, "Items Selected") < 1 Then
                    ' Appending " |. " marks the typed entry as a list item; for example "P1"
                    ' becomes "P1 |. ", one item that passes the marker check below.
                    getProjectIds = Split(txtProj.Text.Trim + " |. ", "||")
                    lbProject.Items.Clear()
                    If getProjectIds.Length > 0 Then
                        For i As Integer = 0 To getProjectIds.Length - 1
                            ' Only pieces containing the " |. " marker are kept; pieces without it
                            ' are dropped.
                            If InStr(getProjectIds(i), " |. ") > 0 Then
                                lbProject.Items.Add(getProjectIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbProject.Items.Count - 1
                            lbProject.Items(i).Selected = True
                        Next
                    End If
                ElseIf Not Request.Form(lstName) Is Nothing Then
                    ' Posted value is a "||"-joined list whose entries carry the " |. " marker.
                    getProjectIds = Split(Request.Form(lstName), "||")
                    lbProject.Items.Clear()
                    If getProjectIds.Length > 0 Then
                        For i As Integer = 0 To getProjectIds.Length - 1
                            If InStr(getProjectIds(i), " |. ") > 0 Then
                                lbProject.Items.Add(getProjectIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbProject.Items.Count - 1
                            lbProject.Items(i).Selected = True
                        Next
                    End If
                End If
            Case "lbPM", "hdnSelectedPM"
                If chkPM.Checked = True And txtPM.Text.Trim <> "" And InStr(txtPM.Text.Trim, "Items Selected") < 1 Then
                    getEmplyeeIds = Split(txtPM.Text.Trim + " |. ", "||")
                    lbPM.Items.Clear()
                    If getEmplyeeIds.Length > 0 Then
                        For i As Integer = 0 To getEmplyeeIds.Length - 1
                            If InStr(getEmplyeeIds(i), " |. ") > 0 Then
                                lbPM.Items.Add(getEmplyeeIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbPM.Items.Count - 1
                            lbPM.Items(i).Selected = True
                        Next
                    End If
                ElseIf Not Request.Form(lstName) Is Nothing Then
                    getEmplyeeIds = Split(Request.Form(lstName), "||")
                    lbPM.Items.Clear()
                    If getEmplyeeIds.Length > 0 Then
                        For i As Integer = 0 To getEmplyeeIds.Length - 1
                            If InStr(getEmplyeeIds(i), " |. ") > 0 Then
                                lbPM.Items.Add(getEmplyeeIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbPM.Items.Count - 1
                            lbPM.Items(i).Selected = True
                        Next
                    End If
                End If
            Case "lbClient", "hdnSelectedClient"
                If chkClient.Checked = True And txtClient.Text.Trim <> "" And InStr(txtClient.Text.Trim, "Items Selected") < 1 Then
                    getClientIds = Split(txtClient.Text.Trim + " |. ", "||")
                    lbClient.Items.Clear()
                    If getClientIds.Length > 0 Then
                        For i As Integer = 0 To getClientIds.Length - 1
                            If InStr(getClientIds(i), " |. ") > 0 Then
                                lbClient.Items.Add(getClientIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbClient.Items.Count - 1
                            lbClient.Items(i).Selected = True
                        Next
                    End If
                ElseIf Not Request.Form(lstName) Is Nothing Then
                    getClientIds = Split(Request.Form(lstName), "||")
                    lbClient.Items.Clear()
                    If getClientIds.Length > 0 Then
                        For i As Integer = 0 To getClientIds.Length - 1
                            If InStr(getClientIds(i), " |. ") > 0 Then
                                lbClient.Items.Add(getClientIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbClient.Items.Count - 1
                            lbClient.Items(i).Selected = True
                        Next
                    End If
                End If
            Case "lbInvNo", "hdnSelectedInvoices"
                ' Unlike the other lists, invoice numbers are added without the marker check, so
                ' every piece of the posted value becomes an item.
                If Not Request.Form(lstName) Is Nothing Then
                    getInvNums = Split(Request.Form(lstName), "||")
                    lbInvNo.Items.Clear()
                    If getInvNums.Length > 0 Then
                        For i As Integer = 0 To getInvNums.Length - 1
                            lbInvNo.Items.Add(getInvNums(i))
                        Next
                        For i As Integer = 0 To lbInvNo.Items.Count - 1
                            lbInvNo.Items(i).Selected = True
                        Next
                    End If
                End If
            Case "lbPG", "hdnSelectedPG"
                If Not Request.Form(lstName) Is Nothing Then
                    getPGIds = Split(Request.Form(lstName), "||")
                    lbPG.Items.Clear()
                    If getPGIds.Length > 0 Then
                        For i As Integer = 0 To getPGIds.Length - 1
                            If InStr(getPGIds(i), " |. ") > 0 Then
                                lbPG.Items.Add(getPGIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbPG.Items.Count - 1
                            lbPG.Items(i).Selected = True
                        Next
                    End If
                End If
            Case "lbCG", "hdnSelectedCG"
                If Not Request.Form(lstName) Is Nothing Then
                    getCGIds = Split(Request.Form(lstName), "||")
                    lbCG.Items.Clear()
                    If getCGIds.Length > 0 Then
                        For i As Integer = 0 To getCGIds.Length - 1
                            If InStr(getCGIds(i), " |. ") > 0 Then
                                lbCG.Items.Add(getCGIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbCG.Items.Count - 1
                            lbCG.Items(i).Selected = True
                        Next
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Re-runs the invoice query, grows the grid container by 3px per row up to 1000px, then resets
    ''' multi-invoice e-mail state and saves display settings.
    ''' </summary>
    Private Sub fp_Refresh()
        fp_RetrieveInvoices(False)
        Try
            Dim sGridHeight As String
            Dim sDiv As String
            sDiv = ""
            ' The style value is read as text such as "400px"; "px" is stripped before the number
            ' is parsed.
            sGridHeight = Divgrid.Style("height")
            ' An unset or zero height starts from 1000px, which the cap below then holds at 1000.
            If sGridHeight = "" Or sGridHeight = "0" Then
                sGridHeight = "1000px"
            End If
            sGridHeight = sGridHeight.Replace("px", "")
            ' Example: "400px" with 50 grid rows gives 400 + 50*3 = 550, so the height becomes
            ' "550px".
            sDiv = (CInt(sGridHeight) + (CInt(gridIR.Items.Count) * 3))
            If (CType(sDiv, Double) > 1000) Then
                sDiv = "1000"
            End If
            Divgrid.Style.Add("height", sDiv + "px")
            fp_resetMultipleInvEmail()
            fp_SaveDisplaySettings()
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Approves each checked, non-void row. For each row it updates TransactionTable, logs the
    ''' event, and adds a workflow entry, then sends one notification after the loop.
    ''' </summary>
    Private Sub fp_Approve()
        Dim l_sbUpdate As String = ""
        Try

            ' This tests the row count, not the selection; a grid with rows but none checked gets
            ' through and the loop changes nothing.
            If gridIR.Items.Count = 0 Then
                Alert.Show("Please select at least one row.", "", False, "", Me.Page.Title)
                Exit Sub
            End If

            dtIR = Session("dtIR")
            Dim dvTemp As DataView = Nothing
            Dim EmailList() As String = Nothing
            Dim searchExpression As String
            Dim submittedBy As String = ""
            Dim InvNum As String = ""
            ' Action 2 is written as both ApprovalStatus and the workflow action; entryType 9
            ' matches the EntryType read from WorkFlow below.
            Const workflowAction As Integer = 2
            Dim entryType As Integer = 9

            ' Workflow entries with action 1 are loaded once here and filtered per invoice inside
            ' the loop.
            Dim dtWorkFlow As DataTable = mdlGDataAccess.gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SELECT ActionBy,LinkedRecordID FROM WorkFlow WHERE WorkFlowAction=1 AND EntryType=9", True)

            For iRow As Int16 = 0 To gridIR.Items.Count - 1
                If CType(gridIR.Items(iRow).Cells(1).FindControl("chkSelected"), CheckBox).Checked Then
                    If CType(gridIR.Items(iRow).Cells(22).FindControl("chkIsVoid"), CheckBox).Checked Then Continue For
                    ' Cell 27 holds the grid row's Row key, which links it to its record in dtIR.
                    searchExpression = "Row=" & gridIR.Items(iRow).Cells(27).Text
                    Dim rowHistory() As DataRow = dtIR.Select(searchExpression)
                    ' submittedBy changes only when a dtIR row and workflow entries both exist;
                    ' otherwise it keeps the value from an earlier row.
                    If (Not rowHistory Is Nothing) AndAlso (rowHistory.Length > 0) AndAlso (Not dtWorkFlow Is Nothing) AndAlso (dtWorkFlow.Rows.Count > 0) Then
                        dvTemp = New DataView(dtWorkFlow)
                        ' Only the first workflow entry whose LinkedRecordID equals this invoice
                        ' number is used for the recipient list.
                        dvTemp.RowFilter = "LinkedRecordID='" & rowHistory(0)("inv#").ToString.Trim & "'"
                        ' "APPROVE INVOICE" is set only when the helper returns True for that
                        ' entry's ActionBy users; the one notification after the loop uses
                        ' whatever value the last such row left.
                        If (Not dvTemp Is Nothing) AndAlso (dvTemp.Count > 0) AndAlso mdlGProc.gf_BuildListOfUsersForEmailAndNotification(EmailList, dvTemp(0)("ActionBy").ToString.Trim) Then
                            submittedBy = "APPROVE INVOICE"
                        Else
                            submittedBy = ""
                        End If
                    End If

                    ' Quotes are doubled for the SQL literals, and "&nbsp;" is removed because
                    ' empty grid cells render it. Only transactions with no PayID are updated.
                    ' ApprovalStatus takes the same value (2) that is written to the workflow.
                    l_sbUpdate = "UPDATE TransactionTable SET ApprovalStatus=" & workflowAction & ",SubmittedBy='" & gridIR.Items(iRow).Cells(23).Text.Replace("&nbsp;", "").Replace("'", "''") & "', ApprovedBy='" & Session("gs_UserID").ToString.Trim.Replace("'", "''") & "' WHERE TransactionInvNum= '" & CType(gridIR.Items(iRow).FindControl("txtInvoiceNo"), TextBox).Text.Replace("'", "''") & "' AND (PayID IS NULL);"
                    ' The update runs through the scalar helper and its return value is ignored.
                    gf_ExecuteQueryScalar(l_sbUpdate, Session("cnGlobal"))
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Invoice Review", "Modify", CType(gridIR.Items(iRow).FindControl("txtInvoiceNo"), TextBox).Text.Trim)
                    ' This needs a matching dtIR row. With none, the update above has already run
                    ' and the Catch below ends the loop and reports the error.
                    InvNum = rowHistory(0)("Inv#")
                    ' The workflow entry records the approving user and the invoice's "Emp ID"
                    ' from dtIR, with "" substituted for a null.
                    mdlGProc.gf_WriteToWorkFlow(InvNum, entryType, workflowAction, CStr(Session("gs_UserID")), CStr(rowHistory(0)("Emp ID") & ""), "", "Billing and Payroll", Nothing, Nothing, "", -1)
                End If
            Next

            ' Notification goes out once for the whole batch, and only if the recipient list has
            ' entries.
            If (Not EmailList Is Nothing) AndAlso (EmailList.Length > 0) Then
                gf_SendNotification(Me.Page, EmailList, CStr(Session("gs_UserID")), submittedBy, Session("cnGlobal"), "", Nothing)
            End If

            ' This runs only if the whole loop succeeds. Any error skips the message and is
            ' reported instead.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language = Javascript> BRINOMEXShowModalAlert('Invoice Review','Invoices approved successfully.'); </script>")
        Catch ex As Exception
            mdlGProc.gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the quoted invoice numbers of checked, non-void rows into Session("IRInvoiceNos")
    ''' and redirects to the submit form; any exception is discarded silently.
    ''' </summary>
    Private Sub fp_Submit()
        Try
            If gridIR.Items.Count = 0 Then
                Alert.Show("Please select at least one row.", "", False, "", Me.Page.Title)
                Exit Sub
            End If
            ' The previous list is cleared first. SubmitFromIR is set before the selection check,
            ' so it stays set even when no row qualifies.
            Session("IRInvoiceNos") = Nothing
            Session.Add("SubmitFromIR", True)
            Dim j As Integer = 0
            ' Sized for every grid row, then trimmed to the j rows actually taken.
            Dim sInvNos(gridIR.Items.Count - 1) As String
            For i As Integer = 0 To gridIR.Items.Count - 1
                ' Selection is read through cell 27 here; FindControl searches from that cell, not
                ' from cell 1 as in fp_Approve.
                If CType(gridIR.Items(i).Cells(27).FindControl("chkSelected"), CheckBox).Checked Then
                    If CType(gridIR.Items(i).Cells(22).FindControl("chkIsVoid"), CheckBox).Checked Then Continue For
                    ' Each number is trimmed, inner quotes are doubled and it is wrapped in single
                    ' quotes, so the stored strings are ready for use as SQL literals.
                    sInvNos(j) = "'" & CType(gridIR.Items(i).FindControl("txtInvoiceNo"), TextBox).Text.Trim.Replace("'", "''") & "'"
                    j = j + 1
                End If
            Next
            ' With j = 0 this becomes ReDim (-1), an empty array, which the next check reports.
            ' Example: rows 0 and 3 checked, row 3 void, leaves one entry.
            ReDim Preserve sInvNos(j - 1)
            If sInvNos.Length < 1 Then
                Alert.Show("Please select at least one row.", "", False, "", Me.Page.Title)
                Exit Sub
            Else
                Session.Add("IRInvoiceNos", sInvNos)
            End If

            If Session("IRInvoiceNos") Is Nothing Then
                Alert.Show("Please select at least one row.", "", False, "", Me.Page.Title)
                Exit Sub
            Else
                ' Response.Redirect ends the request, so nothing after this runs.
                Response.Redirect("..\TimeExpense\SubmitForm.aspx?pIR=InvoiceReview")
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Get Invoice Names "

    ''' <summary>
    ''' Loads the manual and joint invoice report paths from settings, passing a default path for
    ''' each, into ViewState.
    ''' </summary>
    Sub gp_GetDefaultInvoiceNames()
        Dim invoiceName As String = ""
        ' A failure in one read does not stop the other assignment from running.
        On Error Resume Next
        'Manual Invoice
        invoiceName = gf_GetSettings(Session("cnGlobal"), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False)
        ViewState("gs_ManualInvDef") = invoiceName

        'Joint Invoice
        invoiceName = gf_GetSettings(Session("cnGlobal"), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False)
        ViewState("gs_JointInvDef") = invoiceName
    End Sub


#End Region

#Region " Get Selected Items Count from Grid "

    ''' <summary>
    ''' Counts checked rows, void ones included; any error, such as a row without chkSelected,
    ''' returns 0 instead of a partial count.
    ''' </summary>
    Private Function fp_getGridSelectedItemsCount() As Integer
        Dim i As Integer
        Dim selectedCnt As Integer = 0
        Try
            For i = 0 To gridIR.Items.Count - 1
                If CType(gridIR.Items(i).Cells(1).FindControl("chkSelected"), CheckBox).Checked Then
                    selectedCnt += 1
                End If
            Next
            Return selectedCnt
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

#Region " Preview and Print "

    ''' <summary>
    ''' Delegates to the shared preview/print routine in its "PRINT" mode.
    ''' </summary>
    Private Sub fp_SetPrintedFlagsandRetreiveFormula()
        fp_PreviewPrint("PRINT")
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when any checked row is marked void; callers get True on error, so a failure
    ''' acts like finding a void invoice.
    ''' </summary>
    Private Function ff_IsVoidInvoice() As Boolean
        Try
            ' With no grid row selected it alerts and exits, so the function returns the default
            ' False.
            If gridIR.SelectedIndex = -1 Then
                Alert.Show("Please select a row.", "", False, "", Me.Page.Title)
                Exit Function
            End If
            Dim i As Integer = 0
            For i = 0 To gridIR.Items.Count - 1
                ' Controls are located from the row, not a specific cell, so the column position
                ' does not matter here.
                If CType(gridIR.Items(i).FindControl("chkSelected"), CheckBox).Checked = True Then
                    If CType(gridIR.Items(i).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                        Return True
                    End If
                End If
            Next
            Return False
        Catch ex As Exception
            ' Errors count as void, which keeps callers from acting on rows that could not be
            ' checked.
            Return True
        End Try

    End Function

End Class
