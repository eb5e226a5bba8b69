' Fills the time-entry editing panel of the TC1_AJAX page from one entry, chosen either by the
' "TEID" query string or by the selected row of gridTE. The entry is loaded through
' BQWS_TimeEntry.TimeEntry over the session connection, and its fields are copied into the page
' controls. The method then decides which update, delete and attach links are enabled by layering
' session permission flags over the entry's bill status, approval, submission state, closing date,
' vendor-bill links and payables links. Later checks override earlier ones, so their order
' matters. The file also saves the screen's display options as one comma-separated string per
' user.
Imports BQMM_Common_2014.BQMMENUMS

Imports System
Imports System.ComponentModel

Imports System.Drawing
Imports System.IO.Directory
Imports System.Net.Mail
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpServerUtility
Imports System.Web.SessionState
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports System.Convert


Imports BQMM_Common_2014

Partial Class TC1_AJAX
    Inherits System.Web.UI.Page

    Public Sub FillTimeEntryDetails()
        ' Time Entry details from grid / Calender Controller
        ' by clicking on an Entry on Grid or Calender.
        ' Then a event published to fill it to TE Control page.

        ViewState("TELinkedToAP") = Nothing

        ' Marks in session state that the screen now shows an existing entry for editing rather
        ' than a new one.
        Session("TCViewMode") = "Edit"

        Dim SelectedValue As Object
        Dim SearchString As String
        Dim lv_TEID As String
        Dim lv_strSql As String
        Dim lv_TotalNumber As String
        Dim lv_Display As Short
        Dim lv_strdate As String

        'make the editing controls accessible (enable)
        fp_HideEditPanel(False)


        ' When a TEID comes in the query string, txtTEID is left as it is; otherwise the ID comes
        ' from column index 2 of the selected grid row, and a blank cell ends the method before
        ' any control is filled.
        If Not Request.QueryString("TEID") Is Nothing Then
            ' Check If Form called by Query String

        Else
            If gridTE.SelectedItem.Cells(2).Text = String.Empty Then Exit Sub
            txtTEID.Text = gridTE.SelectedItem.Cells(2).Text
        End If

        txtActivity.Visible = True
        txtEmpProj2.Visible = True
        txtTEDate.Visible = True

        'Retrieving the data
        'then filling up the controls with the data

        '***************** Start of Data Retrieval code ****************

        Dim TE As BQWS_TimeEntry.TimeEntry

        ' A provider value of "JET", in any letter case, selects Access mode; every other value
        ' selects SQL mode.
        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        ' The query-string TEID takes precedence over the grid selection, the same order as the
        ' check above.
        If Request.QueryString("TEID") IsNot Nothing Then
            TE.TEID = Request.QueryString("TEID").ToString()
        Else
            TE.TEID = gridTE.SelectedItem.Cells(2).Text
        End If

        ' If the entry cannot be loaded, update and delete are disabled and the method stops,
        ' leaving the other controls as they were.
        If Not TE.GetTimeEntryDetails("") Then
            lnkUpdate.Enabled = False
            lnkDelete.Enabled = False
            Exit Sub
        End If

        txtTEDate.Text = TE.TEDate


        ' With view index 0 or 2 the first box shows the employee and the second the project; any
        ' other view swaps them.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtEmpProj2.Text = TE.ProjectID
            txtEmpProj.Text = TE.EmployeeID
        Else
            txtEmpProj.Text = TE.ProjectID
            txtEmpProj2.Text = TE.EmployeeID
        End If

        txtProjectName.Text = TE.ProjectName
        txtActivity.Text = TE.ActivityID

        txtaHours.Text = TE.aHours
        txtTEHours.Text = TE.TEHours

        ' Filling Start time and End time

        Dim ltime As DateTime
        SelectedValue = Nothing
        SearchString = ""
        ' Times are formatted as "h:mm tt" with the invariant culture, so 9:05 in the morning
        ' becomes "9:05 AM" and must match a dropdown item value exactly; with no match the
        ' dropdown keeps its current selection. The stop time below follows the same steps.
        If TE.StartTime.HasValue Then
            ltime = TE.StartTime.Value
            SearchString = ltime.ToString("h:mm tt", DateTimeFormatInfo.InvariantInfo)
            SelectedValue = ddStartTime.Items.FindByValue(SearchString)
            If Not (SelectedValue Is Nothing) Then
                ddStartTime.SelectedValue = SelectedValue.ToString
            End If
        End If

        If TE.StopTime.HasValue Then
            ltime = TE.StopTime.Value
            SearchString = ltime.ToString("h:mm tt", DateTimeFormatInfo.InvariantInfo)
            SelectedValue = ddStopTime.Items.FindByValue(SearchString)
            If Not (SelectedValue Is Nothing) Then
                ddStopTime.SelectedValue = SelectedValue.ToString
            End If
        End If
        ' Filling Start time and Stop Time - Ends

        txtTECostRate.Text = TE.CostRate
        txtTEBillRate.Text = TE.BillRate
        txtTETax1.Text = TE.Tax1
        txtTETax2.Text = TE.Tax2
        txtTETax3.Text = TE.Tax3

        txtTEMemo.Text = TE.Memo
        txtTEDescription.Text = TE.Description

        ' Check Box of Employee
        chkBillable.Checked = IIf(TE.Billable = 0, False, True)
        ' Numeric flags map to check boxes with zero as unchecked and any other value as checked;
        ' approval is read again further down, just before the approval rules.
        chkApproved.Checked = IIf(TE.IsApproved = 0, False, True)
        chkOT.Checked = TE.IsOverTime
        chkXtra.Checked = IIf(TE.ExtraWork = 0, False, True)

        chkComp.Checked = IIf(TE.IsCompTime = 0, False, True)
        ' Any non-zero approval status checks the submit box, so statuses 1 and 3, tested later,
        ' both show as submitted.
        chkSubmit.Checked = IIf(TE.ApprovalStatus = 0, False, True)

        ' Custom fields
        If Session("HasCustomField1") = "True" Then txtTEOther1.Text = TE.TEOther1
        ' Only the first TE custom field depends on the HasCustomField1 session flag; Other1 to
        ' Other6 are always copied.
        txtOther1.Text = TE.Other1
        txtOther2.Text = TE.Other2
        txtOther3.Text = TE.Other3
        txtOther4.Text = TE.Other4
        txtOther5.Text = TE.Other5
        txtOther6.Text = TE.Other6

        chkMemoOnJournal.Checked = TE.ShowMemoOnJournal
        chkMemoOnInvoice.Checked = TE.ShowMemoOnInvoice

        chkFlag1.Checked = IIf(TE.Flag1 = 0, False, True)
        chkFlag2.Checked = IIf(TE.Flag2 = 0, False, True)
        chkFlag3.Checked = IIf(TE.Flag3 = 0, False, True)
        txtClassification.Text = TE.TEClassification

        ' Account Fields
        If Not Session("TcSVIncomeExpenseAccountTableAJAX") Is Nothing Then
            Dim dtIncomeExpenseAccounts As DataTable
            dtIncomeExpenseAccounts = Session("TcSVIncomeExpenseAccountTableAJAX")
            If Not dtIncomeExpenseAccounts Is Nothing Then
                If dtIncomeExpenseAccounts.Rows.Count > 0 Then
                    Dim lv_AccountID As DataRow
                    ' Both account boxes are cleared first so values from a previously shown entry
                    ' do not remain when the new entry has no account.
                    txtIncomeAccount.Text = ""

                    txtExpenseAccount.Text = ""

                    ' An empty ID or "12000" leaves the box blank. Otherwise the account ID is
                    ' looked up in the cached table and its "ID" column is shown; if no row
                    ' matches, indexing the empty result throws and the catch shows the raw
                    ' account ID instead.
                    If TE.TEIncomeAccountID <> "" AndAlso TE.TEIncomeAccountID <> "12000" Then
                        Try
                            lv_AccountID = dtIncomeExpenseAccounts.Select("AccountID = '" & TE.TEIncomeAccountID & "'")(0)
                            txtIncomeAccount.Text = lv_AccountID("ID")
                        Catch ex As Exception
                            txtIncomeAccount.Text = TE.TEIncomeAccountID
                        End Try

                    End If
                    If TE.TEExpenseAccountID <> "" AndAlso TE.TEExpenseAccountID <> "12000" Then
                        Try
                            lv_AccountID = dtIncomeExpenseAccounts.Select("AccountID='" & TE.TEExpenseAccountID & "'")(0)
                            txtExpenseAccount.Text = lv_AccountID("ID")
                        Catch ex As Exception
                            txtExpenseAccount.Text = TE.TEExpenseAccountID
                        End Try

                    End If
                    lv_AccountID = Nothing
                End If
            End If
            dtIncomeExpenseAccounts = Nothing
        End If
        hdnClassID.Value = TE.ClassID
        txtClass.Text = TE.ClassName

        ' Update and delete start enabled, and each block below may narrow or restore them; the
        ' last block to touch a link decides its final state.
        lnkUpdate.Enabled = True
        lnkDelete.Enabled = True

        ' Status "P" checks the bill-status box. Editing then depends first on
        ' gi_TEAllowBilledEdit, and when that allows it, update and delete still follow the
        ' general update and delete permissions. Any other status unchecks the box and uses only
        ' the general permissions.
        If TE.BillStatus = "P" And TE.BillStatus <> "" Then
            chkBillStatus.Checked = True
            If Session("gi_TEAllowBilledEdit") = False Then
                lnkUpdate.Enabled = False
                lnkDelete.Enabled = False
                'Enable Attach Files
                lnkAttachFiles.Enabled = True


            Else
                'update
                If Session("giTEAllowUpdate") = True Then
                    lnkUpdate.Enabled = True
                    'Enable Attach Files
                    lnkAttachFiles.Enabled = True

                Else
                    lnkUpdate.Enabled = False
                    lnkAttachFiles.Enabled = True

                End If

                'delete 
                If Session("giTEAllowDelete") = True Then
                    lnkDelete.Enabled = True
                Else
                    lnkDelete.Enabled = False
                End If

            End If
        Else
            chkBillStatus.Checked = False
            If Session("giTEAllowUpdate") = True Then
                lnkUpdate.Enabled = True
                'Enable Attach Files
                lnkAttachFiles.Enabled = True

            Else
                lnkUpdate.Enabled = False
                lnkAttachFiles.Enabled = True

            End If

            If Session("giTEAllowDelete") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If
        End If
        ' For approved entries, gi_TEAllowPostedEdit gates both links; when allowed, the general
        ' update and delete permissions decide.
        chkApproved.Checked = IIf(TE.IsApproved = 0, False, True)
        If chkApproved.Checked = True Then
            If Session("gi_TEAllowPostedEdit") = True Then
                If Session("giTEAllowUpdate") = True Then
                    lnkUpdate.Enabled = True
                Else
                    lnkUpdate.Enabled = False
                End If
                If Session("giTEAllowDelete") = True Then
                    lnkDelete.Enabled = True
                Else
                    lnkDelete.Enabled = False
                End If
            Else
                lnkUpdate.Enabled = False
                lnkDelete.Enabled = False
                'Enable Attach Files
                lnkAttachFiles.Enabled = True
            End If
        End If

        ' Status "L" locks the form and then applies setSecurity, which runs after the lock,
        ' before further disabling the overtime, extra-work and billable boxes. Otherwise the form
        ' is unlocked, and a non-empty ShowTimeEntryDetails query value disables New.
        If TE.BillStatus = "L" Then
            fp_LockForEdit(True)
            setSecurity()
            chkOT.Enabled = False
            chkXtra.Enabled = False
            chkBillable.Enabled = False
        Else
            fp_LockForEdit(False)
            setSecurity()

            If Not Request.QueryString("ShowTimeEntryDetails") Is Nothing Then
                If Request.QueryString("ShowTimeEntryDetails") <> "" Then
                    lnkNew.Enabled = False
                End If
            End If


        End If


        ' Save stays off until the user starts editing, while Cancel is available at once.
        lnkSave.Enabled = False
        lnkCancelAll.Enabled = True

        Try

            ' The ID is taken from the query string only when no grid row is selected.
            ' Guid.TryParse rewrites it in canonical form, so only GUID text is placed into the
            ' SQL below; a value that does not parse is replaced by the empty GUID text.
            If gridTE.SelectedItem Is Nothing And Not Request.QueryString("TEID") Is Nothing Then
                lv_TEID = Request.QueryString("TEID")
            Else
                lv_TEID = gridTE.SelectedItem.Cells(2).Text
            End If

            Dim lv_TEGuid As Guid
            If Guid.TryParse(lv_TEID, lv_TEGuid) Then
                lv_TEID = lv_TEGuid.ToString()
            Else
                lv_TEID = Guid.Empty.ToString()
            End If

            ' SQL Server compares the ID as a quoted braced string and counts non-null vendor bill
            ' IDs, or non-empty ones when IsSQL2000 is set; Access uses an unquoted braced GUID
            ' literal.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lv_strSql = "SELECT COUNT(TEID) FROM TimeEntry WHERE TEID = '{" & lv_TEID & "}'  AND VendorBillID IS NOT NULL;"
                If Session("IsSQL2000") = True Then
                    lv_strSql = "SELECT COUNT(*) FROM TimeEntry WHERE TEID = '{" & lv_TEID & "}' AND VendorBillID <>''  "
                End If

            Else
                lv_strSql = "SELECT COUNT(TEID) FROM TimeEntry WHERE TEID = {" & lv_TEID & "}  AND VendorBillID IS NOT NULL;  "
            End If
            lv_TotalNumber = ""
            lv_TotalNumber = gf_ExecuteQueryScalar(lv_strSql, Session("cnGlobal"))
            ' A count above zero shows the vendor-bill icon, which opens the vendor bills window
            ' for the value in txtEmpProj. Any exception in this block, such as CInt failing on
            ' the scalar result, is swallowed and the icon keeps its previous state.
            If CInt(lv_TotalNumber) > 0 Then
                lv_Display = 1
                lblVB.Visible = True
                imgVB.Visible = True
                'Image active, open VB with parameteres of the entry in TE
                imgVB.ImageUrl = "~/Theme/CustomImages/VendorBills.PNG"
                imgVB.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?teVendorID=" & fp_ScriptUrlValue(txtEmpProj.Text) & "&VBcaldFrm=TEEL');Nwnd.focus();")
            Else
                imgVB.ImageUrl = ""
                imgVB.Attributes.Remove("onclick")
                lblVB.Visible = False
                imgVB.Visible = False
            End If

        Catch ex As Exception

        End Try

        ' Ticks the selection box in the chosen grid row so the grid matches the loaded entry.
        If Not gridTE.SelectedItem Is Nothing Then
            Dim chkTE As CheckBox
            chkTE = CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox)
            chkTE.Checked = True
        End If

        ' Repeats the billed-entry restriction using the check box state, undoing any enabling
        ' done by the approval block above.
        If chkBillStatus.Checked = True And Session("gi_TEAllowBilledEdit") = False Then

            lnkUpdate.Enabled = False
            lnkDelete.Enabled = False
            'Enable Attach Files
            lnkAttachFiles.Enabled = True

        End If

        If TE.BillStatus <> "" Then


            ' Statuses "P" and "B" count as billed here. Without billed-edit permission update is
            ' off; with it, update is re-enabled only when the general update permission allows
            ' it, and delete is left as earlier blocks set it.
            If TE.BillStatus = "P" Or TE.BillStatus = "B" Then


                If Session("gi_TEAllowBilledEdit") = False Then
                    lnkUpdate.Enabled = False
                    'Enable Attach Files
                    lnkAttachFiles.Enabled = True

                Else
                    If Session("giTEAllowUpdate") = True Then
                        lnkUpdate.Enabled = True
                        'Enable Attach Files
                        lnkAttachFiles.Enabled = True

                    End If
                End If

            End If
        End If

        ' An approval value of -1, the numeric form of True, with a non-empty status other than
        ' "P" or "B" is gated by gi_TEAllowPostedEdit in the same way.
        If TE.IsApproved = -1 Then
            If TE.BillStatus <> "" Then
                'check bill status for P or B
                If TE.BillStatus <> "P" And TE.BillStatus <> "B" Then
                    If Session("gi_TEAllowPostedEdit") = False Then
                        lnkUpdate.Enabled = False
                        'Enable Attach Files
                        lnkAttachFiles.Enabled = True
                    Else
                        If Session("giTEAllowUpdate") = True Then
                            lnkUpdate.Enabled = True
                            'Enable Attach Files
                            lnkAttachFiles.Enabled = True
                        End If
                    End If
                End If
            End If
        End If

        ' Submitted entries, with status 1 or 3, lose both update and delete unless
        ' giAllowEditSubmittedTE allows editing them.
        If TE.ApprovalStatus = 1 OrElse TE.ApprovalStatus = 3 Then
            If Session("giAllowEditSubmittedTE") = False Then
                lnkUpdate.Enabled = False
                lnkDelete.Enabled = False
                'Enable Attach Files
                lnkAttachFiles.Enabled = True
            End If
        End If

        ' An entry dated on or before the session closing date loses update but keeps delete. Both
        ' values go through CDate, so they must be dates the current culture can read.
        lv_strdate = ""
        lv_strdate = txtTEDate.Text.Trim()
        If Not Session("gs_ClosingDate") Is Nothing Then
            If Session("gs_ClosingDate").ToString().Trim() <> "" Then
                If CDate(lv_strdate) <= CDate(Session("gs_ClosingDate")) Then
                    lnkUpdate.Enabled = False
                    'Enable Attach Files
                    lnkAttachFiles.Enabled = True
                End If
            End If
        End If

        ' The workflow link uses the TEID in the text box when present, otherwise a non-empty
        ' query-string TEID; with neither, the href keeps whatever it had before.
        If txtTEID.Text <> "" Then
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & fp_ScriptUrlValue(txtTEID.Text.Trim()) & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        ElseIf Not Request.QueryString("TEID") Is Nothing Then
            If Request.QueryString("TEID") <> String.Empty Then
                lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & fp_ScriptUrlValue(Request.QueryString("TEID")) & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            End If
        End If
        fp_PopulateClassification()
        ' A payables link takes priority over the transaction check. Every branch registers its
        ' script under the same "Alert1Message" key, and only one branch runs per call. The
        ' argument passed to disableElementsOnBilledEntry tells the client how much of the form to
        ' disable.
        ViewState("TELinkedToAP") = gf_TEELLinkedToAP(TE.TEID, "")
        If ViewState("TELinkedToAP") = True Then
            Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), _
                                "Alert1Message", _
                                "<script language=Javascript>disableElementsOnBilledEntry('LinkedToAP'); </script>")
        ElseIf Not String.IsNullOrEmpty(TE.TransactionID) Then

            ' A non-empty TransactionID marks the entry as billed for client-side code, whatever
            ' its bill status.
            hdnisBilledSelected.Value = "True"

            If Session("gi_TEAllowBilledEdit") = False Then

                lnkUpdate.Enabled = False
                'Enable Attach Files
                lnkAttachFiles.Enabled = True
                Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), _
                                     "Alert1Message", _
                                     "<script language=Javascript>disableElementsOnBilledEntry('Disable All'); </script>")
            Else
                If Session("giTEAllowUpdate") = True Then
                    lnkUpdate.Enabled = True
                    'Enable Attach Files
                    lnkAttachFiles.Enabled = True
                    Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), _
                                         "Alert1Message", _
                                         "<script language=Javascript>disableElementsOnBilledEntry(''); </script>")
                End If
            End If

        Else

            hdnisBilledSelected.Value = "False"

        End If

    End Sub

    ''' <summary>
    ''' The value is URL-encoded, then made safe inside a quoted script string, then each "%"
    ''' becomes "%25" because the browser percent-decodes a javascript: URL once before running it.
    ''' For example "A&amp;B" becomes "A%26B", then "A%2526B", which the browser decodes back to
    ''' "A%26B" for window.open. A null value gives an empty string.
    ''' </summary>
    Private Shared Function fp_ScriptUrlValue(ByVal value As String) As String
        ' Query value placed in a quoted script string inside a javascript: URL
        If value Is Nothing Then Return String.Empty
        Return HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(value)).Replace("%", "%25")
    End Function

    ''' <summary>
    ''' Builds one comma-separated string whose field positions must match the order the settings
    ''' are read back in: 13 fields, or 15 when the period is "Custom" and the from and to dates are
    ''' added. Check boxes are written through CInt, so True is stored as -1 and False as 0.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        ' Aim     : To store display settings
        ' Section : Time Entry
        Dim lv_ValueString As String
        Dim lv_UserID As String

        Try

            ' The user ID is stored in upper case, so settings are keyed per user regardless of
            ' letter case.
            lv_UserID = Session("gs_UserID").ToUpper()
            lv_ValueString = ""

            lv_ValueString = cmbViewBy.SelectedIndex
            lv_ValueString = lv_ValueString & "," & txtEmpProj.Text.Trim
            lv_ValueString = lv_ValueString & "," & cmbPeriod.SelectedIndex
            lv_ValueString = lv_ValueString & "," & txtPeriodIncludeDate.Text.Trim
            ' Part II ::
            ' New Settings for Default Show option in Time and Expense Screen
            'type
            lv_ValueString = lv_ValueString & ",1"
            'year
            lv_ValueString = lv_ValueString & ",2013"

            lv_ValueString = lv_ValueString & "," & ddRows.SelectedIndex

            lv_ValueString = lv_ValueString & "," & CInt(chkFilters.Checked)
            lv_ValueString = lv_ValueString & "," & CInt(chkMatchByName.Checked)
            lv_ValueString = lv_ValueString & "," & CInt(chkShowTotals.Checked)
            lv_ValueString = lv_ValueString & "," & CInt(chkSetStartTime.Checked)
            lv_ValueString = lv_ValueString & "," & CInt(chkShowControlHours.Checked)

            lv_ValueString = lv_ValueString & "," & ddApplyFilters.SelectedIndex
            If cmbPeriod.SelectedValue = "Custom" Then
                lv_ValueString = lv_ValueString & "," & txtDateFrom.Text.Trim
                lv_ValueString = lv_ValueString & "," & txtDateTo.Text.Trim
            End If

            ' The session connection is cast to OleDbConnection for the write. Any failure,
            ' including a missing user ID, is swallowed so that saving settings never interrupts
            ' the page.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TCSV_DisplaySettings", lv_ValueString, True, lv_UserID)

        Catch ex As Exception

        End Try

    End Sub

End Class
