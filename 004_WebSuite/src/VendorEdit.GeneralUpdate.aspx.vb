Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports MeldaZa


Partial Class Vendor_VendorEdit
    Inherits BasePage


    ''' <summary>
    ''' Runs every check first and leaves with nothing written if any of them fails. It then builds
    ''' one UPDATE for the Employee row named by Session("txtEmpID") and runs it. Next it may
    ''' reprice fee schedule rows and adds or removes the WebUsers row. Last, it shows the success
    ''' message, switches the page to Edit mode and saves the security settings.
    ''' </summary>
    Private Sub fp_GeneralUpdate()

        Dim lintRoleID, intSelectedValue As Int16
        lintRoleID = ddEmpRole.SelectedIndex
        intSelectedValue = ddSubmitTo.SelectedIndex

        ' Setting the status to Inactive is checked against project links. When
        ' ff_IsVendorAssociatedWithProj returns True, the save stops before anything is written.
        If ddEmpStatus.SelectedValue = "Inactive" Then
            If ff_IsVendorAssociatedWithProj() Then
                Exit Sub
            End If
        End If
        ' The manager is checked only when one is typed. An unknown manager raises a modal alert
        ' titled with Session("VNDRCustonLabel") and ends the save.
        If txtMangr.Text <> String.Empty Then
            If Not mdlGProc.gf_IsEmployeeExists(txtMangr.Text.Trim()) Then
                CType(Me.Page, Page).ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','The manager you have entered does not exist in the database.' ); </script>")
                Exit Sub
            End If
        End If

        Try
            ' The login is trimmed and upper-cased before the test, so " Supervisor " is refused
            ' too.
            If txtLogin.Text.Trim().ToUpper() = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", , , , Me.Page.Title)
                txtLogin.Focus()
                Exit Sub
            End If

            ' Counts other Employee rows that already use this login, leaving out this vendor's
            ' own ID. Single quotes are doubled so that a quote in the text stays inside the SQL
            ' literal.
            Dim sqlMatchLogin As String = "SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID='" & txtLogin.Text.Trim().Replace("'", "''") & "' AND EmployeeID <> '" & txtEmpID.Text.Trim().Replace("'", "''") & "';"
            Dim iLoginExists As Integer = Integer.Parse(gf_ExecuteQueryScalar(sqlMatchLogin, Session("cnGlobal")))
            If iLoginExists > 0 Then
                ' When the login is taken, the textbox receives whatever gf_ValidateID returns for
                ' the vendor ID. The UPDATE below then writes that value.
                txtLogin.Text = mdlGProc.gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim() & "", Session("cnGlobal"), True, txtEmpID.Text)
            End If
        Catch ex As Exception
            ' A failure in the login check is handled here and the save carries on.
            gp_ExceptionHandler(ex)
        End Try

        ' A failed check of the custom Other fields stops the save before the UPDATE is built.
        If Not objCustomUIVendor.ValidateOtherFieldsForTypes(Page) Then
            Exit Sub
        End If

        Dim lsSQL As String = String.Empty
        Dim intCount As Integer
        Dim strEmplyeesNotID As String
        Dim intNumOfWebusers As Integer
        Dim varWebUserResult As String

        Try
            ' The statement is built one column at a time. Each piece ends with a comma except
            ' ReminderFor, which comes last, right before the WHERE.
            lsSQL = "UPDATE Employee SET "
            ' JET takes a date literal between # signs, while other providers take it in quotes.
            ' The stored time is converted to UTC first.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSQL = lsSQL & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                lsSQL = lsSQL & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
            End If

            ' Most text passes through gf_CleanString, while zip, phone, mobile, fax and contact
            ' phone pass through gf_CleanPhoneNumber. The text columns pass "JET" as the provider;
            ' the guid columns below pass the session's provider.
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpSSN", gf_CleanString(txtEmpSS.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpSalt", gf_CleanString(ddEmpName.SelectedValue), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpFName", gf_CleanString(txtEmpFName.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpMI", gf_CleanString(txtEmpMI.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpLName", gf_CleanString(txtEmpLName.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpCompany", gf_CleanString(txtCompany.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpTitle", gf_CleanString(txtEmpTitle.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpStreet", gf_CleanString(txtEmpStreet.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpStreet2", gf_CleanString(txtEmpstreet2.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpCity", gf_CleanString(txtEmpCity.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpState", gf_CleanString(txtEmpState.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpZip", gf_CleanPhoneNumber(txtEmpZip.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpCountry", gf_CleanString(txtEmpCountry.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpHPhone", gf_CleanPhoneNumber(txtEmpPhone.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtMobNo.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpExtension", gf_CleanString(txtEmpExt.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpHFax", gf_CleanPhoneNumber(txtEmpFax.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpEmail", gf_CleanString(txtEmpEmail.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpOther1", gf_CleanString(txtEmpOther1.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpOther2", gf_CleanString(txtEmpOther2.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("Status", ddEmpStatus.SelectedValue, "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpMemo", gf_CleanString(txtEmpMemo.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpManager", gf_CleanString(txtMangr.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpNSS", ddEmpSecurity.SelectedValue, "String", "JET") & ","
            Session("ddEmpSecurity") = Me.ddEmpSecurity.Text
            ' EmpRole and SubmitTo store each list's position rather than its value, so picking
            ' the third item writes 2. Reordering either list changes what is saved.
            lsSQL = lsSQL & "EmpRole =  " & ddEmpRole.SelectedIndex & ","
            lsSQL = lsSQL & "SubmitTo = " & ddSubmitTo.SelectedIndex & ", "
            ' VB converts True to -1, so a checked box writes -1 and an unchecked one writes 0.
            ' The same holds for the other checkbox columns below.
            lsSQL = lsSQL & "BQUser = " & CType(chkEmpBQUser.Checked, Integer) & ", "
            lsSQL = lsSQL & gf_AppendSQLUpdateString("APAccountID", ddAccountsPayable.SelectedValue, "String", "JET") & ","
            ' Each rate is made positive with Math.Abs before it is written, so typing -12.5
            ' stores 12.5.
            lsSQL = lsSQL & "EmpBillRate =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpBR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpBR.Text.Trim)))) & ", "
            lsSQL = lsSQL & "EmpOTBillRate = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpBROT.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpBROT.Text.Trim)))) & ", "
            lsSQL = lsSQL & "EmpCostRate =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim)))) & ", "
            lsSQL = lsSQL & "EmpOTCostRate = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCROT.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCROT.Text.Trim)))) & ", "

            If Session("txtOverHeadMult") = "0" Then Session("txtOverHeadMult") = "1"
            ' An empty overhead box writes 0; otherwise the absolute value of the typed number is
            ' stored.
            lsSQL = lsSQL & "OverheadFactor = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf((txtOverHeadMult.Text.Trim.Equals(String.Empty)), 0.0, txtOverHeadMult.Text.Trim)))) & ", "

            ' An empty hire date saves today's date. Otherwise CDate parses the text, and text it
            ' cannot parse throws into the outer Catch, so nothing is written.
            If txtHiredDate.Text.Trim = "" Then
                ls_empHireDate = gf_ConvertDateToString(DateTime.Today.Day, DateTime.Today.Month, DateTime.Today.Year)
            Else
                ls_empHireDate = gf_ConvertDateToString(CDate(txtHiredDate.Text).Day, CDate(txtHiredDate.Text).Month, CDate(txtHiredDate.Text).Year)
            End If
            lsSQL = lsSQL & "EmpDateHired = '" & MakeUSDATE(ls_empHireDate, False) & "', "

            ' Unlike the hire date, an empty release date is stored as NULL. The reminder dates
            ' below follow the same rule.
            If txtReleaseDate.Text.Trim = "" Then
                lsSQL = lsSQL & "EmpDateReleased = NULL, "
            Else
                ls_empReleaseDate = gf_ConvertDateToString(CDate(txtReleaseDate.Text).Day, CDate(txtReleaseDate.Text).Month, CDate(txtReleaseDate.Text).Year)
                lsSQL = lsSQL & "EmpDateReleased = '" & MakeUSDATE(ls_empReleaseDate, False) & "', "
            End If

            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpContact", gf_CleanString(txtEmpDetFName.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpContactRelation", gf_CleanString(txtEmpRelation.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpContactPhone", gf_CleanPhoneNumber(txtEmpPh.Text), "String", "JET") & ","
            lsSQL = lsSQL & "EmpReminderOnOff = " & CType(chkEmpDate.Checked, Integer) & ", "
            If txtReminderDate.Text.Trim = "" Then
                lsSQL = lsSQL & "EmpReminderDate = NULL, "
            Else
                ls_remindDate = gf_ConvertDateToString(CDate(txtReminderDate.Text).Day, CDate(txtReminderDate.Text).Month, CDate(txtReminderDate.Text).Year)
                lsSQL = lsSQL & "EmpReminderDate = '" & MakeUSDATE(ls_remindDate, False) & "', "
            End If
            If txtNextReminderDate.Text.Trim = "" Then
                lsSQL = lsSQL & "EmpNextImpDate = NULL, "
            Else
                ls_empImpDate = gf_ConvertDateToString(CDate(txtNextReminderDate.Text).Day, CDate(txtNextReminderDate.Text).Month, CDate(txtNextReminderDate.Text).Year)
                lsSQL = lsSQL & "EmpNextImpDate = '" & MakeUSDATE(ls_empImpDate, False) & "', "
            End If
            lsSQL = lsSQL & "EmpLoadReminder = " & CType(chkEmpRemind.Checked, Integer) & ", "
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpReminderMessage", gf_CleanString(txtEmpRemindMess.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpOther3", gf_CleanString(txtEmpOther3.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpOther4", gf_CleanString(txtEmpOther4.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("EmpOther5", gf_CleanString(txtEmpOther5.Text), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("AutoApproveTime", CType(chkAutoApproveTE.Checked, Integer), "String", "JET") & ","
            lsSQL = lsSQL & gf_AppendSQLUpdateString("AutoApproveExpense", CType(chkAutoApproveEL.Checked, Integer), "String", "JET") & ","

            ' An empty hours box is set to 0 in the textbox too, so the form shows 0 after the
            ' postback and 0 is stored.
            If Trim(txtEmpPerDay.Text) = "" Then
                txtEmpPerDay.Text = 0
                lsSQL = lsSQL & "StandardDayHours = " & gf_CleanString(txtEmpPerDay.Text) & ", "
            Else
                lsSQL = lsSQL & "StandardDayHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerDay.Text)) & ", "
            End If
            If Trim(txtEmpPerWeek.Text) = "" Then
                txtEmpPerWeek.Text = 0
                lsSQL = lsSQL & "StandardHours = " & gf_CleanString(txtEmpPerWeek.Text) & ", "
            Else
                lsSQL = lsSQL & "StandardHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerWeek.Text)) & ", "
            End If
            lsSQL = lsSQL & "AutoOTCheck = " & CType(chkEmpAutoOvertime.Checked, Integer) & ", "
            ' An empty login is filled with the value gf_ValidateID returns for the vendor ID.
            If txtLogin.Text.Trim = "" Then
                lsSQL = lsSQL & gf_AppendSQLUpdateString("LoginID", gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text & "", Session("cnGlobal"), True, txtEmpID.Text.Trim()), "String", "JET") & ","
            Else
                lsSQL = lsSQL & gf_AppendSQLUpdateString("LoginID", gf_CleanString(txtLogin.Text.Trim), "String", "JET") & ","
            End If

            lsSQL = lsSQL & gf_AppendSQLUpdateString("DefaultGroupID", gf_CleanString(txtVendorDefaultGroup.Text), "String", "JET") & ","

            ' Currency and term use the "guid" type with the session's provider. When the
            ' selection's value equals New Guid's text, an empty string is passed instead.
            If ddVendorCurrency.SelectedItem.Value = CType(New System.Guid, System.Guid).ToString() Then
                lsSQL = lsSQL & gf_AppendSQLUpdateString("CurrencyID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
            Else
                lsSQL = lsSQL & gf_AppendSQLUpdateString("CurrencyID", ddVendorCurrency.SelectedValue.ToString(), "guid", Session("gs_DataProvider")) & ", "
            End If

            If ddVendorTerm.SelectedItem.Value = CType(New System.Guid, System.Guid).ToString() Then
                lsSQL = lsSQL & gf_AppendSQLUpdateString("TermID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
            Else
                lsSQL = lsSQL & gf_AppendSQLUpdateString("TermID", ddVendorTerm.SelectedValue.ToString(), "guid", Session("gs_DataProvider")) & ", "
            End If
            lsSQL = lsSQL & gf_AppendSQLUpdateString("VendorType", ddVendorType.SelectedItem.Value, "number", "JET") & ","

            ' Cell 0 of each grid row holds the checkbox, cell 1 the ID and cell 6 a flag. Checked
            ' rows flagged "0" go into ls_strRemindersFor followed by þ; other checked rows go
            ' into strEmplyeesNotID followed by þû.
            strEmplyeesNotID = ""
            For intCount = 0 To Me.gridVendor.Items.Count - 1
                ls_Checked = CType(gridVendor.Items(intCount).Cells(0).Controls(1), CheckBox).Checked
                If ls_Checked = True Then
                    If gridVendor.Items(intCount).Cells(6).Text = "0" Then
                        ls_strRemindersFor = ls_strRemindersFor & gridVendor.Items(intCount).Cells(1).Text & "þ"
                    Else
                        strEmplyeesNotID = strEmplyeesNotID & gridVendor.Items(intCount).Cells(1).Text + "þû"
                    End If
                End If
            Next

            ' Example, with ls_strRemindersFor empty on entry: row A is flagged "0" and row B is
            ' not. The loop gives "Aþ" and "Bþû". This line makes "þûBþû", the next line makes
            ' "þAþþûBþû", and the Replace below reduces it to "þAþûBþû".
            strEmplyeesNotID = "þû" + strEmplyeesNotID
            ls_strRemindersFor = "þ" & ls_strRemindersFor & strEmplyeesNotID 'strEmplyeesNotID will have þû appended to it hence add(&)

            ' Trimming þ and û from both ends leaves nothing when no row is checked. In that case
            ' "þþû" fails the test and the manager's text is stored as ReminderFor.
            If ls_strRemindersFor.Trim("þ"c, "û"c) <> "" Then
                lsSQL = lsSQL & gf_AppendSQLUpdateString("ReminderFor", ls_strRemindersFor.Replace("þþ", "þ").ToString(), "String", "JET") & ""
            Else
                lsSQL = lsSQL & gf_AppendSQLUpdateString("ReminderFor", gf_CleanString(txtMangr.Text), "String", "JET") & ""
            End If

            ' The row is chosen by the session's vendor ID, not by txtEmpID.Text.
            lsSQL += " WHERE EmployeeID = '" & Session("txtEmpID") & "';"
            gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lsSQL)

            ' Fee schedules are repriced only when the earlier cost rate is known, differs from
            ' the new one, and hdnFSDirectMulti is "true". The update right must also be granted.
            If hdnPreviousCostRateValue.Value <> "" AndAlso hdnPreviousCostRateValue.Value <> txtEmpCR.Text.Trim AndAlso hdnFSDirectMulti.Value = "true" Then
                'TO update fs direct multi
                If ViewState("SFSUpdateSecurity") = True Then
                    ' Example: a new cost rate of 40 with FSDirectMulti 1.5 sets FSCostRate to 40
                    ' and FSBillRate to 60. Rows with a null multiplier are left alone. The flag
                    ' is then reset, so the next save does not reprice again unless the page sets
                    ' it.
                    gf_ExecuteQuery(Session("cnGlobal"), "UPDATE FeeScheduleDetail SET FSCostRate=" & gf_ConvertNumToUSDecimal(CDbl(txtEmpCR.Text)) & ", FSBillRate=FSDirectMulti*" & gf_ConvertNumToUSDecimal(CDbl(txtEmpCR.Text)) & " WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "' AND FSDirectMulti IS NOT NULL")
                    hdnFSDirectMulti.Value = "false"
                End If
            End If
            ' Counts the product's current web users, then looks for this vendor among them. A
            ' vendor who is already listed gets no new row.
            If chkWebUser.Checked = True AndAlso hdnRemoveUser.Value = "false" Then  'Brings you to this part of codes if checkbox is checked during updating/modifying employee/vendor info
                lsSQL = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "';"
                intNumOfWebusers = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"), "Number")    'the current number of webusers
                lsSQL = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Session("txtEmpID") & "';"
                varWebUserResult = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))    'check if this employee is already a webuser
                If varWebUserResult = "" Then           'employee is currenty not a webuser
                    ' Example: with 5 paid users and 5 already assigned, the vendor is refused and
                    ' Session("chkEmpWebUser") is set to "0". The Employee UPDATE above has
                    ' already run by then.
                    If intNumOfWebusers >= Session("gvi_NumOfPaidWebUsers") Then    'we cannot add more webusers
                        'TO check if number of webusers alloted is reached to max
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> BRINOMEXShowModalAlert('" & Session("VNDRCustonLabel") & "','Status: You Cannot Mark Employee as BillQuick Web User as You have already assigned All Paid Users.'); </script>")
                        Session("chkEmpWebUser") = "0"
                    Else                            'We can add one more webuser
                        ' The SQL provider quotes the date, while others wrap it in # signs. The
                        ' ID is upper-cased, and ProdCode goes into both Misc1 and ProductID.
                        If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                            lsSQL = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                            lsSQL += " VALUES('" & UCase(Session("txtEmpID")) & "','" & Session("ProdCode") & "', '" & HttpContext.Current.Session("gs_ClientIPAddress") & "','" & MakeUSDATE(Date.UtcNow, True) & "','" & Session("ProdCode") & "');"
                        Else
                            lsSQL = "INSERT INTO WebUsers (EmployeeID,Misc1,Misc2,LastUpdated,ProductID)"
                            lsSQL += " VALUES('" & UCase(Session("txtEmpID")) & "','" & Session("ProdCode") & "', '" & HttpContext.Current.Session("gs_ClientIPAddress") & "',#" & MakeUSDATE(Date.UtcNow, True) & "#,'" & Session("ProdCode") & "');"
                        End If
                        gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), lsSQL)
                    End If
                End If
            Else
                ' Reached when the box is unchecked or hdnRemoveUser is not "false". The lookup
                ' filters by product, but gf_DeleteRecord is given only the vendor ID, key column
                ' and table.
                lsSQL = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Session("txtEmpID") & "';"
                If gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal")) <> "" Then
                    gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "WebUsers", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
                End If
            End If
            ' This is reached only when every write above succeeded. Any exception goes to the
            ' outer Catch, so the message is not shown.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
            ' Edit mode makes fp_HideShowControls show the attachment, next and previous links on
            ' later renders.
            Session("EmpMode") = "Edit"
            gp_SaveEmployeeSecurity()
            ' A failure while writing the log line is swallowed, so it does not reach the outer
            ' handler once the data is already saved.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Modify", txtEmpID.Text.Trim & " ")
            Catch ex As Exception

            End Try
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

End Class
