' Supports quick adding and editing of time entries, searching the time entry grid, and approving
' the checked grid rows in bulk. A quick entry copies its fields into the main entry form
' controls, passes control to the page's update or save routine, and then refreshes the grid at
' its current page. Approval loads each checked entry, marks it approved using increment values
' and settings taken from Session, updates it, writes a workflow record and notifies the employee.
' Helper functions check entry dates against session limits, read project lock and contract type
' flags, and test contract stop limits before a paste. Shared state lives in Session keys and in
' the ViewState "CurrentList" table.
Imports System.Data.OleDB
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web.UI
Imports System.Math
Imports Microsoft.Exchange
Imports Microsoft.Exchange.WebServices.Autodiscover
Imports Microsoft.Exchange.WebServices.Data
Imports System.Collections.Generic
Imports BQData

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    '######################### NEW PASTE FUCTIONS- Start

    Private Function fp_AllowBeyondSysTime(ByVal ls_TEDate As String) As Boolean
        Dim li_Diff, li_NumOldestDay, li_NumGreaterDay As Integer
        Dim ls_Alert As String
        ' li_Diff is today minus the entry date in days, so a past entry is positive and a future
        ' one is negative. For example, an entry from 10 days ago with DATE_ENT_OLDER of 7 gives
        ' 10 > 7 and is refused, while an entry 3 days ahead with DATE_ENT_GREATER of 2 gives -3,
        ' and Abs(-3) = 3 > 2, so it is also refused.
        li_Diff = DateDiff(DateInterval.Day, CDate(ls_TEDate), CDate(Now().ToShortDateString))
        ' The day limits only apply when this session flag is False; otherwise every date returns
        ' True.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            li_NumOldestDay = Session("DATE_ENT_OLDER")
            li_NumGreaterDay = Session("DATE_ENT_GREATER")
            Select Case li_Diff
                Case Is = 0
                Case Is > 0
                    If li_Diff > li_NumOldestDay Then
                        ls_Alert = "Your security settings restrict you from recording a time entry "
                        ls_Alert += "that is more than " & li_NumOldestDay & " days old."
                        ' Both refusal branches register their alert under the same startup script
                        ' key, so it runs when the returned page loads.
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & ls_Alert & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    If Math.Abs(li_Diff) > li_NumGreaterDay Then
                        ls_Alert = "Your security settings restrict you from recording a time entry "
                        ls_Alert += "that is more than " & li_NumGreaterDay & " days in advance."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','" & ls_Alert & "') </script>")
                        Return False
                    End If
            End Select

        End If
        Return True

    End Function
    Private Function PreventEntries(ByVal projID As String) As Boolean
        Dim lwc_LockUser As String

        ' Quotes in the ID are doubled before the ID is placed in the SQL text.
        lwc_LockUser = gf_ExecuteQueryScalar("SELECT PreventTEEL FROM Project WHERE ProjectID='" + projID.Trim.Replace("'", "''") + "'", Session("CnGlobal"))
        ' An empty result means no lock, so the function returns False; any other value is
        ' converted to Boolean.
        If lwc_LockUser <> "" Then
            Return CType(lwc_LockUser, Boolean)
        End If
        Return False
    End Function
    Private Function ProjContractType(ByVal projID As String) As String
        ' Action: Return the Project Contract Type for the Selected Time Entry
        Dim lo_value As String = gf_ExecuteQueryScalar("Select ProjectConType from project where ProjectID='" + projID.Trim.Replace("'", "''") + "'", Session("CnGlobal"))

        ' An empty contract type falls back to "Hourly".
        If lo_value <> "" Then
            Return CType(lo_value, String)
        Else
            ' Future Default Value
            Return "Hourly"
        End If
    End Function
    Private Function ff_ExceededToStopLimitPasteTE(ByVal obj As WebSuite.BQWS_TimeEntry.TimeEntry) As Boolean
        'Action: Return a Boolean Value if True then, deny the paste
        Dim lb As Boolean = False

        ' A True result from LockAtContractAmount means the contract stop limit is reached, so
        ' obj.ReturnMessage is shown and True tells the caller to deny the paste.
        If obj.LockAtContractAmount(0, True) Then
            Alert.Show(obj.ReturnMessage, "", False, "", Me.Page.Title)
            lb = True
        Else
            lb = False
        End If

        Return lb

    End Function

    '######################## NEW PASTE FUNCTIONS- End
    Private Sub btnQEAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQEAdd.Click
        ' The original ID is kept so the Catch block can put it back. A failed add then leaves no
        ' newly made GUID in the field that would send the next click down the update path.
        Dim ls_OrigQETEID As String = txtQETEID.Value
        Try
            ' Assign the hours to be = to the Aprroved Hours if the text box is disabled ie
            ' the hours have been locked to a certain value

            If txtTEMemo.Text <> String.Empty Then
                txtTEMemo.Text = ""
            End If
            txtEmpProj2.Text = txtQEEmpProj.Text.Trim
            txtActivity.Text = txtQEActivity.Text
            txtTEDescription.Text = txtQEDescription.Text
            ' A non-empty hidden ID means an existing entry is being edited; an empty one means a
            ' new entry.
            If txtQETEID.Value <> "" Then
                'Update time entry
                If hdnQEAHrs_original.Value = hdnQEBHrs_original.Value Then
                    txtaHours.Text = txtQEAHrs.Text
                    txtTEHours.Text = txtQEAHrs.Text
                    If chkQEBillable.Enabled = False Then
                        chkBillable.Checked = CType(hdnOldBillable.Value, Boolean)
                    Else
                        chkBillable.Checked = chkQEBillable.Checked
                    End If
                    If chkQEApprove.Enabled = False Then
                        chkApproved.Checked = CType(hdnOldApproved.Value, Boolean)
                    Else
                        chkApproved.Checked = chkQEApprove.Checked
                    End If
                Else
                    txtaHours.Text = txtQEAHrs.Text
                    txtTEHours.Text = hdnQEBHrs_original.Value
                End If
                fp_cmdUpdateClick(Nothing)
            Else
                'Add new time entry
                txtQETEID.Value = System.Guid.NewGuid.ToString
                ' A new entry gets the same value for approved and billable hours and takes both
                ' check boxes straight from the quick-entry form.
                txtaHours.Text = txtQEAHrs.Text
                txtTEHours.Text = txtQEAHrs.Text
                chkBillable.Checked = chkQEBillable.Checked
                chkApproved.Checked = chkQEApprove.Checked

                'Call save 
                fp_SaveClick(True)
            End If
            'Refresh TE list
            fp_Refresh(gridTE.CurrentPageIndex)


            ' The quick-entry fields are reset so the next click is treated as an add.
            txtQETEID.Value = ""
            txtQEAHrs.Text = ""
            chkQEApprove.Checked = False
        Catch ex As Exception
            txtQETEID.Value = ls_OrigQETEID
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub

#Region "Clear Filters focus"

    Private Sub fp_ClearAll()
        ' removes any employee, vendor filters
        chkFilters.Checked = False
        ' Each cached filter table in Session is dropped along with the project manager filter, so
        ' lists and queries no longer carry the earlier filters.
        Session("TcSVEmpVenTableAJAX") = Nothing
        Session("TcSVEmployeeTableAJAX") = Nothing
        Session("TcSVVendorTableAJAX") = Nothing
        Session("TcSVProjectTableAJAX") = Nothing
        Session("TcSVActivityTableAJAX") = Nothing
        Session("TcSVIncomeExpenseAccountTableAJAX") = Nothing

        Context.Session("gs_ProjManagerFilter") = Nothing

    End Sub
#End Region

#Region "Search"

    Private Sub fp_Search()
        Dim larrKey() As String
        Dim lstrValue As String

        ' View modes 0 and 2 search the project columns; every other mode searches by employee ID
        ' instead.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            Dim larr_Temp() As String = {"TimeEntry.ProjectID", "TimeEntry.ProjectName", "TimeEntry.ActivityID", "TimeEntry.TEDescription"}
            larrKey = larr_Temp
        Else
            Dim larr_Temp() As String = {"TimeEntry.EmployeeID", "TimeEntry.ProjectName", "TimeEntry.ActivityID", "TimeEntry.TEDescription"}
            larrKey = larr_Temp
        End If
        ' The search text comes from the posted form field named by postEventArgumentID; a missing
        ' field counts as empty.
        lstrValue = IIf(Request.Form(postEventArgumentID) Is Nothing, String.Empty, Request.Form(postEventArgumentID))

        ' Empty search text restores the full listing and drops the cached search result.
        If lstrValue = "" Then
            fp_CallRefresh()
            Me.ViewState("CurrentList") = Nothing
        Else
            ' The query is the session select, where, employee filter and project manager filter
            ' strings joined in that order, matched as whole values.
            f_dt = gf_QuickSearch(Session("TCSV_Select") & _
                                  Session("TCSV_Where") & _
                                  Session("gs_EmpFilter") & _
                                  Session("gs_ProjManagerFilter"), _
                                  lstrValue, larrKey, "MATCH_WHOLE")

            If f_dt IsNot Nothing Then
                ' The result replaces the previous listing, so paging restarts at page 0, and an
                ' empty result still gets a virtual count of 1.
                gridTE.CurrentPageIndex = 0
                gridTE.VirtualItemCount = f_dt.Rows.Count
                If f_dt.Rows.Count = 0 Then gridTE.VirtualItemCount = 1
                BindGrid(gridTE, f_dt, True)
                ' The search result is kept in ViewState so later postbacks work against the same
                ' list.
                Me.ViewState("CurrentList") = f_dt
                fp_ShowHideHoursColumns()
                ' Color code any denied timeentries
                fp_ColorCoding()
                gp_BindSubmitImages(f_dt, gridTE, False)
                ' Bind the Image for Vendor Bill Submit
                fp_Bind_VendorBillImage()

                gridTE.SelectedIndex = -1
            End If
        End If

    End Sub

#End Region

    Private Sub fp_ApproveTime()
        Dim i As Integer = 0
        ' Any non-empty ShowTimeEntryDetails query value blocks approval entirely, whatever rows
        ' are checked.
        If Not Request.QueryString("ShowTimeEntryDetails") Is Nothing Then
            If Request.QueryString("ShowTimeEntryDetails") <> "" Then
                Alert.Show("Billed Time entry(s) cannot be approved", "", False, "", Me.Page.Title)
                Exit Sub
            End If
        End If
        '-----------------------------------------------------------------
        ' Only Certain TE can be submitted here.
        ' Cannot be: Posted, On Hold, Pending Billed , Not on WF not pending cant be apprive
        '-----------------------------------------------------------------
        Dim ls_TeId(gridTE.Items.Count - 1) As String
        Dim item As DataGridItem
        Dim ctr As CheckBox
        Try
            For Each item In gridTE.Items
                ' Each row's checkbox is read as the second control in cell 1, and the entry ID is
                ' read from the text of cell 2.
                ctr = item.Cells(1).Controls(1)
                If ctr.Checked Then
                    ls_TeId(i) = item.Cells(2).Text
                    Dim LO_TE As BQWS_TimeEntry.TimeEntry = Nothing
                    ' The JET provider selects the Access database type; any other provider uses
                    ' SQL.
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        LO_TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                    Else
                        LO_TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                    End If
                    LO_TE.TEID = ls_TeId(i)
                    ' i advances only when the entry's details load, so a row that fails to load
                    ' has its ID slot overwritten by the next checked row.
                    If LO_TE.GetTimeEntryDetails(LO_TE.TEID) Then
                        With LO_TE
                            .IsApproved = True
                            .ApprovedBy = Session("gs_UserID")
                            ' Missing increment values default to "15" and "0.25", and the minimum
                            ' increment default is written back to Session.
                            .SSTimeIncr = If(System.Web.HttpContext.Current.Session("SSTimeIncr") Is Nothing, "15", System.Web.HttpContext.Current.Session("SSTimeIncr") & "")
                            If Session("MinTimeIncrement") = "" Then
                                Session("MinTimeIncrement") = "0.25"
                            End If
                            .MinimumTimeIncrement = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))))
                            .EvaluateTEBillableOnly = CBool(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, ""))
                            .EvaluateApplyToBHoursOnly = CBool(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, ""))
                            Dim hoursVal As Double = .aHours
                            ' The workflow record and the employee notification are only produced
                            ' when the update succeeds.
                            If .UpdateTimeEntry(hoursVal) Then

                                gf_WriteToWorkFlow(LO_TE.TEID, 8, 2, Session("gs_userID").ToString.Trim, LO_TE.EmployeeID, "",
                                                  "Billing and Payroll", Nothing, Nothing, "", -1)
                                ' Send Notificaiton to Employee Only
                                Dim arrEmailUsers() As String = Nothing
                                If LO_TE.EmployeeID <> "" Then
                                    If gf_BuildListOfUsersForEmailAndNotification(arrEmailUsers, LO_TE.EmployeeID) Then
                                        gf_SendNotification(Me.Page, arrEmailUsers, Session("gs_UserID"), "APPROVE TIME",
                                                   Session("cnGlobal"), "", Nothing)
                                    End If
                                End If

                            End If
                        End With
                        i = i + 1
                    End If
                End If
            Next
            ' The array is trimmed to the number of entries that loaded; with none loaded, ReDim
            ' to -1 gives an empty array, which triggers the prompt below.
            ReDim Preserve ls_TeId(i - 1)
            '--------------------------
            'Refresh grid 
            If ls_TeId.Length < 1 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Me.Page.Title & "','Please select the time entries to be approved.'); </script>")
                Exit Sub
            End If
            ' After an approval the grid refreshes at page 0, not at the current page.
            fp_Refresh(0)
        Catch ex As Exception
            gp_ExceptionHandler(ex, False, "")
        End Try
    End Sub


    Private Sub lnkClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        fp_ClearAll()
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        fp_Search()
    End Sub


    Private Sub lnkApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkApprove.Click

        fp_ApproveTime()
    End Sub
End Class
