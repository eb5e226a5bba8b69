' Handles the postback events of the client edit page. These cover saving and updating the record,
' stepping between clients through a session hashtable of IDs, validating custom "other" fields
' and proposing a unique project code when a project is auto-added. They also open the contact,
' attachment, task and filter windows and launch client reports. Most handlers delegate to fp_
' routines of the partial class and then reset toolbar state. Page_PreRender runs after the
' handlers on every request and rebuilds client-side onclick attributes from the final enabled
' state of lnkUpdate. Navigation position lives in ViewState("rowIndex"), and checkbox preferences
' are persisted per user through gf_WriteSettings.
Imports BQTimeLock2015Netx64
Imports MeldaZa
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Client_Edit
    Inherits BasePage

#Region " Web Form Designer Generated Code "

    'Declare the controls

#End Region

    ''' <summary>
    ''' Walks txtOther and othertype in parallel by index, so othertype must have at least as many
    ''' entries as txtOther. Empty boxes are skipped, and type names other than NUMERIC, DATE and
    ''' CURRENCY (compared upper-cased) pass unchecked. At the first invalid box it registers an
    ''' alert, clears that box and returns False, leaving later boxes unexamined. It returns True
    ''' only when every non-empty box passes.
    ''' </summary>
    Private Function fp_ValidateClientOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Try
            Dim i As Int16
            For i = 0 To txtOther.Length - 1
                If txtOther(i).Text <> "" Then
                    Select Case othertype(i).ToUpper
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(i).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Please enter a valid Numeric Value.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(i).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Please enter a valid Date.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Parses with NumberStyles.Currency under the current culture,
                                ' then rewrites the box with the named Currency format. Under
                                ' en-US, "$1,234.5" parses to 1234.5 before formatting.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','Please enter a valid Currency Value. '); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next i
            Return True
        Catch ex As Exception
            ' Errors other than validation failures propagate to the caller.
            Throw ex
        End Try
    End Function

    Private Sub lnkHelp_Click(sender As Object, e As System.EventArgs) Handles lnkHelp.Click
        Session("ClientMode") = ""
    End Sub

    ''' <summary>
    ''' After saving, the buffer flag is reset and Clone/New are re-enabled only if the session
    ''' permission allows adding clients.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
        fp_HideShowControls()
        txtBufferState.Value = "0"
        ' The session value is converted implicitly to Boolean, so a missing entry (Nothing) gives
        ' False and leaves the link disabled.
        lnkClone.Enabled = Session("AllowAddNew_Client")
        lnkNew.Enabled = Session("AllowAddNew_Client")
    End Sub
    ''' <summary>
    ''' Puts the form into edit mode for an existing record: the ID is locked, Save is disabled and
    ''' Update follows the update permission. Any exception is swallowed, so a failure part-way
    ''' leaves the earlier assignments in place.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try
            txtCliID.Enabled = False
            txtCliCo.Focus()
            Session("MainImageCover") = False
            lnkClone.Enabled = Session("AllowAddNew_Client")
            lnkCancel.Enabled = True
            lnkSave.Enabled = False
            cmdContact.Enabled = True
            LnkContact.Enabled = True
            lnkUpdate.Enabled = Session("AllowUpdate_Client")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' PreRender runs after all click and change handlers, so the attributes built here reflect
    ''' whatever enabled state those handlers left behind.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
        fp_ControlAttributesClientGeneral()
        fp_ControlAttributesClientDetails()
        If Me.lnkUpdate.Enabled = True Then
            ' The ID is URL-encoded for the query string first and then JavaScript-escaped,
            ' because it ends up inside a single-quoted script literal.
            Dim strCliIDParam As String = System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(txtCliID.Text))
            cmdContact.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContact.aspx?cliID=" & strCliIDParam & "','ClientContact','status=0,top=40,left=70,toolbar=0,height=650,scrollbars=1,resizable=0,width=960');Nwnd.focus();return false;")
            LnkContact.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContact.aspx?cliID=" & strCliIDParam & "','ClientContact','status=0,top=40,left=70,toolbar=0,height=650,scrollbars=1,resizable=0,width=960');Nwnd.focus();return false;")
        Else
            ' With Update disabled, the onclick script is removed, and LnkContact then posts back
            ' to LnkContact_Click instead of opening a popup.
            cmdContact.Attributes.Remove("onclick")
            LnkContact.Attributes.Remove("onclick")
        End If

        ' Custom fields are rebuilt and rendered on every request, not only on first load.
        objCustomUIClient.CreateCustomList(False)
        objCustomUIClient.RenderCustomFields("")
        ' When cmdTasks is disabled, lnkTasks also loses its client-side handler.
        If cmdTasks.Enabled = False Then
            lnkTasks.Attributes.Remove("onclick")
        End If

    End Sub

    ''' <summary>
    ''' The layout is adjusted first, then the permission check below undoes it. When permitted and
    ''' checked, a project code is proposed from the client ID.
    ''' </summary>
    Protected Sub chkAutoAdd_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoAdd.CheckedChanged
        If chkAutoAdd.Checked = True Then
            chkAutoAdd.Style.Add("top", "19px")
            pnlAddNewProj.Style.Add("top", "42px")
            pnlAddNewProj.Visible = True
        Else
            chkAutoAdd.Style.Add("top", "61px")
            pnlAddNewProj.Visible = False
        End If
        If Session("AllowAddNew_ProjthroClient") = False Then
            ' RegisterStartupScript places the alert after the form's elements, so it runs once
            ' the page has rendered.
            Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Session("Client_CustomLabel") & "','You do not have Permission to Add new " & Session("gs_Project_CusLabels_0") & "'); </script>")
            chkAutoAdd.Checked = False
            chkAutoAdd.Style.Add("top", "61px")
            pnlAddNewProj.Visible = False
            Exit Sub
        End If
        Try
            If chkAutoAdd.Checked = True Then
                If txtCliID.Text.Trim.Length > 0 Then
                    ' A code already typed by the user is kept; a code is proposed only when the
                    ' box is empty.
                    If txtProjCode.Text.Trim.Length = 0 Then
                        Dim stc As String = txtCliID.Text.Trim
                        txtProjCode.Text = ""
                        ' stc is passed ByRef and comes back as the first client-ID-based code
                        ' whose code:phase key is unused.
                        fp_CheckDuplicateProject(stc, txtProjPhase.Text.Trim)
                        txtProjCode.Text = stc

                    End If
                    txtProjCode.Focus()
                Else
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                    txtCliID.Focus()
                End If
            Else
                txtProjCode.Text = ""
                txtProjPhase.Text = ""
                If txtCliID.Text = "" Then
                    txtCliID.Focus()
                Else
                    chkAutoAdd.Focus()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Probes the Project table for "code:phase" keys, appending a counter to the original code
    ''' (never to the previous attempt). With code "ACME" and phase "01", it checks "ACME:01", then
    ''' "ACME1:01", "ACME2:01" and so on, stopping at the first count of 0. Each attempt costs one
    ''' query.
    ''' </summary>
    Private Sub fp_CheckDuplicateProject(ByRef strProjectCode As String, ByVal strProjPhase As String)
        Try
            Dim i As Int16
            Dim AdditionalNo As Integer
            Dim strcode As String
            strcode = strProjectCode
            While (True)

                Dim strProject As String
                strProject = strcode & ":" & strProjPhase
                ' Single quotes in the key are doubled before it is embedded in the SQL literal.
                i = mdlGDataAccess.gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE projectID='" & Replace(Trim(strProject), "'", "''") & "'", Session("cnGlobal"), "Double")
                If i > 0 Then
                    AdditionalNo = AdditionalNo + 1
                    strcode = strProjectCode & AdditionalNo.ToString

                Else
                    Exit While
                End If
            End While
            ' The ByRef argument is written only after the loop ends, so an exception leaves the
            ' caller's value unchanged.
            strProjectCode = strcode
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub Linkbutton1_Click(sender As Object, e As EventArgs) Handles Linkbutton1.Click
        fp_PrintAccountTabReport()
    End Sub
    ''' <summary>
    ''' Mirrors lnkSave_Click but leaves the Clone/New links as they are.
    ''' </summary>
    Protected Sub lnkUpdate_Click(sender As Object, e As EventArgs) Handles lnkUpdate.Click
        fp_Update()
        fp_HideShowControls()
        txtBufferState.Value = "0"
    End Sub

    Protected Sub LnkContact_Click(sender As Object, e As EventArgs) Handles LnkContact.Click
        Response.Redirect("ClientContact.aspx")
    End Sub
    ''' <summary>
    ''' Pending changes are cancelled first. The active-only preference is then stored per user as
    ''' "1" or "0" under the upper-cased user ID. fp_PrintReport also reads this checkbox.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(sender As Object, e As EventArgs) Handles chk_Status.CheckedChanged
        fp_CancelCP()
        If chk_Status.Checked = True Then
            Call mdlGProc.gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_CLIENT", "1", True, UCase(Session("gs_UserID")))
        Else
            Call mdlGProc.gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_CLIENT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub
    Protected Sub lnkAttachFiles_Click(sender As Object, e As EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    ''' <summary>
    ''' Builds a window.open script for the attachment page. It is registered only when an ID is
    ''' present, so clicking with an empty ID does nothing. The session-held window parameters are
    ''' appended verbatim as the third window.open argument.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim strID As String = txtCliID.Text.Trim
        Dim strAttach As String = ""
        strAttach = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Uri.EscapeDataString(strID)
        strAttach += "&Type=" & FileAttachmentEntryType.Client & "'"
        If strID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "MyWin", strAttach & ",'FileAttach'," & Session("FileLinkingWindowsOpenParams") & ");Wnd.focus()</script>")
        End If
    End Sub

    ''' <summary>
    ''' Both filter handlers clear ReturnURL and open a filter window whose result targets the named
    ''' text box.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(sender As Object, e As EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = ""
        mdlGProc.gp_OpenFilterWindow("Employee", Me.Page, "txtMangr")
    End Sub
    Protected Sub FilterProject_Click(sender As Object, e As EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""
        mdlGProc.gp_OpenFilterWindow("Project", Me.Page, "txtcProjectID")
    End Sub

    ''' <summary>
    ''' rowIndex is incremented before the bounds check, and entries are looked up by key "CliID"
    ''' &amp; index. With five IDs and rowIndex 3, the click loads "CliID4", and since 4 &gt;= 4,
    ''' Next is disabled. An index past the end disables Next and steps back by one.
    ''' </summary>
    Protected Sub lnkNext_Click(sender As Object, e As EventArgs) Handles lnkNext.Click
        lnkPrevious.Enabled = True
        Me.ViewState("rowIndex") = Me.ViewState("rowIndex") + 1
        Try
            If Session("hashtblCliIDS").ToString <> "" Then
                If Me.ViewState("rowIndex") < DirectCast(Session("hashtblCliIDS"), System.Collections.Hashtable).Count Then
                    gridClient_EitIndexChanged(DirectCast(Session("hashtblCliIDS"), System.Collections.Hashtable)("CliID" & Me.ViewState("rowIndex")))
                    If Me.ViewState("rowIndex") >= DirectCast(Session("hashtblCliIDS"), System.Collections.Hashtable).Count - 1 Then
                        lnkNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    Me.ViewState("rowIndex") = Me.ViewState("rowIndex") - 1
                End If
            End If
            Me.ViewState("RowIndexForSelection") = CInt(Me.ViewState("RowIndexForSelection")) + 1
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of lnkNext_Click. An index below zero disables Previous and is clamped back to 0, and
    ''' reaching index 0 also disables Previous.
    ''' </summary>
    Protected Sub lnkPrevious_Click(sender As Object, e As EventArgs) Handles lnkPrevious.Click
        lnkNext.Enabled = True
        Me.ViewState("rowIndex") = Me.ViewState("rowIndex") - 1
        Try
            If Session("hashtblCliIDS").ToString <> "" Then
                If Me.ViewState("rowIndex") >= 0 Then
                    gridClient_EitIndexChanged(DirectCast(Session("hashtblCliIDS"), System.Collections.Hashtable)("CliID" & Me.ViewState("rowIndex")))
                    If Me.ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    Me.ViewState("rowIndex") = 0
                End If
            End If
            Me.ViewState("RowIndexForSelection") = CInt(Me.ViewState("RowIndexForSelection")) - 1
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub cmdViewTasks_Click(sender As Object, e As ImageClickEventArgs) Handles cmdViewTasks.Click
        fp_RedirecttoToDo()
    End Sub

    Protected Sub lnkViewTasks_Click(sender As Object, e As EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub
    Private Sub fp_RedirecttoToDo()
        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, AccessLevel.AccessFullControl) Then
            Response.Redirect("../ToDo/Tasks.aspx?ClientID=" & Server.UrlEncode(Session("cClientID")) & "&pParticularLinkedRecordID=" & Server.UrlEncode(Me.txtCliID.Text) & "&EntryType=" & 2)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Page.Title)
        End If
    End Sub

    ''' <summary>
    ''' Reuses cmdTasks_Click with Nothing arguments; that handler reads neither of them.
    ''' </summary>
    Protected Sub lnkTasks_Click(sender As Object, e As EventArgs) Handles lnkTasks.Click
        cmdTasks_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdTasks_Click(sender As Object, e As ImageClickEventArgs) Handles cmdTasks.Click
        If gf_GetSingleSecuritySetting(SecurityModuleID.ToDoTasks, AccessLevel.AccessAddNew) = False Then
            Alert.Show("You need a higher level of permissions to access this feature.", "", False, "", Page.Title)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Loads contacts whose ClientID matches the current ID, doubling quotes in the SQL, and keeps
    ''' the table in the page field dt. The empty-list label shows when the result is Nothing or has
    ''' no rows.
    ''' </summary>
    Public Sub fp_fillAdditionalContacts()
        Dim strSQL As String = "SELECT Clientcontact.CliConID,Clientcontact.CliconFName,Clientcontact.CliConLName FROM Clientcontact" & _
                               " Where ClientID='" & Replace(txtCliID.Text, "'", "''") & "'"
        Me.dt = gf_GetDataTable(Session("cnGlobal"), strSQL, 0, 0, 0, True)
        gridAdditionalContacts.DataSource = dt
        gridAdditionalContacts.DataBind()
        If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
            lblNoAdditionalContacts.Visible = False
        Else
            lblNoAdditionalContacts.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The report path is ReportsPath plus a name that starts with a backslash. When chk_Status is
    ''' checked, a {Table.Field} selection formula limits the report to Active or Main clients.
    ''' Otherwise the filter string is empty.
    ''' </summary>
    Private Sub fp_PrintReport(reportName As String)
        Dim strRptPath As String = Session("ReportsPath") & reportName
        Dim sqlCondition = ""
        If chk_Status.Checked = True Then sqlCondition = "({Client.Status}='Active' OR {Client.Status}='Main')"
        mdlReports.gp_PrintReportWithFilters(strRptPath, sqlCondition, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' This handler and the seven that follow differ only in the report path they pass to
    ''' fp_PrintReport.
    ''' </summary>
    Private Sub lnkPrintClientDetailList_Click(sender As Object, e As EventArgs) Handles lnkPrintClientDetailList.Click
        fp_PrintReport("\Client\Client List(detail).rpt")
    End Sub

    Private Sub lnkPrintClientList_Click(sender As Object, e As EventArgs) Handles lnkPrintClientList.Click
        fp_PrintReport("\Client\Client List.rpt")
    End Sub

    Private Sub lnkPrintClientWorkInHand_Click(sender As Object, e As EventArgs) Handles lnkPrintClientWorkInHand.Click
        fp_PrintReport("\Billing\Work In Hand By Client(dd).rpt")
    End Sub

    Private Sub lnkPrintClientInvRegister_Click(sender As Object, e As EventArgs) Handles lnkPrintClientInvRegister.Click
        fp_PrintReport("\Billing\Invoice Register by Client-Master Project.rpt")
    End Sub

    Private Sub lnkPrintClientGraphServices_Click(sender As Object, e As EventArgs) Handles lnkPrintClientGraphServices.Click
        fp_PrintReport("\Billing\Graph Services By Client.rpt")
    End Sub

    Private Sub lnkPrintClientTranDetails_Click(sender As Object, e As EventArgs) Handles lnkPrintClientTranDetails.Click
        fp_PrintReport("\Client\Client Transaction Details.rpt")
    End Sub

    Private Sub lnkPrintClientRetainerStatus_Click(sender As Object, e As EventArgs) Handles lnkPrintClientRetainerStatus.Click
        fp_PrintReport("\Payment\Retainer status by client.rpt")
    End Sub

    Private Sub lnkPrintClientTESummary_Click(sender As Object, e As EventArgs) Handles lnkPrintClientTESummary.Click
        fp_PrintReport("\TimeExpense\Time & Expense Summarized By Client(dd).rpt")
    End Sub

    ''' <summary>
    ''' Stored as "True" or "False" via Boolean.ToString, unlike the "1"/"0" of SHOW_ACTIVE_CLIENT,
    ''' and under the user ID as-is, not upper-cased.
    ''' </summary>
    Private Sub chkFilters_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilters.CheckedChanged
        Dim sValue As Boolean = chkFilters.Checked
        Call mdlGProc.gf_WriteSettings(Session("cnGlobal"), "FILTER_SWITCH_CLIENT", sValue.ToString, True, Session("gs_UserID").ToString)
    End Sub
End Class
