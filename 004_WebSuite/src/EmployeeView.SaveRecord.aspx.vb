' Checks the employee entry form and, when every check passes, inserts one new Employee row built
' from the page controls, using an OleDbDataAdapter and command builder on the connection held in
' Session("cnGlobal"). Each early check that fails registers a client-side alert for the next
' render and leaves the function. Once the row is inserted, follow-up steps run in a fixed order:
' the session ID list, the event log, group tables, security, an optional WebUsers insert, and a
' confirmation script. The row's EmployeeID comes from txtEmpID.Text, but the duplicate check,
' reserved-name check, group, security and web-user steps read Session("txtEmpID"). Both are
' expected to hold the same ID.
#Region " Imports "

Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.Control
Imports System.Web.UI.WebControls
Imports System.Web.Security


Imports Microsoft.Exchange.WebServices.Data

#End Region
Partial Public Class Employee_EmployeeView
    Inherits BasePage

    ''' <summary>
    ''' Returns False from the blank-ID, reserved-ID, name and rate checks. The Exit Function paths
    ''' return the Boolean default, which is also False. Once the save block is reached it returns
    ''' True, even when an exception there was passed to gp_ExceptionHandler.
    ''' </summary>
    Function fp_SaveRecord() As Boolean

        Dim ls_Select As String = ""
        Dim ls_ProcessInfo As String = ""

        '********** Local variables used
        Dim dr_EmpInfo As DataRow
        ' The command builder attaches to this adapter and builds the INSERT from the adapter's
        ' select schema when Update runs.
        Dim da_EmpInfo As OleDbDataAdapter
        Dim dt_EmpInfo As DataTable
        Dim cb_EmpInfo As OleDbCommandBuilder
        Dim ls_empRaiseDate As String = ""
        Dim ls_empHiredDate As String = ""
        Dim ld_empDate As Date
        ' These two arrays are parallel: index i of the text boxes pairs with index i of the
        ' Session type strings.
        Dim ds_OtherText() As String
        Dim ds_TextBoxArray() As TextBox

        ' Whitespace-only text counts as blank here. The alert is registered with
        ' RegisterStartupScript, unlike the later checks, which use RegisterClientScriptBlock.
        If Trim(txtEmpID.Text.Trim()) = "" Then
            Me.Page.ClientScript.RegisterStartupScript(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "',' " & Session("gs_Employee_CusLabels_0") & " ID is a required field and cannot be left blank.'); </script>")
            Return False
        End If

        ' The return value is discarded, so this call never stops the save here.
        ' Session("txtEmpID") has to be set, because ToString on a missing value throws outside
        ' any Try block.
        ff_IsDuplicateEmployeeID(Session("txtEmpID").ToString().Trim())

        ' All spaces are removed before the case-insensitive compare, so "Current User" and
        ' "current user" are both rejected.
        If txtEmpID.Text.Replace(" ", "").ToUpper() = "CURRENTUSER" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','" & Session("gs_Employee_CusLabels_0") & " ID cannot be Current User, It is reserved .'); </script>")
            fp_ClickNew()
            Return False
        End If

        ' Case-insensitive, and surrounding spaces are ignored, as the saved ID is trimmed.
        If Session("txtEmpID").Trim().ToUpper() = "SUPERVISOR" Then
            ' This check reads Session("txtEmpID"), while the CURRENTUSER check reads
            ' txtEmpID.Text. Both reserved names are caught on the same ID only when the two
            ' values match.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','" & Session("gs_Employee_CusLabels_0") & " ID cannot be Supervisor, It is reserved .'); </script>")
            fp_ClickNew()
            Return False
        End If

        ' Or evaluates both sides, and either name being blank or whitespace-only fails the check.
        If Trim(txtEmpFName.Text) = "" Or Trim(txtEmpLName.Text) = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','First name and Last name are required fields and cannot be left blank .'); </script>")
            Return False
        End If

        ' Only exactly empty rate text fails here. Text that CDbl cannot parse fails later inside
        ' the save Try and goes to gp_ExceptionHandler instead.
        If txtEmpBR.Text = "" Or txtEmpCR.Text = "" Then
            PanelToShow.Text = 2
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript>BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','Bill Rate and Cost Rate are required fields and cannot be left blank .');</script>")
            Return False
        End If

        ' The five "other" text boxes are listed in the same order as the five Session type
        ' entries below, so fp_ValidateProjectOther can pair them by position.
        ds_TextBoxArray = {txtEmpOther1, txtEmpOther2, txtEmpOther3, txtEmpOther4, txtEmpOther5}

        ' Each Session("ProOtherNType") entry has to exist, because ToString on a missing value
        ' throws before any Try block.
        ds_OtherText = {Session("ProOther1Type").ToString(), Session("ProOther2Type").ToString(),
                        Session("ProOther3Type").ToString(), Session("ProOther4Type").ToString(),
                        Session("ProOther5Type").ToString()}


        ' If the "other" fields fail validation, the function exits without registering an alert
        ' of its own. The manager is only checked when the box is not empty; with an empty manager
        ' the save continues.
        If fp_ValidateProjectOther(ds_TextBoxArray, ds_OtherText) = False Then
            Exit Function
        ElseIf txtMangr.Text <> String.Empty Then
            If gf_IsEmployeeExists(txtMangr.Text.Trim()) = False Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','The manager you have entered does not exist in the database.' ); </script>")
                Exit Function
            End If
        End If

        ' Any exception in this block, such as Integer.Parse failing on the scalar result, is
        ' caught and ignored, so the save continues with the login as typed.
        Try
            ' Case-insensitive match on the trimmed text, as the login is saved trimmed.
            If txtLogin.Text.Trim().ToUpper() = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "", False, "", Me.Page.Title)
                txtLogin.Focus()
                Exit Function
            Else
                ' Counts other employees that already use this login, excluding the current ID.
                ' Single quotes are doubled before embedding, so a login of o'neil becomes
                ' 'o''neil' in the SQL text.
                Dim ls_sqlCmd As String = "SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID='" & txtLogin.Text.Trim().Replace("'", "''") & "' AND EmployeeID <> '" & txtEmpID.Text.Trim().Replace("'", "''") & "';"
                If (Integer.Parse(gf_ExecuteQueryScalar(ls_sqlCmd, Session("cnGlobal"))) > 0) Then
                    ' When the login is taken, the text box is overwritten with a value from
                    ' gf_ValidateID, built from the employee ID with a length of 50. That new text
                    ' is what the row stores later.
                    txtLogin.Text = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim() & "", Session("cnGlobal"), True, txtEmpID.Text)
                End If
            End If
        Catch ex As Exception

        End Try
        Try
            ' The condition 1 = 2 matches no rows, so Fill only loads the Employee columns. NewRow
            ' then gets the full table shape, and the builder can derive the INSERT from this
            ' select.
            ls_Select = "SELECT Employee.* FROM Employee WHERE 1 = 2 ;"

            da_EmpInfo = New OleDbDataAdapter(ls_Select, CType(Session("cnGlobal"), OleDbConnection))

            dt_EmpInfo = New DataTable
            ' The builder has to exist before Update runs, or the adapter has no InsertCommand for
            ' the added row.
            cb_EmpInfo = New OleDbCommandBuilder(da_EmpInfo)
            da_EmpInfo.Fill(dt_EmpInfo)

            dr_EmpInfo = dt_EmpInfo.NewRow()

            ' EmployeeID comes from the trimmed text box, not from Session("txtEmpID").
            dr_EmpInfo("EmployeeID") = txtEmpID.Text.Trim()
            dr_EmpInfo("IsSub") = 0
            ' Every free-text column from here on passes through gf_ValidateConstraints with the
            ' type name "String".
            dr_EmpInfo("EmpSSN") = gf_ValidateConstraints(txtEmpSS.Text.Trim(), "String")
            dr_EmpInfo("EmpSalt") = gf_ValidateConstraints(ddEmpSalute.SelectedValue, "String")
            dr_EmpInfo("EmpFName") = gf_ValidateConstraints(txtEmpFName.Text.Trim(), "String")
            dr_EmpInfo("EmpMI") = gf_ValidateConstraints(txtEmpMI.Text.Trim(), "String")
            dr_EmpInfo("EmpLName") = gf_ValidateConstraints(txtEmpLName.Text.Trim(), "String")
            dr_EmpInfo("EmpDepartment") = gf_ValidateConstraints(txtEmpDept.Text.Trim(), "String")
            dr_EmpInfo("EmpTitle") = gf_ValidateConstraints(txtEmpTitle.Text.Trim(), "String")
            dr_EmpInfo("EmpStreet") = gf_ValidateConstraints(txtEmpStreet.Text.Trim(), "String")
            dr_EmpInfo("EmpStreet2") = gf_ValidateConstraints(txtEmpstreet2.Text.Trim(), "String")
            dr_EmpInfo("EmpCity") = gf_ValidateConstraints(txtEmpCity.Text.Trim(), "String")
            dr_EmpInfo("EmpState") = gf_ValidateConstraints(txtEmpState.Text.Trim(), "String")

            ' The zip code goes through gf_CleanPhoneNumber, like the phone, fax and mobile
            ' fields, and is not trimmed first.
            dr_EmpInfo("EmpZip") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpZip.Text), "String")
            dr_EmpInfo("EmpCountry") = gf_ValidateConstraints(txtEmpCountry.Text.Trim(), "String")
            dr_EmpInfo("EmpHPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpPhone.Text), "String")
            dr_EmpInfo("EmpExtension") = gf_ValidateConstraints(txtEmpExt.Text.Trim(), "String")
            dr_EmpInfo("EmpHFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpFax.Text), "String")
            dr_EmpInfo("MobileNumber") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtMobNo.Text), "String")
            dr_EmpInfo("EmpEmail") = gf_ValidateConstraints(txtEmpEmail.Text.Trim(), "String")
            dr_EmpInfo("EmpOther1") = gf_ValidateConstraints(txtEmpOther1.Text.Trim(), "String")
            dr_EmpInfo("EmpOther2") = gf_ValidateConstraints(txtEmpOther2.Text.Trim(), "String")
            dr_EmpInfo("Status") = gf_ValidateConstraints(ddEmpStatus.SelectedValue, "String")
            dr_EmpInfo("EmpMemo") = gf_ValidateConstraints(gf_CleanString(txtEmpMemo.Text), "String")
            dr_EmpInfo("EmpManager") = gf_ValidateConstraints(txtMangr.Text.Trim(), "String")
            dr_EmpInfo("EmpNSS") = gf_ValidateConstraints(ddEmpSecurity.SelectedValue, "String")
            ' CInt on a Boolean gives -1 for True and 0 for False, so every checkbox column stores
            ' -1 or 0.
            dr_EmpInfo("BQUser") = CInt(chkEmpBQUser.Checked)
            ' The role, submit-to and comp-time-frequency columns store list positions, not
            ' values. Their meaning therefore depends on the item order in those dropdowns.
            dr_EmpInfo("EmpRole") = ddEmpRole.SelectedIndex
            dr_EmpInfo("SubmitTo") = ddSubmitTo.SelectedIndex()
            dr_EmpInfo("CompTimeHours") = gf_ValidateConstraints(txtCTHrs.Text.Trim(), "String")
            dr_EmpInfo("APAccountID") = gf_ValidateConstraints(ddAccountsPayable.SelectedValue, "String")

            ' Math.Abs stores negative input as positive, so "-45.5" is saved as 45.5. CDbl parses
            ' using the current culture.
            dr_EmpInfo("EmpBillRate") = Math.Abs(CDbl(txtEmpBR.Text))
            ' A blank overtime rate defaults to "0". The default is written back into the text box
            ' so the form shows it after the postback.
            If Trim(txtEmpBROT.Text) = "" Then txtEmpBROT.Text = "0"
            dr_EmpInfo("EmpOTBillRate") = Math.Abs(CDbl(txtEmpBROT.Text))
            dr_EmpInfo("EmpCostRate") = Math.Abs(CDbl(txtEmpCR.Text))
            If Trim(txtEmpCROT.Text) = "" Then txtEmpCROT.Text = "0"
            dr_EmpInfo("EmpOTCostRate") = Math.Abs(CDbl(txtEmpCROT.Text))
            ' A blank overhead multiplier defaults to 1, not 0, so it leaves the cost it scales
            ' unchanged.
            If Trim(txtOverHeadMult.Text) = "" Then txtOverHeadMult.Text = "1"
            dr_EmpInfo("OverheadFactor") = Math.Abs(CDbl(txtOverHeadMult.Text))
            dr_EmpInfo("EPPayPeriod") = gf_ValidateConstraints(txtEmpPayPeriod.Text.Trim(), "String")
            If Trim(txtEmpPayAmt.Text) = "" Then txtEmpPayAmt.Text = "0"
            ' The salary is stored as text, left to the column type to convert. It does not go
            ' through Math.Abs, so its sign is kept.
            dr_EmpInfo("EPSalary") = txtEmpPayAmt.Text
            ' The empty-GUID list item means no currency and is stored as DBNull. Any other value
            ' is stored as the selected GUID text.
            Select Case ddEmpCurrency.SelectedItem.Value
                Case CType(System.Guid.Empty, System.Guid).ToString
                    dr_EmpInfo("CurrencyID") = DBNull.Value
                Case Else
                    dr_EmpInfo("CurrencyID") = ddEmpCurrency.SelectedItem.Value
            End Select
            dr_EmpInfo("EmpAutoDeposit") = CInt(chkEmpAutoDep.Checked)
            dr_EmpInfo("EmpBankAcct") = gf_ValidateConstraints(txtEmpAccNo.Text.Trim(), "String")
            dr_EmpInfo("EmpBankRtng") = gf_ValidateConstraints(txtEmpBankRoute.Text.Trim(), "String")
            ' A blank hire date defaults to today's server date. A given date is parsed with CType
            ' to Date and passed to gf_ConvertDateToString as day, month and year.
            If txtHiredDate.Text.Trim() = "" Then
                ls_empHiredDate = gf_ConvertDateToString(System.DateTime.Today.Day, System.DateTime.Today.Month, System.DateTime.Today.Year)
            Else
                ls_empHiredDate = gf_ConvertDateToString(CType(txtHiredDate.Text, Date).Day, CType(txtHiredDate.Text, Date).Month, CType(txtHiredDate.Text, Date).Year)
            End If

            dr_EmpInfo("EmpDateHired") = ls_empHiredDate
            ' Unlike the hire date, blank raise, release and reminder dates are stored as DBNull
            ' rather than defaulted.
            If txtRaiseDate.Text.Trim() = "" Then
                dr_EmpInfo("EPDateLastRaise") = DBNull.Value
            Else
                ls_empRaiseDate = gf_ConvertDateToString(CType(txtRaiseDate.Text, Date).Day, CType(txtRaiseDate.Text, Date).Month, CType(txtRaiseDate.Text, Date).Year)
                dr_EmpInfo("EPDateLastRaise") = ls_empRaiseDate
            End If
            If txtReleaseDate.Text.Trim() = "" Then
                dr_EmpInfo("EmpDateReleased") = DBNull.Value
            Else
                ls_empReleaseDate = gf_ConvertDateToString(CType(txtReleaseDate.Text, Date).Day, CType(txtReleaseDate.Text, Date).Month, CType(txtReleaseDate.Text, Date).Year)
                dr_EmpInfo("EmpDateReleased") = ls_empReleaseDate
            End If

            '****** EmpReminder begins
            If txtReminderDate.Text.Trim() = "" Then
                dr_EmpInfo("EmpReminderDate") = DBNull.Value
            Else
                ' Text that cannot be parsed as a date throws here and sends the whole save to
                ' gp_ExceptionHandler before the row is inserted.
                ls_RemindDate = gf_ConvertDateToString(CType(txtReminderDate.Text, Date).Day, CType(txtReminderDate.Text, Date).Month, CType(txtReminderDate.Text, Date).Year)
                dr_EmpInfo("EmpReminderDate") = ls_RemindDate
            End If

            If txtNextReminderDate.Text.Trim() = "" Then
                dr_EmpInfo("EmpNextImpDate") = DBNull.Value
            Else
                ls_NxtRemindDate = gf_ConvertDateToString(CType(txtNextReminderDate.Text, Date).Day, CType(txtNextReminderDate.Text, Date).Month, CType(txtNextReminderDate.Text, Date).Year)
                dr_EmpInfo("EmpNextImpDate") = ls_NxtRemindDate
            End If

            '****** EmpReminder ends

            If Trim(txtEmpPensPerc.Text) = "" Then txtEmpPensPerc.Text = 0
            ' Percentage columns take the text as typed and keep its sign. The matching amount
            ' columns go through Math.Abs.
            dr_EmpInfo("EmpPensionPerc") = txtEmpPensPerc.Text
            If Trim(txtEmpPensAmt.Text) = "" Then txtEmpPensAmt.Text = "0"
            dr_EmpInfo("EmpPensionAmt") = Math.Abs(CDbl(txtEmpPensAmt.Text))
            If Trim(txtEmpMedPerc.Text) = "" Then txtEmpMedPerc.Text = "0"
            dr_EmpInfo("EmpMedPerc") = txtEmpMedPerc.Text
            If Trim(txtEmpMedAmt.Text) = "" Then txtEmpMedAmt.Text = "0"
            dr_EmpInfo("EmpMedAmt") = Math.Abs(CDbl(txtEmpMedAmt.Text))
            If Trim(txtEmpDentalPerc.Text) = "" Then txtEmpDentalPerc.Text = "0"
            dr_EmpInfo("EmpDentPerc") = txtEmpDentalPerc.Text
            If Trim(txtEmpDentalAmt.Text) = "" Then txtEmpDentalAmt.Text = "0"
            dr_EmpInfo("EmpDentAmt") = Math.Abs(CDbl(txtEmpDentalAmt.Text))
            If Trim(txtEmpVisionPerc.Text) = "" Then txtEmpVisionPerc.Text = "0"
            dr_EmpInfo("EmpVisPerc") = txtEmpVisionPerc.Text
            If Trim(txtEmpVisionAmt.Text) = "" Then txtEmpVisionAmt.Text = "0"
            dr_EmpInfo("EmpVisAmt") = Math.Abs(CDbl(txtEmpVisionAmt.Text))
            If Trim(txtEmpDeferPerc.Text) = "" Then txtEmpDeferPerc.Text = "0"
            dr_EmpInfo("EmpDefPymtPerc") = txtEmpDeferPerc.Text
            If Trim(txtEmpDeferAmt.Text) = "" Then txtEmpDeferAmt.Text = "0"
            dr_EmpInfo("EmpDefPymt") = Math.Abs(CDbl(txtEmpDeferAmt.Text))
            If Trim(txtEmpCafPerc.Text) = "" Then txtEmpCafPerc.Text = "0"
            dr_EmpInfo("EmpCafeteriaPerc") = txtEmpCafPerc.Text
            If Trim(txtEmpCafAmt.Text) = "" Then txtEmpCafAmt.Text = "0"
            dr_EmpInfo("EmpCafeteriaAmt") = Math.Abs(CDbl(txtEmpCafAmt.Text))
            If Trim(txtEmpDedAmt1Perc.Text) = "" Then txtEmpDedAmt1Perc.Text = "0"
            dr_EmpInfo("EmpOtherDeduct1Perc") = txtEmpDedAmt1Perc.Text
            If Trim(txtEmpDedAmt1Amt.Text) = "" Then txtEmpDedAmt1Amt.Text = "0"
            dr_EmpInfo("EmpOtherDeduct1Amt") = Math.Abs(CDbl(txtEmpDedAmt1Amt.Text))
            If Trim(txtEmpDedAmt2Perc.Text) = "" Then txtEmpDedAmt2Perc.Text = "0"
            dr_EmpInfo("EmpOtherDeduct2Perc") = txtEmpDedAmt2Perc.Text
            If Trim(txtEmpDedAmt2Amt.Text) = "" Then txtEmpDedAmt2Amt.Text = "0"
            dr_EmpInfo("EmpOtherDeduct2Amt") = Math.Abs(CDbl(txtEmpDedAmt2Amt.Text))
            If Trim(txtEmpFedAllow.Text) = "" Then txtEmpFedAllow.Text = "0"
            ' The federal allowance is parsed with Integer.Parse, so "1.5" throws. The state and
            ' local allowances below are stored as text.
            dr_EmpInfo("EPFedAllow") = Integer.Parse(txtEmpFedAllow.Text)
            If Trim(txtEmpFedExtra.Text) = "" Then txtEmpFedExtra.Text = "0"
            dr_EmpInfo("EPFedExtra") = txtEmpFedExtra.Text
            dr_EmpInfo("EPDeferred") = CInt(chkEmpDeffered.Checked)
            dr_EmpInfo("EPFuta") = CInt(chkEmpFuta.Checked)
            dr_EmpInfo("EPFedTax") = CInt(chkEmpIncTax.Checked)
            dr_EmpInfo("EPMCare") = CInt(chkEmpMedicare.Checked)
            dr_EmpInfo("EPSSec") = CInt(chkEmpSocSec.Checked)
            dr_EmpInfo("EPPension") = CInt(chkEmpPension.Checked)
            ' An empty federal or state filing status is stored as DBNull.
            If ddEmpFedStatus.SelectedItem.Value = "" Then
                dr_EmpInfo("EPFedStatus") = DBNull.Value
            Else
                dr_EmpInfo("EPFedStatus") = ddEmpFedStatus.SelectedItem.Value
            End If
            If ddEmpStateStatus.SelectedItem.Value = "" Then
                dr_EmpInfo("EPStateStatus") = DBNull.Value
            Else
                dr_EmpInfo("EPStateStatus") = ddEmpStateStatus.SelectedItem.Value
            End If

            dr_EmpInfo("EPStateDI") = gf_ValidateConstraints(txtEmpStateDI.Text.Trim(), "String")
            dr_EmpInfo("EPStatesUI") = gf_ValidateConstraints(txtStateUnemp.Text.Trim(), "String")
            dr_EmpInfo("EPStateW2ID") = gf_ValidateConstraints(txtEmpStateW2.Text.Trim(), "String")
            dr_EmpInfo("EPStatesWH") = gf_ValidateConstraints(txtStateWith.Text.Trim(), "String")
            If ddEmpLocalStatus.SelectedItem.Value <> "" Then       'prevents nothing from being stored and the constraint violation error
                dr_EmpInfo("EPLocalStatus") = ddEmpLocalStatus.SelectedItem.Value
            Else
                ' Unlike the federal and state status columns, an empty local status is stored as
                ' the text "NULL", not DBNull.
                dr_EmpInfo("EPLocalStatus") = "NULL"
            End If
            dr_EmpInfo("EPLocalW2ID") = gf_ValidateConstraints(txtEmpLocalW2.Text.Trim(), "String")
            If Trim(txtEmpStateAllow.Text) = "" Then txtEmpStateAllow.Text = "0"
            dr_EmpInfo("EPStateAllow") = txtEmpStateAllow.Text
            If Trim(txtEmpStateExtra.Text) = "" Then txtEmpStateExtra.Text = "0"
            dr_EmpInfo("EPStateExtra") = txtEmpStateExtra.Text
            If Trim(txtEmpLocalAllow.Text) = "" Then txtEmpLocalAllow.Text = "0"
            dr_EmpInfo("EPLocalAllow") = txtEmpLocalAllow.Text
            If Trim(txtEmpStateDis.Text) = "" Then txtEmpStateDis.Text = "0"
            dr_EmpInfo("EPPayItemsStateDI") = txtEmpStateDis.Text
            If Trim(txtEmpStateUnemp.Text) = "" Then txtEmpStateUnemp.Text = "0"
            dr_EmpInfo("EPPayItemsSUI") = txtEmpStateUnemp.Text
            If Trim(txtEmpStateWith.Text) = "" Then txtEmpStateWith.Text = "0"
            dr_EmpInfo("EPPayItemsWH") = txtEmpStateWith.Text
            If Trim(txtEmpStateMisc.Text) = "" Then txtEmpStateMisc.Text = "0"
            dr_EmpInfo("EPStateMisc") = txtEmpStateMisc.Text
            dr_EmpInfo("EmpContact") = gf_ValidateConstraints(txtEmpDetFName.Text.Trim(), "String")
            dr_EmpInfo("EmpContactRelation") = gf_ValidateConstraints(txtEmpRelation.Text.Trim(), "String")
            dr_EmpInfo("EmpContactPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpPh.Text), "String")
            ' Blank leave balances and standard hours each default to "0", which is also written
            ' back to the text box.
            If Trim(txtEmpVacc.Text) = "" Then txtEmpVacc.Text = "0"
            dr_EmpInfo("EmpVac") = txtEmpVacc.Text
            If Trim(txtEmpHol.Text) = "" Then txtEmpHol.Text = "0"
            dr_EmpInfo("EmpHol") = txtEmpHol.Text
            If Trim(txtEmpSick.Text) = "" Then txtEmpSick.Text = "0"
            dr_EmpInfo("EmpSick") = txtEmpSick.Text
            If Trim(txtEmpOthHour1.Text) = "" Then txtEmpOthHour1.Text = "0"
            dr_EmpInfo("EmpOtherHrs1") = txtEmpOthHour1.Text
            If Trim(txtEmpOthHour2.Text) = "" Then txtEmpOthHour2.Text = "0"
            dr_EmpInfo("EmpOtherHrs2") = txtEmpOthHour2.Text
            If Trim(txtEmpPerDay.Text) = "" Then txtEmpPerDay.Text = "0"
            dr_EmpInfo("StandardDayHours") = txtEmpPerDay.Text
            If Trim(txtEmpPerWeek.Text) = "" Then txtEmpPerWeek.Text = "0"
            dr_EmpInfo("StandardHours") = txtEmpPerWeek.Text
            dr_EmpInfo("AutoOTCheck") = CInt(chkEmpAutoOvertime.Checked)
            dr_EmpInfo("EmpReminderOnOff") = CInt(chkEmpDate.Checked)
            dr_EmpInfo("CompTimeFreq") = ddCTFreq.SelectedIndex()
            dr_EmpInfo("EmpLoadReminder") = CInt(chkEmpRemind.Checked)
            dr_EmpInfo("EmpReminderMessage") = gf_ValidateConstraints(txtEmpRemindMess.Text.Trim(), "String")
            dr_EmpInfo("EmpOther3") = gf_ValidateConstraints(txtEmpOther3.Text.Trim(), "String")
            dr_EmpInfo("EmpOther4") = gf_ValidateConstraints(txtEmpOther4.Text.Trim(), "String")
            dr_EmpInfo("EmpOther5") = gf_ValidateConstraints(txtEmpOther5.Text.Trim(), "String")
            ' LastUpdated holds the server's local time converted to UTC.
            dr_EmpInfo("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            dr_EmpInfo("AutoApproveTime") = CInt(chkAutoApproveTE.Checked)
            dr_EmpInfo("AutoApproveExpense") = CInt(chkAutoApproveEL.Checked)

            Dim li_index As Integer
            ' A blank login gets the same gf_ValidateID value used above when the typed login was
            ' already taken.
            If txtLogin.Text.Trim() = "" Then
                dr_EmpInfo("LoginID") = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim() & "", Session("cnGlobal"), True, txtEmpID.Text)
            Else
                dr_EmpInfo("LoginID") = txtLogin.Text.Trim()
            End If

            ' Collects the checked grid rows whose cell 6 is not "0". ls_strRemindersFor collects
            ' the rows whose cell 6 is "0".
            Dim ls_RemindText As String = ""

            '*************************************To store reminders information to "ReminderFor" column

            For li_index = 0 To gridEmployee.Items.Count - 1
                ' The checkbox is taken from control 1 of cell 0. If that control is not a
                ' CheckBox, CType throws and the save goes to the handler.
                ls_Checked = CType(gridEmployee.Items(li_index).Cells(0).Controls(1), CheckBox).Checked

                If ls_Checked = True Then
                    If gridEmployee.Items(li_index).Cells(6).Text = "0" Then
                        ' Cell 1's text is appended, followed by the marker for its group.
                        ls_strRemindersFor &= gridEmployee.Items(li_index).Cells(1).Text & "þ"
                    Else
                        ls_RemindText &= gridEmployee.Items(li_index).Cells(1).Text & "þû"
                    End If
                End If
            Next
            ' Reminder text layout, assuming ls_strRemindersFor starts empty: checked rows whose
            ' cell 6 is "0" come first, then a "þû" marker, then the other checked rows. With A
            ' (cell 6 "0") and B (cell 6 "1") checked, this builds "þAþþûBþû", and the Replace
            ' below turns it into "þAþûBþû". With nothing checked the manager is stored instead.
            If ls_strRemindersFor <> "" Or ls_RemindText <> "" Then
                ls_RemindText = "þû" & ls_RemindText
                ls_strRemindersFor = "þ" & ls_strRemindersFor & ls_RemindText
            End If

            ' With no checked rows, the manager text is stored untrimmed, while EmpManager above
            ' stores it trimmed.
            If ls_strRemindersFor <> "" Then
                dr_EmpInfo("ReminderFor") = ls_strRemindersFor.Replace("þþ", "þ").ToString()
            Else
                dr_EmpInfo("ReminderFor") = txtMangr.Text
            End If

            ' A blank default group becomes "ALL", and that value is also written back to the text
            ' box.
            If txtEmployeeDefaultGroup.Text.Trim <> "" Then
                dr_EmpInfo("DefaultGroupID") = gf_ValidateConstraints(txtEmployeeDefaultGroup.Text.Trim(), "String")
            Else
                txtEmployeeDefaultGroup.Text = "ALL"
                dr_EmpInfo("DefaultGroupID") = gf_ValidateConstraints(txtEmployeeDefaultGroup.Text.Trim(), "String")
            End If


            ' Update sends the single added row as an INSERT. If it fails, for example on an
            ' existing key, the exception skips every step below, including the switch to Edit
            ' mode.
            dt_EmpInfo.Rows.Add(dr_EmpInfo)
            da_EmpInfo.Update(dt_EmpInfo)
            ' The adapter, table and builder are released only on success. On an exception the
            ' Finally block does not dispose them.
            da_EmpInfo.Dispose()
            da_EmpInfo = Nothing
            dt_EmpInfo.Dispose()
            dt_EmpInfo = Nothing
            cb_EmpInfo.Dispose()
            cb_EmpInfo = Nothing
            dr_EmpInfo = Nothing

            ' Runs only when the session already holds the table. Keys are "EmpID" plus the
            ' current count, so a table with 3 entries gets the key "EmpID3". Add throws if that
            ' key is already present.
            If Not Session("hashtableEmpID") Is Nothing Then
                Dim li_Ht_Count As Integer
                Dim lht_EmpID As Hashtable
                lht_EmpID = Session("hashtableEmpID")
                li_Ht_Count = lht_EmpID.Count
                lht_EmpID.Add("EmpID" & CStr(li_Ht_Count), txtEmpID.Text.Trim())
                Session("hashtableEmpID") = lht_EmpID
            End If

            ' A logging failure is handled here so it does not stop the group and security steps
            ' below.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "New", txtEmpID.Text.Trim() & " ")
            Catch ex As Exception
                gp_ExceptionHandler(ex, False, "")
            End Try

            ' Group tables and security are updated for Session("txtEmpID"), not the text box ID
            ' stored in the row.
            gp_UpdateGroupTables(Session("cnGlobal"), Session("txtEmpID").ToString(), "Employee", Session("gs_DataProvider"), "")

            fp_SecuritySave(True, Session("txtEmpID"))
            ' Web-suite access is granted only while the product's WebUsers count is below
            ' Session("gvi_NumOfPaidWebUsers"). With a limit of 5 and 5 rows already present, the
            ' insert is skipped.
            If chkWebUser.Checked = True Then
                Dim ls_sql As String = String.Empty
                Dim li_PaidUserCount As Int16
                ls_sql = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "';"
                ' The count is held in an Int16, so a count above 32767 would overflow.
                li_PaidUserCount = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"), "Number")
                If li_PaidUserCount >= Session("gvi_NumOfPaidWebUsers") Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("gs_Employee_CusLabels_0") & "','Status: You have already assigned all the paid users. You cannot mark this employee as a web suite user. Record saved successfully'); </script>")
                    ' The jump skips only the WebUsers insert. The confirmation script and the
                    ' Edit-mode switch still run, and the alert already reports the record as
                    ' saved.
                    GoTo skipInsert
                End If
                ' The SQL provider gets a quoted date literal. Other providers get #date#, the
                ' Access/Jet date literal syntax.
                If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    ls_sql = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                    ' The ID is upper-cased and its quotes doubled. ProdCode goes into both Misc1
                    ' and ProductID, and the client IP into Misc2.
                    ls_sql += " VALUES('" & UCase(Session("txtEmpID")).Replace("'", "''") & "','" & Session("ProdCode") & "', '" & HttpContext.Current.Session("gs_ClientIPAddress") & "','" & MakeUSDATE(Date.UtcNow, True) & "','" & Session("ProdCode") & "');"
                Else
                    ls_sql = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                    ls_sql += " VALUES('" & UCase(Session("txtEmpID")).Replace("'", "''") & "','" & Session("ProdCode") & "', '" & HttpContext.Current.Session("gs_ClientIPAddress") & "',#" & MakeUSDATE(Date.UtcNow, True) & "#,'" & Session("ProdCode") & "');"
                End If
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_sql)
            End If
skipInsert:
            ' This script uses a different key from the "Alert Message" scripts, so both can
            ' appear on the same render. ClientScript ignores a second block registered with the
            ' same type and key.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")

            ' After a successful save, the page switches to Edit mode, and the new ID is kept as
            ' NewECloneID.
            Session("EmpMode") = "Edit"
            Session("NewECloneID") = Session("txtEmpID")

        Catch ex As Exception
            ' The exception is passed to gp_ExceptionHandler and not rethrown, so the function
            ' still returns True.
            gp_ExceptionHandler(ex, False, "")
        Finally
            ls_Select = Nothing
            ls_ProcessInfo = Nothing
            ld_empDate = Nothing
        End Try
        ' True is returned whether the insert succeeded or an exception in the save block was
        ' handled.
        Return True

    End Function


End Class
