#Region "Imports"
Imports System.Data.OleDb
#End Region
Partial Public Class Employee_EmployeeView
    Inherits BasePage

#Region "General Function - Routines to be called on Save"
    ''This routine is to be called when clicked on save button 
    Private Sub fp_GeneralUpdate()
        Dim lsql As String = ""
        Dim li_empRole, lisubmit As Short
        Dim arr_ListOtherField() As String
        Dim ar_strProOtherArr() As TextBox

        ''''
        li_empRole = ddEmpRole.SelectedIndex
        ''''
        lisubmit = ddSubmitTo.SelectedIndex
        ''''

        If Trim(txtEmpFName.Text) = "" Or Trim(txtEmpLName.Text) = "" Then
            ' Both names are trimmed before the test, so text made only of spaces counts as blank.
            ' The alert is registered and the method returns before any database statement runs.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), _
            "Alert Message", "<script language=Javascript> " & "BRINOMEXShowModalAlert('" & Session.Item("gs_Employee_CusLabels_0") & "','First name and Last name are required fields and cannot be left blank .'); " & "</script>")
            Exit Sub
        End If

        lsql = String.Empty

        ''''
        ''''Take the other tag to a temp control array
        ''''
        ReDim ar_strProOtherArr(4)
        ' The five Other text boxes fill slots 0 to 4 of a ReDim(4) array. Slot i here pairs with
        ' slot i of the type array filled below, and fp_ValidateProjectOther receives both arrays,
        ' so their order must match.
        ar_strProOtherArr(0) = txtEmpOther1
        ar_strProOtherArr(1) = txtEmpOther2
        ar_strProOtherArr(2) = txtEmpOther3
        ar_strProOtherArr(3) = txtEmpOther4
        ar_strProOtherArr(4) = txtEmpOther5
        ''''
        '''' Fill a string array with Employee Others names 
        ''''
        ReDim arr_ListOtherField(4)
        ' Each ProOtherNType session entry must exist before a save. Calling ToString on a missing
        ' one throws here, outside any Try block, before anything is written.
        arr_ListOtherField(0) = Session.Item("ProOther1Type").ToString
        arr_ListOtherField(1) = Session.Item("ProOther2Type").ToString
        arr_ListOtherField(2) = Session.Item("ProOther3Type").ToString()
        arr_ListOtherField(3) = Session.Item("ProOther4Type").ToString()
        arr_ListOtherField(4) = Session.Item("ProOther5Type").ToString()

        ''''''''''''''''''''''''''''''''''''''''''''''''
        ''' Validate Project other drop downs 
        ''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''
        ''''This part checks if the  drop down values   
        ''''are filled by user .
        '''''''''''''''''''''''''''''''''''''''''''''''
        If fp_ValidateProjectOther(ar_strProOtherArr, arr_ListOtherField) = False Then
            ' A failed check ends the save before the manager and login checks and before any
            ' write.
            Exit Sub
        End If
        '''''''''''''''''''''''''''''''''''''
        '''''' Check if manager exists
        '''''''''''''''''''''''''''''''''''''
        If Not txtMangr.Text = String.Empty Then
            ' The manager is looked up only when the box holds text, and the trimmed value is what
            ' gf_IsEmployeeExists receives. An unknown manager ends the save with an alert and no
            ' writes.
            If Not gf_IsEmployeeExists(txtMangr.Text.Trim) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), _
                "Alert Message", "<script language=Javascript> " & "BRINOMEXShowModalAlert('" & Session.Item("gs_Employee_CusLabels_0") & "','The manager you have entered does not exist in the database.' ); " & "</script>")
                Exit Sub
            End If
        End If

        ''  'To check if login already exists
        Dim lswhereClause As String
        ' Any exception raised in this block, such as from Integer.Parse on the count, is caught
        ' and ignored, so the save goes on with the login text as it then stands.
        Try
            ' The text is trimmed and upper-cased before comparing, so ' supervisor ' is rejected
            ' as well. This exit uses Alert.Show and moves focus to the login box, unlike the
            ' script alerts above.
            If txtLogin.Text.Trim().ToUpper = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.",
                            "", False, "", Page.Title)
                txtLogin.Focus()
                Exit Sub
            End If
            ' Counts other employees that hold the same login. Excluding this EmployeeID keeps the
            ' employee's own current login from counting as a clash. Single quotes are doubled so
            ' a name such as O'Neil stays inside the SQL literal.
            lswhereClause = "SELECT COUNT(EmployeeID) " & _
             "FROM Employee " & _
             "WHERE LoginID='" & txtLogin.Text.Trim.Replace("'", "''") & "' " & _
             "AND EmployeeID <> '" & txtEmpID.Text.Trim.Replace("'", "''") & "';"

            ' A count above zero replaces the typed login with what gf_ValidateID returns for
            ' Employee.LoginID, given a length of 50 and seeded with the employee ID. The rest of
            ' the save, including the LoginID column below, then uses that replaced text.
            If Integer.Parse(gf_ExecuteQueryScalar(lswhereClause, Session("cnGlobal"))) > 0 Then
                txtLogin.Text = gf_ValidateID("Employee", _
                    "LoginID", 50, txtEmpID.Text.Trim & "", _
                    Session("cnGlobal"), True, txtEmpID.Text.Trim)
            End If
        Catch ex As Exception

        End Try

        ' The hidden field reads "true" when removal of web-user status has been confirmed. The
        ' BQUsers and WebUsers rows for this employee are then deleted before the UPDATE and
        ' outside the Try, so they stay deleted even if a later step throws.
        If Me.hdnConfirmUnmarkingWebUser.Value = "true" Then
            gf_ExecuteQuery(Session("cnGlobal"), _
                "Delete From BQUsers  WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "'")
            gf_ExecuteQuery(Session("cnGlobal"), _
                "Delete From WebUsers  WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "'")
        End If

        Try


            ' The statement is built as one string. Each SET fragment below ends in a comma, and
            ' only the final ReminderFor fragment does not, so the WHERE clause can follow it
            ' directly. A column added after ReminderFor must keep that comma rule.
            lsql = "UPDATE " & "Employee SET "

            ' JET needs # around date literals, while the other providers take quoted strings. The
            ' stamp is the server's current time converted to UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsql = lsql & "LastUpdated = #" & _
                MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                lsql = lsql & "LastUpdated = '" & _
                MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
            End If

            ' Most string columns pass the fixed provider "JET" to gf_AppendSQLUpdateString,
            ' whatever the session provider is. Only CurrencyID below passes
            ' Session("gs_DataProvider").
            lsql = lsql & gf_AppendSQLUpdateString("EmpSSN", _
                     gf_CleanString(txtEmpSS.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpSalt", _
                    ddEmpSalute.SelectedValue, "String", "JET") & ","
            ' First name is written directly as a quoted literal rather than through
            ' gf_AppendSQLUpdateString. It cannot be blank here because of the check at the top.
            lsql = lsql & "EmpFName = '" & _
                  gf_CleanString(txtEmpFName.Text) & "', "
            lsql = lsql & gf_AppendSQLUpdateString("EmpMI", _
                     gf_CleanString(txtEmpMI.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpLName", _
                    gf_CleanString2(txtEmpLName.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpDepartment", _
                    gf_CleanString2(txtEmpDept.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpTitle", _
                    gf_CleanString2(txtEmpTitle.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpStreet", _
                   gf_CleanString2(txtEmpStreet.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpStreet2", _
                  gf_CleanString2(txtEmpstreet2.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpCity", _
                  gf_CleanString2(txtEmpCity.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpState", _
                   gf_CleanString(txtEmpState.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpZip", _
                    gf_CleanPhoneNumber(txtEmpZip.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpCountry", _
                  gf_CleanString2(txtEmpCountry.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpHPhone", _
                   gf_CleanPhoneNumber(txtEmpPhone.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("MobileNumber", _
                    gf_CleanPhoneNumber(txtMobNo.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpExtension", _
                    gf_CleanPhoneNumber(txtEmpExt.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpHFax", gf_CleanPhoneNumber(txtEmpFax.Text), _
                    "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpEmail", _
                gf_CleanString2(txtEmpEmail.Text), "String", "JET") & ","

            '============== Others Information === Start=====================

            lsql = lsql & gf_AppendSQLUpdateString("EmpOther1", _
                    gf_CleanString(txtEmpOther1.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpOther2", _
                   gf_CleanString(txtEmpOther2.Text), "String", "JET") & ","

            lsql = lsql & gf_AppendSQLUpdateString("Status", _
                    ddEmpStatus.SelectedValue, "String", "JET") & ","

            lsql = lsql & gf_AppendSQLUpdateString("EmpMemo", _
                    gf_CleanString(txtEmpMemo.Text), "String", "JET") & ","

            ' The manager text goes in as typed, untrimmed and without gf_CleanString, while the
            ' existence check above used the trimmed value.
            lsql = lsql & gf_AppendSQLUpdateString("EmpManager", _
                     txtMangr.Text, "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpNSS", _
                    ddEmpSecurity.SelectedValue, "String", "JET") & ","

            ' EmpRole and SubmitTo store the position of the selected item, not its value.
            ' Reordering or inserting items in either list therefore changes what existing stored
            ' numbers mean. With nothing selected, SelectedIndex is -1.
            lsql = lsql & "EmpRole =  " & ddEmpRole.SelectedIndex & ","
            lsql = lsql & "SubmitTo = " & ddSubmitTo.SelectedIndex & ", "

            ' CInt on a Boolean gives -1 for True and 0 for False in Visual Basic, so every
            ' checkbox flag written this way is stored as -1 or 0.
            lsql = lsql & "BQUser = " & CInt(chkEmpBQUser.Checked) & ", "
            ' A blank rate falls back to Session("Decimal_Places"). Otherwise the text goes
            ' through CDbl and Math.Abs, so '-45.5' is stored as 45.5. Text CDbl cannot parse
            ' throws, and the outer Catch ends the save before the UPDATE runs. The three rates
            ' that follow work the same way.
            lsql = lsql & "EmpBillRate =   " & _
                   gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtEmpBR.Text.Trim.Equals(String.Empty), _
                    Session("Decimal_Places"), txtEmpBR.Text.Trim))))) & ", "
            lsql = lsql & "EmpOTBillRate = " & _
                    gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtEmpBROT.Text.Trim.Equals(String.Empty), _
                     Session("Decimal_Places"), txtEmpBROT.Text.Trim))))) & ", "
            lsql = lsql & "EmpCostRate =   " & _
                    gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtEmpCR.Text.Trim.Equals(String.Empty), _
                    Session("Decimal_Places"), txtEmpCR.Text.Trim))))) & ", "
            lsql = lsql & "EmpOTCostRate = " & _
                    gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtEmpCROT.Text.Trim.Equals(String.Empty), _
                    Session("Decimal_Places"), txtEmpCROT.Text.Trim))))) & ", "

            ' Only the session entry is changed from "0" to "1". The OverheadFactor written next
            ' comes from the text box.
            If Session.Item("txtOverHeadMult") = "0" Then
                Session.Item("txtOverHeadMult") = "1"
            End If
            ' A blank multiplier is stored as 1, and a negative one loses its sign, so '-1.2'
            ' becomes 1.2.
            lsql = lsql & "OverheadFactor =   " & _
                    gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtOverHeadMult.Text.Trim.Equals(String.Empty), 1, txtOverHeadMult.Text.Trim))))) & ", "

            lsql = lsql & gf_AppendSQLUpdateString("EPPayPeriod", gf_CleanString(txtEmpPayPeriod.Text), "String", "JET") & ","
            ' A blank salary is written as 0. Here the Double from Math.Abs is handed to
            ' gf_ConvertNumToUSDecimal without CStr, leaving the conversion to Visual Basic.
            lsql = lsql & "EPSalary = " & gf_ConvertNumToUSDecimal _
                 (Math.Abs(CDbl(IIf(txtEmpPayAmt.Text.Trim.Equals(String.Empty), 0, txtEmpPayAmt.Text.Trim)))) & ", "
            ''''''''''''''''''''''''''''
            ''''''''''''''
            lsql = lsql & "EmpAutoDeposit = " & CInt(chkEmpAutoDep.Checked) & ", "
            lsql = lsql & gf_AppendSQLUpdateString("EmpBankAcct", gf_CleanString(txtEmpAccNo.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpBankRtng", gf_CleanString(txtEmpBankRoute.Text), "String", "JET") & ","
            ''''''''
            If txtHiredDate.Text.Trim = "" Then
                ' A blank hire date defaults to today, so EmpDateHired is never written as NULL,
                ' unlike the raise, release and reminder dates below. Typed text is parsed with
                ' CDate under the current culture, and a date it cannot read throws into the outer
                ' Catch.
                ls_empHireDate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                ls_empHireDate = gf_ConvertDateToString(CDate(Me.txtHiredDate.Text).Day, CDate(Me.txtHiredDate.Text).Month, CDate(Me.txtHiredDate.Text).Year)
            End If

            ' Hire and the later dates go in single quotes for every provider, unlike LastUpdated,
            ' which switches to # under JET.
            lsql = lsql & "EmpDateHired = '" & MakeUSDATE(CDate(ls_empHireDate)) & "', "

            '''''''
            '''''''
            If txtRaiseDate.Text.Trim = "" Then
                lsql = lsql & "EPDateLastRaise = NULL, "
            Else
                ls_empRaiseDate = gf_ConvertDateToString(CDate(Me.txtRaiseDate.Text).Day, CDate(Me.txtRaiseDate.Text).Month, CDate(Me.txtRaiseDate.Text).Year)
                lsql = lsql & "EPDateLastRaise = '" & MakeUSDATE(CDate(ls_empRaiseDate)) & "', "
            End If
            '''''''
            If txtReleaseDate.Text.Trim = "" Then
                lsql = lsql & "EmpDateReleased = NULL, "
            Else
                ls_empReleaseDate = gf_ConvertDateToString(CDate(Me.txtReleaseDate.Text).Day, CDate(Me.txtReleaseDate.Text).Month, CDate(Me.txtReleaseDate.Text).Year)
                lsql = lsql & "EmpDateReleased = '" & MakeUSDATE(CDate(ls_empReleaseDate)) & "', "
            End If
            ' The benefit fields are passed as typed, with type "Number". Any cleanup or blank
            ' handling is left to gf_AppendSQLUpdateString.
            lsql = lsql & gf_AppendSQLUpdateString("EmpPensionPerc", txtEmpPensPerc.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpPensionAmt", txtEmpPensAmt.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpMedPerc", txtEmpMedPerc.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpMedAmt", txtEmpMedAmt.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpDentAmt", txtEmpDentalAmt.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpDentPerc", txtEmpDentalPerc.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpVisPerc", txtEmpVisionPerc.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpVisAmt", txtEmpVisionAmt.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpDefPymtPerc", txtEmpDeferPerc.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpDefPymt", txtEmpDeferAmt.Text, "Number", "JET") & ","

            lsql = lsql & gf_AppendSQLUpdateString("EmpCafeteriaPerc", txtEmpCafPerc.Text, "Number", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpCafeteriaAmt", txtEmpCafAmt.Text, "Number", "JET") & ","
            ' For each of these four deduction fields, a blank box is set to 0. That writes the
            ' literal 0 and also shows 0 on the page after the postback. Only the second
            ' percentage and the first amount go through Math.Abs; the other two keep any sign
            ' that was typed.
            If Trim(txtEmpDedAmt1Perc.Text) = "" Then
                txtEmpDedAmt1Perc.Text = 0
                lsql = lsql & "EmpOtherDeduct1Perc" & " = " & txtEmpDedAmt1Perc.Text & ", "
            Else
                lsql = lsql & "EmpOtherDeduct1Perc" & " = " & gf_ConvertNumToUSDecimal(txtEmpDedAmt1Perc.Text) & ", "
            End If
            If Trim(txtEmpDedAmt2Perc.Text) = "" Then
                txtEmpDedAmt2Perc.Text = 0
                lsql = lsql & "EmpOtherDeduct2Perc" & " = " & txtEmpDedAmt2Perc.Text & ", "
            Else
                lsql = lsql & "EmpOtherDeduct2Perc" & " = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(txtEmpDedAmt2Perc.Text))) & ", "
            End If
            If Trim(txtEmpDedAmt1Amt.Text) = "" Then
                txtEmpDedAmt1Amt.Text = 0
                lsql = lsql & "EmpOtherDeduct1Amt" & " = " & txtEmpDedAmt1Amt.Text & ", "
            Else
                lsql = lsql & "EmpOtherDeduct1Amt" & " = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(txtEmpDedAmt1Amt.Text))) & ", "
            End If
            If Trim(txtEmpDedAmt2Amt.Text) = "" Then
                txtEmpDedAmt2Amt.Text = 0
                lsql = lsql & "EmpOtherDeduct2Amt" & " = " & txtEmpDedAmt2Amt.Text & ", "
            Else
                lsql = lsql & "EmpOtherDeduct2Amt" & " = " & gf_ConvertNumToUSDecimal(txtEmpDedAmt2Amt.Text) & ", "
            End If

            ' SelectedItem is Nothing when the list has no selection, and reading Value then
            ' throws into the outer Catch, ending the save before the UPDATE runs. The same holds
            ' for the state and local status lists below.
            lsql = lsql & gf_AppendSQLUpdateString("EPFedStatus", _
                    ddEmpFedStatus.SelectedItem.Value, "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPFedAllow", _
                   txtEmpFedAllow.Text, "String", "JET") & ","

            lsql = lsql & "EPFedExtra = " & gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtEmpFedExtra.Text.Trim.Equals(String.Empty), 0, txtEmpFedExtra.Text.Trim))))) & ", "
            lsql = lsql & "EPDeferred = " & CInt(chkEmpDeffered.Checked) & ", "
            lsql = lsql & "EPFuta = " & CInt(chkEmpFuta.Checked) & ", "
            lsql = lsql & "EPFedTax = " & CInt(chkEmpIncTax.Checked) & ", "
            lsql = lsql & "EPMCare = " & CInt(chkEmpMedicare.Checked) & ", "
            lsql = lsql & "EPSSec = " & CInt(chkEmpSocSec.Checked) & ", "
            lsql = lsql & "EPPension = " & CInt(chkEmpPension.Checked) & ", "
            lsql = lsql & gf_AppendSQLUpdateString("EPStateStatus", _
                    ddEmpStateStatus.SelectedItem.Value, "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPStateAllow", _
                    txtEmpStateAllow.Text, "String", "JET") & ","

            lsql = lsql & "EPStateExtra = " & gf_ConvertNumToUSDecimal(CStr(Math.Abs(CDbl(IIf(txtEmpStateExtra.Text.Trim.Equals(String.Empty), 0, txtEmpStateExtra.Text.Trim))))) & ", "

            lsql = lsql & gf_AppendSQLUpdateString("EPStateDI", gf_CleanString(txtEmpStateDI.Text), "String", "JET") & ","

            lsql = lsql & gf_AppendSQLUpdateString("EPStatesUI", gf_CleanString(txtStateUnemp.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPStateW2ID", gf_CleanString(txtEmpStateW2.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPStatesWH", gf_CleanString(txtStateWith.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPLocalStatus", _
                 ddEmpLocalStatus.SelectedItem.Value, "String", "JET") & ","

            ' This follows the same blank-to-zero pattern as the deductions: the box is set to 0,
            ' so the page and the stored value agree.
            If Trim(txtEmpLocalAllow.Text) = "" Then
                txtEmpLocalAllow.Text = 0
                lsql = lsql & "EPLocalAllow = " & txtEmpLocalAllow.Text & ", "
            Else
                lsql = lsql & "EPLocalAllow = " & gf_ConvertNumToUSDecimal(txtEmpLocalAllow.Text) & ", "
            End If

            lsql = lsql & gf_AppendSQLUpdateString("EPLocalW2ID", gf_CleanString(txtEmpLocalW2.Text), "String", "JET") & ","

            lsql = lsql & gf_AppendSQLUpdateString("EPPayItemsStateDI", gf_CleanString(txtEmpStateDis.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPPayItemsSUI", gf_CleanString(txtEmpStateUnemp.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPPayItemsWH", gf_CleanString(txtEmpStateWith.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EPStateMisc", gf_CleanString(txtEmpStateMisc.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpContact", gf_CleanString(txtEmpDetFName.Text), "String", "JET") & ","

            '''''
            '''''Emergency Details
            '''''
            lsql = lsql & gf_AppendSQLUpdateString("EmpContactRelation", gf_CleanString(txtEmpRelation.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpContactPhone", gf_CleanPhoneNumber(txtEmpPh.Text), "String", "JET") & ","

            '''
            If Trim(txtEmpVacc.Text) = "" Then
                ' Vacation, holiday, sick, other hours and the two standard-hours fields all
                ' follow this pattern. A blank field becomes 0 in both the box and the SQL;
                ' otherwise the text is converted with gf_ConvertNumToUSDecimal and keeps its
                ' sign.
                txtEmpVacc.Text = 0
                lsql = lsql & "EmpVac = " & txtEmpVacc.Text & ", "
            Else
                lsql = lsql & "EmpVac = " & gf_ConvertNumToUSDecimal(txtEmpVacc.Text) & ", "
            End If


            If Trim(txtEmpHol.Text) = "" Then
                txtEmpHol.Text = 0
                lsql = lsql & "EmpHol = " & txtEmpHol.Text & ", "
            Else
                lsql = lsql & "EmpHol = " & gf_ConvertNumToUSDecimal(txtEmpHol.Text) & ", "
            End If

            If Trim(txtEmpSick.Text) = "" Then
                txtEmpSick.Text = 0
                lsql = lsql & "EmpSick = " & txtEmpSick.Text & ", "
            Else
                lsql = lsql & "EmpSick = " & gf_ConvertNumToUSDecimal(txtEmpSick.Text) & ", "
            End If

            If Trim(txtEmpOthHour1.Text) = "" Then
                txtEmpOthHour1.Text = 0
                lsql = lsql & "EmpOtherHrs1 = " & txtEmpOthHour1.Text & ", "
            Else
                lsql = lsql & "EmpOtherHrs1 = " & gf_ConvertNumToUSDecimal(txtEmpOthHour1.Text) & ", "
            End If

            If Trim(txtEmpOthHour2.Text) = "" Then
                txtEmpOthHour2.Text = 0
                lsql = lsql & "EmpOtherHrs2 = " & txtEmpOthHour2.Text & ", "
            Else
                lsql = lsql & "EmpOtherHrs2 = " & gf_ConvertNumToUSDecimal(txtEmpOthHour2.Text) & ", "
            End If

            If Trim(txtEmpPerDay.Text) = "" Then
                txtEmpPerDay.Text = 0
                ' Unlike the hours fields above, both standard-hours values are also passed
                ' through gf_CleanString.
                lsql = lsql & "StandardDayHours = " & gf_CleanString(txtEmpPerDay.Text) & ", "
            Else
                lsql = lsql & "StandardDayHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerDay.Text)) & ", "
            End If

            If Trim(txtEmpPerWeek.Text) = "" Then
                txtEmpPerWeek.Text = 0
                lsql = lsql & "StandardHours = " & gf_CleanString(txtEmpPerWeek.Text) & ", "
            Else
                lsql = lsql & "StandardHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerWeek.Text)) & ", "
            End If

            lsql = lsql & "AutoOTCheck = " & CInt(chkEmpAutoOvertime.Checked) & ", "
            lsql = lsql & "EmpReminderOnOff = " & CInt(chkEmpDate.Checked) & ", "

            If Trim(txtCTHrs.Text) = "" Then
                txtCTHrs.Text = 0
                lsql = lsql & "CompTimeHours = " & txtCTHrs.Text & ", "
            Else
                lsql = lsql & "CompTimeHours = " & gf_ConvertNumToUSDecimal(txtCTHrs.Text) & ", "
            End If

            ' Stores the selected position in the frequency list, so the item order of that list
            ' defines the stored numbers.
            lsql = lsql & "CompTimeFreq = " & ddCTFreq.SelectedIndex & ", "

            lsql = lsql & gf_AppendSQLUpdateString("APAccountID", _
                        ddAccountsPayable.SelectedValue, "String", "JET") & ","

            ''''''''''''''''''''''''''''''''''''''''''

            If txtReminderDate.Text.Trim = "" Then
                ' A blank reminder date or next date is written as NULL. A filled one is parsed
                ' with CDate, rebuilt through gf_ConvertDateToString and formatted by MakeUSDATE.
                lsql = lsql & "EmpReminderDate = NULL, "
            Else
                ls_empDate = gf_ConvertDateToString(CDate(Me.txtReminderDate.Text).Day, CDate(Me.txtReminderDate.Text).Month, CDate(Me.txtReminderDate.Text).Year)
                lsql = lsql & "EmpReminderDate = '" & MakeUSDATE(CDate(ls_empDate)) & "', "
            End If

            If txtNextReminderDate.Text.Trim = "" Then
                lsql = lsql & "EmpNextImpDate = NULL, "
            Else
                ls_empImpDate = gf_ConvertDateToString(CDate(Me.txtNextReminderDate.Text).Day, CDate(Me.txtNextReminderDate.Text).Month, CDate(Me.txtNextReminderDate.Text).Year)
                lsql = lsql & "EmpNextImpDate = '" & MakeUSDATE(CDate(ls_empImpDate)) & "', "
            End If

            lsql = lsql & "EmpLoadReminder = " & CInt(chkEmpRemind.Checked) & ", "
            lsql = lsql & gf_AppendSQLUpdateString("EmpReminderMessage", gf_CleanString(txtEmpRemindMess.Text), "String", "JET") & ","
            ''''
            ''''
            lsql = lsql & gf_AppendSQLUpdateString("EmpOther3", _
                        gf_CleanString(txtEmpOther3.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpOther4", _
                        gf_CleanString(txtEmpOther4.Text), "String", "JET") & ","
            lsql = lsql & gf_AppendSQLUpdateString("EmpOther5", _
                        gf_CleanString(txtEmpOther5.Text), "String", "JET") & ","

            '''
            ''' Auto Approve Time/Expense
            '''


            lsql = lsql & gf_AppendSQLUpdateString("AutoApproveTime", _
                    CStr(CInt(chkAutoApproveTE.Checked)), "String", "JET") & ","
            ' Both auto-approve flags become the strings '-1' or '0' through CStr(CInt(...)), sent
            ' as a String column value rather than a bare number.
            lsql = lsql & gf_AppendSQLUpdateString("AutoApproveExpense", _
                    CStr(CInt(chkAutoApproveEL.Checked)), "String", "JET") & ","
            '''
            If txtLogin.Text.Trim = "" Then
                ' An empty login box gets a generated login from gf_ValidateID, using the same
                ' arguments as the clash handling above.
                lsql = lsql & _
                    gf_AppendSQLUpdateString("LoginID", gf_ValidateID("Employee", "LoginID", 50, _
                     txtEmpID.Text.Trim & "", Session("cnGlobal"), True, txtEmpID.Text.Trim), "String", "JET") & ","
            Else
                lsql = lsql & gf_AppendSQLUpdateString("LoginID", txtLogin.Text.Trim, "String", "JET") & ","
            End If

            lsql = lsql & gf_AppendSQLUpdateString("DefaultGroupID", txtEmployeeDefaultGroup.Text, "String", "JET") & ","

            Dim li_loop As Integer
            Dim ls_temp As String = ""

            ' Walks every grid row, and only ticked rows add to the reminder lists. The checkbox
            ' must sit at control index 1 of the first cell, or CType throws into the outer Catch.
            For li_loop = 0 To (gridEmployee.Items.Count - 1)
                ls_Checked = CType(gridEmployee.Items(li_loop).Cells(0).Controls(1), CheckBox).Checked
                If ls_Checked Then
                    ' Rows whose seventh cell reads "0" append their second-cell text plus þ to
                    ' ls_strRemindersFor. Any other value appends the text plus þû to ls_temp. For
                    ' a ticked 'A' with 0 and a ticked 'B' with 1, the lists grow by 'Aþ' and
                    ' 'Bþû'. This method does not clear ls_strRemindersFor before the loop, so
                    ' anything it already holds is kept.
                    If gridEmployee.Items(li_loop).Cells(6).Text = "0" Then
                        ls_strRemindersFor = ls_strRemindersFor & gridEmployee.Items(li_loop).Cells(1).Text & "þ"
                    Else
                        ''''
                        ls_temp = ls_temp & gridEmployee.Items(li_loop).Cells(1).Text & "þû"
                    End If
                End If
            Next li_loop

            '''''''''''''''''''''''''''
            ' Generate the SQL
            '''''''''''''''''''''''''''
            If ddEmpCurrency.SelectedItem.Value = Guid.Empty.ToString Then
                ' The blank first entry that fp_FillEmpCurrencyDD inserts carries Guid.Empty. It
                ' is sent as an empty string of type "guid" with the session provider, unlike the
                ' other string columns.
                lsql = lsql & gf_AppendSQLUpdateString("CurrencyID", "", "guid", Session("gs_DataProvider")) & ", "
            Else
                lsql = lsql & gf_AppendSQLUpdateString("CurrencyID", ddEmpCurrency.SelectedValue.ToString, _
                            "guid", Session("gs_DataProvider")) & ", "
            End If

            ''''''''''''''
            '''''Reminder For radio button option   
            ''''''''''''''
            If Not txtMangr.Text.Trim = "" Then
                ' When a manager is set and fp_IsNotReminder returns True, the first list is
                ' replaced, not extended, with the manager followed by þ. The "0" rows gathered
                ' above are dropped, while ls_temp is kept.
                If fp_IsNotReminder() = True Then
                    ls_strRemindersFor = txtMangr.Text & "þ"
                End If
            End If
            '''''''''''''''
            ls_temp = "þû" & ls_temp
            '''''Append user Email with Reminder email id.
            ''''''''''''''''''''
            ''''''''''''''''
            ls_strRemindersFor = "þ" & ls_strRemindersFor & ls_temp
            ''''''''''''''''''''''
            If Not ls_strRemindersFor.Trim("þ"c, "û"c) = "" Then
                ' The stored value is þ, then the first list, then þû, then the second list, with
                ' doubled þ collapsed. With manager 'M' and ls_temp 'Bþû', 'þMþþûBþû' becomes
                ' 'þMþûBþû'. With nothing gathered the string is 'þþû'; trimming þ and û leaves
                ' nothing, so the else branch stores the manager text alone. Neither fragment ends
                ' in a comma because ReminderFor is the last SET item.
                lsql = lsql & gf_AppendSQLUpdateString("ReminderFor", ls_strRemindersFor.Replace("þþ", "þ").ToString, "String", "JET") & ""
            Else
                lsql = lsql & gf_AppendSQLUpdateString("ReminderFor", txtMangr.Text, "String", "JET") & ""
            End If

            ' The row is chosen by Session("txtEmpID"), while the web-user deletes above and the
            ' fee schedule update below use the txtEmpID text box.
            lsql += " WHERE EmployeeID = '" & Replace(Session.Item("txtEmpID"), "'", "''") & "';"

            '''''
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsql)
            '''''''''''''
            Call fp_SecuritySave(False, Session("txtEmpID"))

            ' Runs only when all four conditions hold: a previous cost rate was recorded, the new
            ' text differs from it as a string, the direct-multiplier flag is "true", and
            ' ViewState SFSUpdateSecurity is True. Because the comparison is on strings, '50' and
            ' '50.00' count as different. Each row gets the new cost and a bill rate of multiplier
            ' times cost, for example 2.5 × 40 = 100. Rows with a NULL multiplier are left alone.
            ' The employee UPDATE has already run, so a CDec failure here skips only the later
            ' steps.
            If Not hdnPreviousCostRateValue.Value = "" Then
                '''''Added Condition to update FeeScheduleDetail.
                If (Not hdnPreviousCostRateValue.Value = txtEmpCR.Text.Trim) AndAlso _
            hdnFSDirectMulti.Value = "true" AndAlso Me.ViewState("SFSUpdateSecurity") = True Then
                    gf_ExecuteQuery(Session("cnGlobal"), _
                            "UPDATE FeeScheduleDetail SET FSCostRate=" & CDec(txtEmpCR.Text) & _
                            ", FSBillRate=FSDirectMulti*" & CDec(txtEmpCR.Text) & _
                        " WHERE EmployeeID='" & Me.txtEmpID.Text.Trim.Replace("'", "''") & _
                            "' AND FSDirectMulti IS NOT NULL")
                    ' Clearing the flag stops a later save from this page repeating the fee
                    ' schedule update unless the field is set to "true" again.
                    hdnFSDirectMulti.Value = "false"

                End If
            End If

            ' A WebUsers row is considered only when the box is ticked and the hidden field reads
            ' exactly "false". Any other value, including "true" after the deletes at the top,
            ' takes the else branch.
            If chkWebUser.Checked() AndAlso hdnConfirmUnmarkingWebUser.Value = "false" Then
                lsql = "SELECT COUNT(*) FROM WebUsers " & _
                                 "WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "';"
                Dim liWebUsers As Int16
                Dim ErrString As String = ""

                ' Counts WebUsers rows for this product across all employees. The count is
                ' compared with the paid seat count in Session("gvi_NumOfPaidWebUsers").
                liWebUsers = gf_ExecuteQueryScalar(lsql, Session.Item("cnGlobal"), "Number")
                ''''''
                lsql = "SELECT EmployeeID FROM WebUsers WHERE " & _
                                     " WebUsers.ProductID = '" & Session("ProdCode") & _
                                     "' AND EmployeeID='" & Replace(Session.Item("txtEmpID"), "'", "''") & "';"
                ErrString = gf_ExecuteQueryScalar(lsql, Session.Item("cnGlobal"))

                ' An empty result means this employee has no row for the product yet. An employee
                ' who already has one is left unchanged and is not checked against the limit
                ' again.
                If ErrString = "" Then
                    ' Refuses when the rows already reach the paid seats, for example 10 rows with
                    ' 10 paid seats. In that case the alert is shown, Session chkEmpWebUser is set
                    ' to "0", and nothing is inserted.
                    If liWebUsers >= Session("gvi_NumOfPaidWebUsers") Then

                        Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), _
                            "Alert Message", "<script language=Javascript> " & "BRINOMEXShowModalAlert('" & Session.Item("gs_Employee_CusLabels_0") & "'," & _
                            "'Status: You Cannot Mark Employee as VelroVio Web User as You have already assigned All Paid Users.'); " & "</script>")

                        Session.Item("chkEmpWebUser") = "0"
                    Else

                        ' The provider is compared here without UCase, unlike the checks above.
                        ' The two INSERT statements differ only in the date delimiter: quotes for
                        ' SQL, # otherwise. The employee ID is upper-cased, Misc1 and ProductID
                        ' both receive ProdCode, and Misc2 gets the client IP from the session.
                        If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                            lsql = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"

                            lsql += " VALUES('" & Replace(UCase(Session.Item("txtEmpID")), "'", "''") & "','" & Session("ProdCode") & "', '" & _
                                HttpContext.Current.Session("gs_ClientIPAddress") & "','" & _
                                 MakeUSDATE(DateTime.UtcNow, True) & "','" & _
                                Session("ProdCode") & "');"
                        Else

                            lsql = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"

                            lsql += " VALUES('" & Replace(UCase(Session.Item("txtEmpID")), "'", "''") & "','" & Session("ProdCode") & "', '" & _
                                HttpContext.Current.Session("gs_ClientIPAddress") & "',#" & _
                                  MakeUSDATE(DateTime.UtcNow, True) & "#,'" & _
                                 Session("ProdCode") & "');"
                        End If
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsql)
                        '
                    End If
                End If
            Else
                ' Runs when the box is unticked or unmarking was confirmed: any existing WebUsers
                ' row for this employee is removed through gf_DeleteRecord. After the deletes at
                ' the top, this lookup finds nothing and no second delete runs.
                lsql = "SELECT EmployeeID FROM WebUsers WHERE " & _
                                    " WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Replace(Session.Item("txtEmpID"), "'", "''") & "';"
                If gf_ExecuteQueryScalar(lsql, Session.Item("cnGlobal")) <> "" Then
                    gf_DeleteRecord(Session.Item("txtEmpID"), "EmployeeID", "WebUsers", Session("gs_DataProvider"), Session.Item("cnGlobal"))
                End If
            End If

            ' The success message and EmpMode "Edit" are set only when every statement above
            ' completed without throwing.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), _
                 "Confirmation Message", "<script language=Javascript> " & "gf_DisplayUpdateAddMessage('Data updated successfully','MID'); " & "</script>")
            Session.Item("EmpMode") = "Edit"
            ' The event log write has its own Try, so a logging failure goes to
            ' gp_ExceptionHandler without skipping fp_BuildRemindersFor_DataTable.
            Try
                WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Employee", "Modify", txtEmpID.Text.Trim & " ")
            Catch ex As Exception
                Call gp_ExceptionHandler(ex)
            End Try
            ''    'Added for Email Notification
            Call fp_BuildRemindersFor_DataTable()

        Catch ex As Exception
            ' Each statement above was sent on its own call, so an exception after the employee
            ' UPDATE leaves the earlier writes in place. The exception goes to gp_ExceptionHandler
            ' and no success message is registered.
            Call gp_ExceptionHandler(ex)
        End Try
    End Sub
#End Region

End Class
