' Submits the checked expense entries in the page's grid for approval and loads the user and
' system settings that shape the expense grid and its entry fields. Submission collects the
' checked entry IDs into session state, saves display settings, and works out whether entries go
' to the client manager, project manager or employee manager. If that cannot be decided on this
' page, it hands off to SubmitForm.aspx. Otherwise it reloads the matching ExpenseLog rows, moves
' each row's ApprovalStatus and ApprovedBy, writes the changed rows back through a command
' builder, and sends a submit notification. The settings routine writes its values into Session
' and ViewState and shows or hides the optional tax, purchase tax and foreign amount fields.
Imports System.Data.OleDb
Imports BQTimeLock2015Netx64
Imports MeldaZa
Imports Jayrock.Json
Imports System.Configuration
Imports Jayrock.Json.Conversion

Partial Public Class EL1
    Inherits BasePage
    Implements System.Web.UI.ICallbackEventHandler




    Private Sub fp_SubmitAll()

        ' need these 2 lines, as any click will cause re-paint
        ' causing the scrollbar to reset to the beginning. This fixes it
        MaintainScrollPositionOnPostBack = False
        ' An empty grid leaves nothing to submit, so the method returns without a message.
        If gridEL.Items.Count = 0 Then
            Exit Sub
        End If

        ' A non-empty ShowExpenseEntryDetails query value marks the grid as showing billed
        ' entries, and those are refused.
        If Request.QueryString("ShowExpenseEntryDetails") IsNot Nothing Then
            If Request.QueryString("ShowExpenseEntryDetails") <> "" Then
                Alert.Show("Billed expense entry(s) cannot be submitted", "", False, "", Page.Title)
                Exit Sub
            End If
        End If

        ' IDs and the filter flag left over from an earlier submit are cleared before this one is
        ' collected.
        Session("SubmitELIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        Dim sSQLSelect As String
        Dim dadContacts As OleDbDataAdapter
        Dim dacmbBuilder As OleDbCommandBuilder
        Dim rsContacts As DataSet
        Dim arrSubmitToIDs() As String
        Dim x1 As CheckBox
        Dim itmX As DataGridItem

        Dim iIdx As Integer = 0
        ' The array is sized for every grid row and then shrunk to the checked count. With no rows
        ' checked, the shrink gives an empty array, which triggers the alert below.
        ReDim arrSubmitToIDs(gridEL.Items.Count - 1)

        For Each itmX In gridEL.Items
            ' Each row's checkbox is the second control in cell 1, and the entry ID is the text of
            ' cell 2.
            x1 = CType(itmX.Cells(1).Controls(1), CheckBox)
            If x1.Checked Then
                arrSubmitToIDs(iIdx) = itmX.Cells(2).Text
                iIdx = iIdx + 1
            End If
        Next

        ReDim Preserve arrSubmitToIDs(iIdx - 1)

        If arrSubmitToIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Page.Title & "','None of the expense records have been selected.'); </script>")
            Exit Sub
        End If

        ' SubmitFilterOn and SubmitELIDs are stored before the possible redirect so that
        ' SubmitForm.aspx can read them.
        Session.Add("SubmitELIDs", arrSubmitToIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)

        'Save Display Settings
        Session("FROM_TCSV1") = False
        Session("FROM_EL1") = False
        Session("FROM_TCWV1") = False

        Session("FROM_TCSV2") = False
        Session("FROM_EL2") = False
        Session("FROM_TCWV2") = False

        Session("FROM_TCSV3") = False
        Session("FROM_EL3") = True
        Session("FROM_TCWV3") = False

        'Save Display Settings
        fp_SaveDisplaySettings()

        Dim sEmployeeID As String = ""
        ' View-by indexes 0 and 2 take the employee from txtEmpProj, and index 1 takes it from
        ' txtEmpProj2. Any other index leaves it empty, and the lookup below then finds no
        ' SubmitTo.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            sEmployeeID = txtEmpProj.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            sEmployeeID = txtEmpProj2.Text
        End If

        Dim sSubmitTo As String = ""
        ' The employee's stored SubmitTo code is used only when the submit options are not shown.
        ' Code 1 maps to CM, 2 to PM and 3 to EM, and any other code becomes empty, which forces
        ' the submit form.
        If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then
            sSubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(sEmployeeID, "'", "''") & "';", Session("cnGlobal"))
            If Not sSubmitTo = "" Then
                Select Case sSubmitTo
                    Case "1"
                        sSubmitTo = "CM"
                    Case "2"
                        sSubmitTo = "PM"
                    Case "3"
                        sSubmitTo = "EM"
                    Case Else
                        sSubmitTo = ""
                End Select
            End If
        End If

        ' With no target decided, the raw SubmitTo code is passed in session for non-project
        ' views, and the user is redirected to choose. Response.Redirect ends the current request,
        ' so the code below runs only when a target was found.
        If sSubmitTo = "" Then
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(sEmployeeID, "'", "''") & "';", Session("cnGlobal"))
            End If
            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case sSubmitTo
                Case "CM"
                    sSubmitTo = "CM"
                Case "PM"
                    sSubmitTo = "PM"
                Case "EM"
                    sSubmitTo = "EM"
            End Select
        End If

        ' The IDs are read back from session, where they are the same array stored above.
        arrSubmitToIDs = Session("SubmitELIDs")
        ' fill the dataset with only the records being submitted
        rsContacts = New DataSet
        sSQLSelect = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, " & _
            "ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, " & _
            "ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, " & _
            "ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, " & _
            "ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, " & _
            "ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, " & _
            "ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, " & _
            "ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, " & _
            "ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus,ExpenseLog.Classification FROM ExpenseLog "
        ' Appending the grid's current WHERE clause loads only the rows that pass the active
        ' filter. A checked ID outside that filter finds no row and is reported as skipped.
        sSQLSelect += Session("EL_Where")

        dadContacts = New OleDbDataAdapter(sSQLSelect, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder supplies the UPDATE command that dadContacts.Update uses further
        ' down.
        dacmbBuilder = New OleDbCommandBuilder(dadContacts)

        dadContacts.Fill(rsContacts, "DataEL")

        Dim strGMessage As String = String.Empty
        Dim sELUnits As String
        Dim sSubmitToIDs As String

        strGMessage = "Selected entries were successfully Submitted for Approval"
        sELUnits = String.Empty
        sSubmitToIDs = ""
        ' One slot is kept for each selected ID, in selection order, and the whole array goes to
        ' the notification.
        Dim arrSubmittedIDs As Array = Array.CreateInstance(GetType(String), iIdx)
        Dim drELs As DataRow()
        Dim iIDCtr As Short = 0
        For Each sELUnits In arrSubmitToIDs
            ' ELID is matched as a quoted string, with embedded quotes doubled, against the rows
            ' already loaded rather than against the database.
            drELs = rsContacts.Tables("DataEL").Select("ELID='" & Replace(sELUnits.ToString, "'", "''") & "'")
            If drELs.Length > 0 Then
                'Process Workflow
                If Not drELs Is Nothing Then
                    If drELs.Length > 0 Then
                        ' The workflow step runs on the row before its approval fields are changed
                        ' below.
                        gp_ProcessWorkFlow(Nothing, drELs(0), "ExpenseLog", sSubmitTo, Nothing)
                    End If
                End If

                drELs(0).BeginEdit()

                'Start Process of ExpenseLog Workflow
                sSubmitToIDs = ""
                ' For CM, the approver is the client's employee on the entry's project. A blank
                ' result falls back to the project's own employee.
                If sSubmitTo = "CM" Then
                    sSubmitToIDs = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(drELs(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    If sSubmitToIDs.Trim = "" Then
                        sSubmitToIDs = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(drELs(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                End If

                If sSubmitTo = "PM" Then
                    sSubmitToIDs = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(drELs(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                End If

                ' EM uses the logged-in user's manager rather than the entry's employee. The
                ' SUPERVISOR user, or a user with no manager, falls back to the project's
                ' employee.
                If sSubmitTo = "EM" Then
                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        sSubmitToIDs = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal"))
                    End If
                    If sSubmitToIDs.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                        sSubmitToIDs = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(drELs(0).Item("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                End If


                ' A null status counts as new and becomes Submitted with the resolved approver.
                If IsDBNull(drELs(0).Item("ApprovalStatus")) Then
                    drELs(0).Item("ApprovalStatus") = 1
                    drELs(0).Item("ApprovedBy") = sSubmitToIDs
                Else
                    If drELs(0).Item("ApprovalStatus") = 0 Then ' Order Placed
                        drELs(0).Item("ApprovalStatus") = 1 'Submitted
                        drELs(0).Item("ApprovedBy") = sSubmitToIDs
                    ElseIf drELs(0).Item("ApprovalStatus") = 1 Then 'Submitted
                        ' A re-submit to a different approver marks the entry Rejected and records
                        ' the new approver. For example, status 1 with ApprovedBy "A" resubmitted
                        ' to "B" ends as status 3 with "B". Resubmitting to "A" leaves status 1.
                        If Not sSubmitToIDs = drELs(0).Item("ApprovedBy") Then
                            drELs(0).Item("ApprovalStatus") = 3 'Rejected
                        End If
                        drELs(0).Item("ApprovedBy") = sSubmitToIDs

                    ElseIf drELs(0).Item("ApprovalStatus") = 4 Then ' On Approval
                        drELs(0).Item("ApprovalStatus") = 1 'Submitted
                        drELs(0).Item("ApprovedBy") = sSubmitToIDs
                    End If
                End If
                'End Process of ExpenseLog

                drELs(0).Item("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ' Statuses other than null, 0, 1 and 4 keep their value, but LastUpdated is still
                ' stamped in UTC, so those rows also count as modified.
                drELs(0).EndEdit()
            Else
                ' The success message is replaced, and the replacement stays even if later IDs
                ' succeed.
                strGMessage = "Some of the Entries were skipped because they do not match the current filter"
            End If
            arrSubmittedIDs(iIDCtr) = sSubmitToIDs
            iIDCtr = iIDCtr + 1
        Next

        ' Test for changes and update the database if there are any.
        If rsContacts.HasChanges(DataRowState.Modified) Then
            ' Only rows in the ModifiedCurrent state are passed to Update, so untouched loaded
            ' rows produce no commands.
            dadContacts.Update(rsContacts.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            If arrSubmittedIDs.Length > 0 Then
                ' The notification is sent only after rows were actually changed and written.
                Call gf_SendNotification(Page, arrSubmittedIDs, Session("gs_UserID"), "SUBMIT EXPENSE", Session("cnGlobal"), "Submit", Nothing)
            End If
        End If
        drELs = Nothing
        ' The final message reflects the last message set in the loop: success, or the
        ' skipped-entries notice.
        Alert.Show(strGMessage, "", False, "", Page.Title)

    End Sub


    Private Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSubmit.Click
        ' The submit link runs the full submit flow on the current grid selection.
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Reads per-user and system settings into Session and ViewState and applies them to the page's
    ''' controls. User-scoped settings are keyed by the upper-cased user ID, and the grid sort is
    ''' keyed by "EL" plus that ID.
    ''' </summary>
    Private Sub fp_GetOtherSettings()

        ' Any statement that raises an error is skipped and execution continues with the next one,
        ' so a bad setting value leaves its target unchanged rather than stopping the method.
        On Error Resume Next

        Dim arrSettings() As String

        Dim sSelectFields As String
        Dim sViewByPrefix As String

        sViewByPrefix = UCase(Session("gs_UserID"))

        If Session("TURN_OFF_AUTOCOMPLETE") Is Nothing Then
            ' The autocomplete flag is loaded only once per session. Every other value here is
            ' re-read on each call.
            Session("TURN_OFF_AUTOCOMPLETE") = CBool(gf_GetSettings(Session("cnGlobal"), "TURN_OFF_AUTOCOMPLETE", "0", True, Session("gs_UserID").ToUpper))
        End If

        'GET THE DEFAULT SORT FOR EL GRIDS
        sSelectFields = gf_GetSettings(Session("cnGlobal"), "EL_GRID_SORTFLD", "ELDate", True, "EL" & sViewByPrefix)
        ' The sort field becomes a ready-made ORDER BY clause with a trailing space, so it can be
        ' appended to a query.
        Session("EL_OrderByEL") = "ORDER BY " & sSelectFields & " "

        'GET THE DEFAULT SORT FOR EMPLOYEE LIST
        Session("EL_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_EMP_SORTFLD", "EmployeeID", True, sViewByPrefix)

        'GET THE DEFAULT SORT FOR PROJECT LIST
        Session("EL_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_PROJ_SORTFLD", "ProjectID", True, sViewByPrefix)

        'GET THE DEFAULT SORT FOR EXPENSE LIST
        Session("EL_ExpenseListSortField") = gf_GetSettings(Session("cnGlobal"), "EXPENSE_SORTFLD", "ExpID", True, sViewByPrefix)

        'GET "SHOW VENDORS IN PROJECT SELECTION LIST" FOR PROJECT DROP DOWN
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, sViewByPrefix))

        'GET "RETURN TO NEW MODE AFTER SAVE" - EMPLOYEE VIEW DEFAULT
        Session("RBAddNewModeEE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_EE", "False", True, sViewByPrefix))

        'GET "SHOW TAX 1 FIELD FOR EMPLOYEE VIEW"
        Session("ShowTax1FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_EE", "False", True, sViewByPrefix))
        ' Both display and visibility are set so the textbox is fully hidden or shown, and its
        ' label is toggled server-side to match. The same pattern repeats for the other optional
        ' fields.
        If Session("ShowTax1FieldforEE") = True Then
            txtELTax1.Style.Add("display", "block")
            txtELTax1.Style.Add("visibility", "visible")
            lblELTax1.Visible = True
        Else
            txtELTax1.Style.Add("display", "none")
            txtELTax1.Style.Add("visibility", "hidden")
            lblELTax1.Visible = False
        End If

        'GET "SHOW TAX 2 FIELD FOR EMPLOYEE VIEW"
        Session("ShowTax2FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_EE", "False", True, sViewByPrefix))
        If Session("ShowTax2FieldforEE") = True Then
            txtELTax2.Style.Add("display", "block")
            txtELTax2.Style.Add("visibility", "visible")
            lblELTax2.Visible = True
        Else
            txtELTax2.Style.Add("display", "none")
            txtELTax2.Style.Add("visibility", "hidden")
            lblELTax2.Visible = False
        End If

        'GET "SHOW TAX 3 FIELD FOR EMPLOYEE VIEW"
        Session("ShowTax3FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_EE", "False", True, sViewByPrefix))
        If Session("ShowTax3FieldforEE") = True Then
            txtELTax3.Style.Add("display", "block")
            txtELTax3.Style.Add("visibility", "visible")
            lblELTax3.Visible = True
        Else
            txtELTax3.Style.Add("display", "none")
            txtELTax3.Style.Add("visibility", "hidden")
            lblELTax3.Visible = False
        End If

        ' The approved checkbox can be changed only when posting is allowed for this session.
        If Session("giELAllowPost") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If

        '--EL DISPLAY OPTION - WORKAROUND (SEE DISPLAY SETTING IN TABLE DESCRIPTION FOR INFORMATION)
        sSelectFields = gf_GetSettings(Session("cnGlobal"), "EL_DisplaySettings", "0", True, sViewByPrefix)
        ' The display settings string is split on the " .| " separator. Position 0 holds the
        ' view-by index, 7 the filter checkbox, and 8 the match-by-name checkbox.
        arrSettings = Split(sSelectFields, " .| ")


        '--SWITCH TO USE EITHER PROJECT COMBOBOX OR PROJECT TEXTBOX (OLD DESIGN)
        Session("UseProjectCtrl") = True

        If cmbViewBy.SelectedIndex = 1 Then
            If Not Me.txtEmpProj.Text = "" Then
                ' Project control defaults to True and is looked up only in view-by index 1 with a
                ' non-blank entry in txtEmpProj.
                Session("UseProjectCtrl") = gf_IsProjectControlON(Me.txtEmpProj.Text.Trim, Session("cnGlobal"))
            End If
        End If


        'Added for new feature - Total Billable Hrs only
        System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        ' Only a stored value of exactly "0" turns billable-hours-only off. The default "-1", and
        ' any other value, turns it on.
        If gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "") = "0" Then
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        Else
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = True
        End If

        'GET EL DATE LIMIT
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")

        'FIRST DAY OF WEEK
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        ' The saved display settings are applied only when there are more than three parts, and
        ' match-by-name only when there are more than eight.
        If UBound(arrSettings) > 2 Then
            Me.cmbViewBy.SelectedIndex = arrSettings(0)
            Me.chkFilters.Checked = arrSettings(7)
            If UBound(arrSettings) > 7 Then
                Me.chkMatchByName.Checked = arrSettings(8)
            End If
        End If

        ' The six custom-field preferences go into ViewState, so they travel with this page's
        ' postbacks rather than the session.
        Me.ViewState("ShowCustomEL_1_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_EE", "False", True, sViewByPrefix))
        Me.ViewState("ShowCustomEL_2_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_EE", "False", True, sViewByPrefix))
        Me.ViewState("ShowCustomEL_3_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_EE", "False", True, sViewByPrefix))
        Me.ViewState("ShowCustomEL_4_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER4_FLD_EE", "False", True, sViewByPrefix))
        Me.ViewState("ShowCustomEL_5_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER5_FLD_EE", "False", True, sViewByPrefix))
        Me.ViewState("ShowCustomEL_6_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER6_FLD_EE", "False", True, sViewByPrefix))

        'Sys Total
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))

        ' The default "0" converts to False. A stored "-1" or other non-zero number converts to
        ' True.
        Me.ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0", False, ""))

        'Purchase Tax Rate
        Me.ViewState("ShowPurchaseTaxRate") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_SHOWPURCHASETAX", "-1", False, sViewByPrefix))
        If Me.ViewState("ShowPurchaseTaxRate") = True Then
            txtELPurchaseTaxRate.Style.Add("display", "block")
            txtELPurchaseTaxRate.Style.Add("visibility", "visible")
            lblPurchaseTaxRate.Visible = True
        Else
            txtELPurchaseTaxRate.Style.Add("display", "none")
            txtELPurchaseTaxRate.Style.Add("visibility", "hidden")
            lblPurchaseTaxRate.Visible = False
        End If

        'Foreign Amount
        Me.ViewState("ShowForeignAmount") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_SHOWFOREIGNCOST", "-1", False, sViewByPrefix))
        If Me.ViewState("ShowForeignAmount") = True Then
            txtForeignAmount.Style.Add("display", "block")
            txtForeignAmount.Style.Add("visibility", "visible")
            lblForeignAmount.Visible = True
        Else
            txtForeignAmount.Style.Add("display", "none")
            txtForeignAmount.Style.Add("visibility", "hidden")
            lblForeignAmount.Visible = False
        End If

    End Sub

End Class
