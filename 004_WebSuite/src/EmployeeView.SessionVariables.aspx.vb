' Fills the employee form, either by clearing every input to new-record defaults or by loading one
' Employee row and its web-user flag into the controls. One method does both, in a fixed order:
' the reset branch runs first, so when both flags are set the loaded row overwrites the defaults,
' and any column skipped as null keeps its reset value. The row is read with gf_ExecuteReader on
' the OleDbConnection kept in Session and copied field by field onto text boxes, check boxes and
' drop-down lists. A second scalar query then sets the web-user box. Session("EmpMode") and the
' class field fsLastNSS carry the outcome beyond this method.
Imports System.Data.OleDb
Imports System.Math

Partial Public Class Employee_EmployeeView
    Inherits BasePage

#Region " Methods "

#Region " -- TAB() Process Session Variables"

    ''' <summary>
    ''' pDoReset clears the form for a new employee, and pDoFlood loads the employee whose key is
    ''' pID. The two flags are independent. With both False nothing changes, and with pDoFlood True
    ''' but pID empty the load is skipped, so the form keeps whatever it already showed. Callers
    ''' that want a clean load should pass both flags, because fields whose column is null are left
    ''' untouched rather than blanked.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        ' The reader stays Nothing until the query runs, so the Finally block can hand it to
        ' gp_CloseReader even when the query itself failed.
        Dim rsData As System.Data.IDataReader = Nothing
        Dim lsSQL As String = ""
        Dim lsMemo As String = ""
        Dim lsTemp As String = ""
        ' One DateTime is reused for every date column read below. Each value is converted with
        ' CDate before it is turned back into text.
        Dim ldTemp As DateTime

        If pDoReset Then
            'Build empty item.
            Session("EmpMode") = "New"
            txtEmpID.Text = "" 'NO ID NEEDED!!
            txtEmpSS.Text = ""
            txtEmpFName.Text = ""
            txtEmpMI.Text = ""
            txtEmpLName.Text = ""
            txtEmpDept.Text = ""
            txtEmpTitle.Text = ""
            txtEmpStreet.Text = ""
            txtEmpstreet2.Text = ""
            txtEmpCity.Text = ""
            txtEmpState.Text = ""
            txtEmpZip.Text = ""
            txtEmpCountry.Text = ""
            txtEmpPhone.Text = ""
            txtMobNo.Text = ""
            txtEmpExt.Text = ""
            txtEmpFax.Text = ""
            txtEmpEmail.Text = ""
            txtEmpOther1.Text = ""
            txtEmpOther2.Text = ""
            ' These drop-down values must already exist as list items. Assigning a SelectedValue
            ' that the list lacks makes ASP.NET throw, and the reset branch has no Try around it.
            ddEmpStatus.SelectedValue = "Active"
            txtLogin.Text = ""
            txtEmpMemo.Text = ""
            txtMangr.Text = ""
            ddEmpSecurity.SelectedValue = "Default"
            ddEmpRole.SelectedItem.Value = "Default"
            ddSubmitTo.SelectedValue = "Anyone"
            ' Currency Code.
            ddEmpCurrency.SelectedIndex = 0
            'Must be the first code.
            chkEmpBQUser.Checked = False
            txtEmpBR.Text = ""
            txtEmpBROT.Text = ""
            txtEmpCR.Text = ""
            txtEmpCROT.Text = ""
            ' The Integer 1 is converted implicitly to the string "1", so a new employee starts
            ' with an overhead multiplier of one rather than blank.
            txtOverHeadMult.Text = 1
            txtEmpPayPeriod.Text = ""
            ' Amount, percentage, allowance and hour fields start at "0" so that numeric parsing
            ' elsewhere has a value. Identifier-like fields such as routing, W-2 and per-day hours
            ' start blank instead.
            txtEmpPayAmt.Text = "0"
            chkEmpAutoDep.Checked = False
            txtEmpAccNo.Text = ""
            txtEmpBankRoute.Text = ""
            ' Today becomes text in the server's current culture, date only, so the hire date
            ' defaults to the day the form is opened.
            txtHiredDate.Text = Today
            txtRaiseDate.Text = ""
            txtReleaseDate.Text = ""
            txtEmpPensPerc.Text = "0"
            txtEmpPensAmt.Text = "0"
            txtEmpMedPerc.Text = "0"
            txtEmpMedAmt.Text = "0"
            txtEmpDentalAmt.Text = "0"
            txtEmpDentalPerc.Text = "0"
            txtEmpVisionPerc.Text = "0"
            txtEmpVisionAmt.Text = "0"
            txtEmpDeferPerc.Text = "0"
            txtEmpDeferAmt.Text = "0"
            txtEmpCafPerc.Text = "0"
            txtEmpCafAmt.Text = "0"
            txtEmpDedAmt1Perc.Text = "0"
            txtEmpDedAmt1Amt.Text = "0"
            txtEmpDedAmt2Perc.Text = "0"
            txtEmpDedAmt2Amt.Text = "0"
            txtEmpFedAllow.Text = "0"
            txtEmpFedExtra.Text = "0"
            chkEmpDeffered.Checked = False
            chkEmpFuta.Checked = False
            chkEmpIncTax.Checked = False
            chkEmpMedicare.Checked = False
            chkEmpSocSec.Checked = False
            chkEmpPension.Checked = False
            txtEmpStateAllow.Text = "0"
            txtEmpStateExtra.Text = "0"
            txtEmpStateDI.Text = ""
            txtStateUnemp.Text = ""
            txtEmpStateW2.Text = ""
            txtStateWith.Text = ""
            txtEmpLocalAllow.Text = ""
            txtEmpLocalW2.Text = ""
            txtEmpStateDis.Text = ""
            txtEmpStateUnemp.Text = ""
            txtEmpStateWith.Text = ""
            txtEmpStateMisc.Text = ""
            txtEmpDetFName.Text = ""
            txtEmpRelation.Text = ""
            txtEmpPh.Text = ""
            txtEmpVacc.Text = "0"
            txtEmpHol.Text = "0"
            txtEmpSick.Text = "0"
            txtEmpOthHour1.Text = "0"
            txtEmpOthHour2.Text = "0"
            txtEmpPerDay.Text = ""
            txtEmpPerWeek.Text = ""
            txtCTHrs.Text = "0"
            ddCTFreq.SelectedIndex = 0
            chkEmpAutoOvertime.Checked = False
            chkEmpDate.Checked = False
            txtReminderDate.Text = ""
            txtNextReminderDate.Text = ""
            chkEmpRemind.Checked = False
            txtEmpRemindMess.Text = ""
            txtEmpOther3.Text = ""
            txtEmpOther4.Text = ""
            txtEmpOther5.Text = ""
            chkWebUser.Checked = False
            'MNO-118, grab from the system setting.
            chkAutoApproveTE.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, "")
            chkAutoApproveEL.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, "")

            ' "ALL" is the default group text for a new employee. A non-null DefaultGroupID in a
            ' loaded row replaces it.
            txtEmployeeDefaultGroup.Text = "ALL"

        End If

        If pDoFlood Then

            rsData = Nothing
            lsMemo = ""
            lsSQL = ""

            ' Without a key there is nothing to load, so an empty pID makes the load branch a
            ' no-op even when pDoFlood is True.
            If pID <> "" Then
                'on edit
                lsSQL = "SELECT * FROM Employee" & " WHERE EmployeeID = '" & pID.Replace("'", "''") & "';"
                ' A single Try covers the whole load. The first exception stops mapping at that
                ' column, so earlier controls keep their new values, later ones keep their old
                ' values, and the web-user query below is also skipped.
                Try
                    'Generate a recordset.
                    rsData = gf_ExecuteReader(lsSQL, CType(Session("CnGlobal"), OleDbConnection))

                    'Fill in the data from the Database to the layout:
                    ' EMPLOYEE INFO TAB
                    While rsData.Read
                        ' The mode is set inside the loop, so it becomes "Edit" only when a row
                        ' really exists.
                        Session("EmpMode") = "Edit"
                        ' Appending "" to a field converts DBNull to an empty string, so CStr
                        ' never sees a null. The same pattern is used for every plain text column
                        ' below.
                        txtEmpID.Text = CStr(rsData.Item("EmployeeID") & "")
                        lblSelectedEmployee.Visible = True
                        ' The heading shows key, first and last name joined with " - " and a
                        ' space, for example "E100 - Ann Lee".
                        lblSelectedEmployee.Text = rsData.Item("EmployeeID") & " - " & rsData.Item("EmpFName") & " " & rsData.Item("EmpLName")

                        ' The key box is locked once a stored employee is shown, so the key that
                        ' identifies the row cannot be edited.
                        txtEmpID.Enabled = False
                        'MNO-68, adding format to SS number.
                        txtEmpSS.Text = gf_FormatPhoneNumber2(CStr(rsData.Item("EmpSSN") & ""), CStr(Session("EmpSSN")), "SSN")
                        'MNO-185, fix the mising title.
                        If CStr(rsData.Item("EmpSalt") & "") <> "" Then
                            ' The missing-item handler is only called for a non-empty salutation.
                            ' It runs before Text is assigned on the next statement, because
                            ' setting a DropDownList to a value not in its items throws.
                            gf_HandleMissingComboItem(ddEmpSalute, CStr(rsData.Item("EmpSalt")), False, True)
                        End If


                        ddEmpSalute.Text = CStr(rsData.Item("EmpSalt") & "")
                        txtEmpFName.Text = CStr(rsData.Item("EmpFName") & "")
                        txtEmpMI.Text = CStr(rsData.Item("EmpMI") & "")
                        txtEmpLName.Text = CStr(rsData.Item("EmpLName") & "")
                        txtEmpDept.Text = CStr(rsData.Item("EmpDepartment") & "")
                        txtEmpTitle.Text = CStr(rsData.Item("EmpTitle") & "")
                        txtEmpStreet.Text = CStr(rsData.Item("EmpStreet") & "")
                        txtEmpstreet2.Text = CStr(rsData.Item("EmpStreet2") & "")
                        txtEmpCity.Text = CStr(rsData.Item("EmpCity") & "")
                        txtEmpState.Text = CType(rsData.Item("EmpState") & "", String)
                        txtEmpZip.Text = gf_FormatPhoneNumber2(CStr(rsData.Item("EmpZip") & ""), CStr(Session("Emp_Zip")), "Zip")
                        txtEmpCountry.Text = CStr(rsData.Item("EmpCountry") & "")
                        txtEmpPhone.Text = gf_FormatPhoneNumber2(CStr(rsData.Item("EmpHPhone") & ""), CStr(Session("EmpPhone")), "Phone")
                        txtMobNo.Text = gf_FormatPhoneNumber2(CStr(rsData.Item("MobileNumber") & ""), CStr(Session("EmpMobile")), "Phone")
                        txtEmpExt.Text = CType(rsData.Item("EmpExtension") & "", String)
                        txtEmpFax.Text = gf_FormatPhoneNumber2(CStr(rsData.Item("EmpHFax") & ""), CStr(Session("EmpFax")), "Phone")
                        txtEmpEmail.Text = CStr(rsData.Item("EmpEmail") & "")
                        txtEmpOther1.Text = CStr(rsData.Item("EmpOther1") & "")
                        txtEmpOther2.Text = CStr(rsData.Item("EmpOther2") & "")
                        'MNO-55, cant set dropdown until it can find the value
                        ddEmpStatus.SelectedValue = CStr(rsData.Item("Status") & "")
                        lsMemo = CStr(rsData.Item("EmpMemo") & "")
                        ' The memo is stored as RTF and converted to plain text only when present.
                        ' An empty memo leaves txtEmpMemo as it was, which is blank only if the
                        ' reset ran first.
                        If lsMemo.Length > 0 Then
                            txtEmpMemo.Text = CRTF2Text(lsMemo)
                        End If

                        txtMangr.Text = CType(rsData.Item("EmpManager") & "", String)
                        ' Security level follows the same pattern as the salutation: make sure the
                        ' stored value can be selected, then assign it.
                        If CStr(rsData.Item("EmpNSS") & "") <> "" Then
                            gf_HandleMissingComboItem(ddEmpSecurity, CStr(rsData.Item("EmpNSS")), False, True)
                        End If
                        ddEmpSecurity.Text = CStr(rsData.Item("EmpNSS") & "")

                        ' The security value as loaded is copied into the class field fsLastNSS,
                        ' so it remains available after this method returns.
                        fsLastNSS = ddEmpSecurity.Text

                        ' Role and submit-to are stored as positions, and the string is converted
                        ' implicitly to an Integer index. A stored value that is not a number, or
                        ' is past the end of the list, raises an exception that ends the load at
                        ' this point.
                        ddEmpRole.SelectedIndex = CStr(rsData.Item("EmpRole") & "")
                        ddSubmitTo.SelectedIndex = CStr(rsData.Item("SubmitTo") & "")

                        If Not IsDBNull(rsData.Item("BQUser")) Then
                            ' The Boolean is turned into "True" or "False" and converted back when
                            ' assigned to Checked. A null column leaves the box unchanged. The
                            ' same round trip is used for the other Boolean flags below.
                            chkEmpBQUser.Checked = CStr(CType(rsData.Item("BQUser"), Boolean) & "")
                        End If

                        ' Rates are shown as currency text with gs_DecimalPlacesForRates digits
                        ' after the point. For example, 12.5 with two places shows as $12.50 under
                        ' a US culture.
                        txtEmpBR.Text = FormatCurrency(rsData.Item("EmpBillRate"), gs_DecimalPlacesForRates) & ""
                        txtEmpBROT.Text = FormatCurrency(rsData.Item("EmpOTBillRate"), gs_DecimalPlacesForRates) & ""
                        txtEmpCR.Text = FormatCurrency(rsData.Item("EmpCostRate"), gs_DecimalPlacesForRates) & ""
                        txtEmpCROT.Text = FormatCurrency(rsData.Item("EmpOTCostRate"), gs_DecimalPlacesForRates) & ""
                        txtOverHeadMult.Text = CStr(rsData.Item("OverheadFactor") & "")
                        txtEmpPayPeriod.Text = CStr(rsData.Item("EPPayPeriod") & "")

                        ' The currency is selected by its stored ID only when one is present.
                        ' Otherwise the list keeps its current selection, which is index 0 after a
                        ' reset.
                        If Not IsDBNull(rsData.Item("CurrencyID")) Then
                            ddEmpCurrency.SelectedValue = rsData.Item("CurrencyID").ToString
                        End If

                        'Set pay amt to zero if it is null
                        If Not IsDBNull(rsData.Item("EPSalary")) Then
                            txtEmpPayAmt.Text = CStr(CStr(rsData.Item("EPSalary") & ""))
                        Else
                            txtEmpPayAmt.Text = "0"
                        End If

                        txtEmpPayAmt.Text = CStr(rsData.Item("EPSalary") & "")
                        If Not IsDBNull(rsData.Item("EmpAutoDeposit")) Then
                            chkEmpAutoDep.Checked = CStr(CType(rsData.Item("EmpAutoDeposit"), Boolean) & "")
                        End If

                        txtEmpAccNo.Text = CStr(rsData.Item("EmpBankAcct") & "")
                        txtEmpBankRoute.Text = CStr(rsData.Item("EmpBankRtng") & "")


                        ' A null hire date keeps the existing text, which is Today after a reset.
                        ' The raise and release dates below are instead blanked when null.
                        If Not IsDBNull(rsData.Item("EmpDateHired")) Then
                            ldTemp = CDate(rsData.Item("EmpDateHired"))
                            ' CStr on a Date uses the current culture and adds the time only when
                            ' it is not midnight, so a date-only value shows as just the date.
                            txtHiredDate.Text = CStr(ldTemp)
                        End If

                        If Not IsDBNull(rsData.Item("EPDateLastRaise")) Then
                            ldTemp = CDate(rsData.Item("EPDateLastRaise"))
                            txtRaiseDate.Text = CStr(ldTemp)
                        Else
                            txtRaiseDate.Text = ""
                        End If


                        If Not IsDBNull(rsData.Item("EmpDateReleased")) Then
                            ldTemp = CDate(rsData.Item("EmpDateReleased"))
                            txtReleaseDate.Text = CStr(ldTemp)
                        Else
                            txtReleaseDate.Text = ""
                        End If


                        ' Each percentage and amount column falls back to "0" when null, matching
                        ' the reset defaults, so every numeric box on the deductions section has
                        ' some value after a load.
                        If Not IsDBNull(rsData.Item("EmpPensionPerc")) Then
                            txtEmpPensPerc.Text = CStr(rsData.Item("EmpPensionPerc"))
                        Else
                            txtEmpPensPerc.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CStr(rsData.Item("EmpPensionAmt"))
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CStr(rsData.Item("EmpPensionAmt"))
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CStr(rsData.Item("EmpPensionAmt"))
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CStr(rsData.Item("EmpPensionAmt"))
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpMedPerc")) Then
                            txtEmpMedPerc.Text = CStr(rsData.Item("EmpMedPerc"))
                        Else
                            txtEmpMedPerc.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpMedAmt")) Then
                            txtEmpMedAmt.Text = CStr(rsData.Item("EmpMedAmt"))
                        Else
                            txtEmpMedAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpDentAmt")) Then
                            txtEmpDentalAmt.Text = CStr(rsData.Item("EmpDentAmt"))
                        Else
                            txtEmpDentalAmt.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpDentPerc")) Then
                            txtEmpDentalPerc.Text = CStr(rsData.Item("EmpDentPerc"))
                        Else
                            txtEmpDentalPerc.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpVisPerc")) Then
                            txtEmpVisionPerc.Text = CStr(rsData.Item("EmpVisPerc"))
                        Else
                            txtEmpVisionPerc.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpVisAmt")) Then
                            txtEmpVisionAmt.Text = CStr(rsData.Item("EmpVisAmt"))
                        Else
                            txtEmpVisionAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpDefPymtPerc")) Then
                            txtEmpDeferPerc.Text = CStr(rsData.Item("EmpDefPymtPerc"))
                        Else
                            txtEmpDeferPerc.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpDefPymt")) Then
                            txtEmpDeferAmt.Text = CStr(rsData.Item("EmpDefPymt"))
                        Else
                            txtEmpDeferAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpCafeteriaPerc")) Then
                            txtEmpCafPerc.Text = CStr(rsData.Item("EmpCafeteriaPerc"))
                        Else
                            txtEmpCafPerc.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpCafeteriaAmt")) Then
                            txtEmpCafAmt.Text = CStr(rsData.Item("EmpCafeteriaAmt"))
                        Else
                            txtEmpCafAmt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpOtherDeduct1Perc")) Then
                            txtEmpDedAmt1Perc.Text = CStr(rsData.Item("EmpOtherDeduct1Perc"))
                        Else
                            txtEmpDedAmt1Perc.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpOtherDeduct1Amt")) Then
                            txtEmpDedAmt1Amt.Text = CStr(rsData.Item("EmpOtherDeduct1Amt"))
                        Else
                            txtEmpDedAmt1Amt.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EmpOtherDeduct2Perc")) Then
                            txtEmpDedAmt2Perc.Text = CStr(rsData.Item("EmpOtherDeduct2Perc"))
                        Else
                            txtEmpDedAmt2Perc.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EmpDentPerc")) Then
                            txtEmpDedAmt2Amt.Text = CStr(rsData.Item("EmpDentPerc"))
                        Else
                            txtEmpDedAmt2Amt.Text = "0"
                        End If

                        Try
                            ' Filing status text is mapped onto fixed list positions: Single to 1,
                            ' Married to 2, HeadofHousehold to 3. Any other text leaves the
                            ' selection unchanged, and position 0 is chosen only from the Catch.
                            If Not IsDBNull(rsData.Item("EPFedStatus")) Then
                                If rsData.Item("EPFedStatus") = "Single" Then
                                    ddEmpFedStatus.Items(1).Selected = True
                                ElseIf rsData.Item("EPFedStatus") = "Married" Then
                                    ddEmpFedStatus.Items(2).Selected = True
                                ElseIf rsData.Item("EPFedStatus") = "HeadofHousehold" Then
                                    ddEmpFedStatus.Items(3).Selected = True
                                End If
                            End If
                        Catch ex As Exception
                            ' The Catch handles a list with too few items for the index used
                            ' above. Any exception here is absorbed, so the rest of the load
                            ' continues.
                            ddEmpFedStatus.Items(0).Selected = True
                        End Try

                        If Not IsDBNull(rsData.Item("EPFedAllow")) Then
                            txtEmpFedAllow.Text = CStr(rsData.Item("EPFedAllow"))
                        Else
                            txtEmpFedAllow.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EPFedExtra")) Then
                            txtEmpFedExtra.Text = CStr(rsData.Item("EPFedExtra"))
                        Else
                            txtEmpFedExtra.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPDeferred")) Then
                            ' These flags are assigned straight from the column object and
                            ' converted implicitly to Boolean. A null column leaves the box as the
                            ' reset or the previous load set it.
                            chkEmpDeffered.Checked = rsData.Item("EPDeferred")
                        End If
                        If Not IsDBNull(rsData.Item("EPFuta")) Then
                            chkEmpFuta.Checked = rsData.Item("EPFuta")
                        End If
                        If Not IsDBNull(rsData.Item("EPFedTax")) Then
                            chkEmpIncTax.Checked = rsData.Item("EPFedTax")
                        End If
                        If Not IsDBNull(rsData.Item("EPMCare")) Then
                            chkEmpMedicare.Checked = rsData.Item("EPMCare")
                        End If
                        If Not IsDBNull(rsData.Item("EPSSec")) Then
                            chkEmpSocSec.Checked = rsData.Item("EPSSec")
                        End If
                        If Not IsDBNull(rsData.Item("EPPension")) Then
                            chkEmpPension.Checked = rsData.Item("EPPension")
                        End If

                        ' State filing status uses the same text-to-position mapping and fallback
                        ' as the federal one.
                        Try
                            If Not IsDBNull(rsData.Item("EPStateStatus")) Then
                                If rsData.Item("EPStateStatus") = "Single" Then
                                    ddEmpStateStatus.Items(1).Selected = True
                                ElseIf rsData.Item("EPStateStatus") = "Married" Then
                                    ddEmpStateStatus.Items(2).Selected = True
                                ElseIf rsData.Item("EPStateStatus") = "HeadofHousehold" Then
                                    ddEmpStateStatus.Items(3).Selected = True
                                End If
                            End If
                        Catch ex As Exception
                            ddEmpStateStatus.Items(0).Selected = True

                        End Try

                        If Not IsDBNull(rsData.Item("EPStateAllow")) Then
                            txtEmpStateAllow.Text = CStr(rsData.Item("EPStateAllow"))
                        Else
                            txtEmpStateAllow.Text = "0"
                        End If
                        If Not IsDBNull(rsData.Item("EPStateExtra")) Then
                            txtEmpStateExtra.Text = CStr(rsData.Item("EPStateExtra"))
                        Else
                            txtEmpStateExtra.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPStateDI")) Then
                            ' In a loaded row, null state and local fields show "0", while the
                            ' reset leaves several of the same boxes blank. Whether a box is empty
                            ' therefore depends on which branch ran last.
                            txtEmpStateDI.Text = CStr(rsData.Item("EPStateDI"))
                        Else
                            txtEmpStateDI.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPStatesUI")) Then
                            txtStateUnemp.Text = CStr(rsData.Item("EPStatesUI"))
                        Else
                            txtStateUnemp.Text = "0"
                        End If


                        If Not IsDBNull(rsData.Item("EPStateW2ID")) Then
                            txtEmpStateW2.Text = CStr(rsData.Item("EPStateW2ID"))
                        Else
                            txtEmpStateW2.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPStatesWH")) Then
                            txtStateWith.Text = CStr(rsData.Item("EPStatesWH"))
                        Else
                            txtStateWith.Text = "0"
                        End If

                        ' Local filing status uses the same text-to-position mapping and fallback
                        ' as the federal and state ones.
                        Try
                            If Not IsDBNull(rsData.Item("EPLocalStatus")) Then
                                If rsData.Item("EPLocalStatus") = "Single" Then
                                    ddEmpLocalStatus.Items(1).Selected = True
                                ElseIf rsData.Item("EPLocalStatus") = "Married" Then
                                    ddEmpLocalStatus.Items(2).Selected = True
                                ElseIf rsData.Item("EPLocalStatus") = "HeadofHousehold" Then
                                    ddEmpLocalStatus.Items(3).Selected = True
                                End If
                            End If
                        Catch ex As Exception
                            ddEmpLocalStatus.Items(0).Selected = True

                        End Try

                        If Not IsDBNull(rsData.Item("EPLocalAllow")) Then
                            txtEmpLocalAllow.Text = CStr(rsData.Item("EPLocalAllow"))
                        Else
                            txtEmpLocalAllow.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPLocalW2ID")) Then
                            txtEmpLocalW2.Text = CStr(rsData.Item("EPLocalW2ID"))
                        Else
                            txtEmpLocalW2.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPPayItemsStateDI")) Then
                            txtEmpStateDis.Text = CStr(rsData.Item("EPPayItemsStateDI"))
                        Else
                            txtEmpStateDis.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPPayItemsSUI")) Then
                            txtEmpStateUnemp.Text = CStr(rsData.Item("EPPayItemsSUI"))
                        Else
                            txtEmpStateUnemp.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPPayItemsWH")) Then
                            txtEmpStateWith.Text = CStr(rsData.Item("EPPayItemsWH"))
                        Else
                            txtEmpStateWith.Text = "0"
                        End If

                        If Not IsDBNull(rsData.Item("EPStateMisc")) Then
                            txtEmpStateMisc.Text = CStr(rsData.Item("EPStateMisc"))
                        Else
                            txtEmpStateMisc.Text = "0"
                        End If

                        'MNO-190, everything forget to update.
                        txtEmpDetFName.Text = CStr(rsData.Item("EmpContact") & "")
                        txtEmpRelation.Text = CStr(rsData.Item("EmpContactRelation") & "")

                        ' The contact phone goes through the single-argument gf_FormatPhoneNumber,
                        ' not the Session-driven variant used for the employee's own numbers. When
                        ' the column is null the box keeps its prior text.
                        If Not IsDBNull(rsData.Item("EmpContactPhone")) Then
                            txtEmpPh.Text = CStr(gf_FormatPhoneNumber(rsData.Item("EmpContactPhone")) & "")
                        End If


                        ' TE TAB
                        txtEmpVacc.Text = CStr(rsData.Item("EmpVac") & "")
                        txtEmpHol.Text = CStr(rsData.Item("EmpHol") & "")
                        txtEmpSick.Text = CStr(rsData.Item("EmpSick") & "")
                        txtEmpOthHour1.Text = CStr(rsData.Item("EmpOtherHrs1") & "")
                        txtEmpOthHour2.Text = CStr(rsData.Item("EmpOtherHrs2") & "")
                        txtEmpPerDay.Text = CStr(rsData.Item("StandardDayHours") & "")
                        txtEmpPerWeek.Text = CStr(rsData.Item("StandardHours") & "")
                        txtCTHrs.Text = CStr(rsData.Item("CompTimeHours") & "")
                        If Not IsDBNull(rsData.Item("CompTimeFreq")) Then
                            ' The comp-time frequency column is used as a list position. The null
                            ' branch converts the string "0" to index 0.
                            ddCTFreq.SelectedIndex = rsData.Item("CompTimeFreq")
                        Else
                            ddCTFreq.SelectedIndex = "0"
                        End If

                        If Not IsDBNull(rsData.Item("AutoOTCheck")) Then
                            chkEmpAutoOvertime.Checked = CStr(CType(rsData.Item("AutoOTCheck"), Boolean) & "")
                        End If

                        ' REMINDERS TAB
                        If Not IsDBNull(rsData.Item("EmpReminderOnOff")) Then
                            chkEmpDate.Checked = CStr(CType(rsData.Item("EmpReminderOnOff"), Boolean) & "")
                        End If

                        If Not IsDBNull(rsData.Item("EmpReminderDate")) Then
                            ldTemp = CDate(rsData.Item("EmpReminderDate"))
                            txtReminderDate.Text = CStr(ldTemp)
                        Else
                            txtReminderDate.Text = ""
                        End If

                        If Not IsDBNull(rsData.Item("EmpNextImpDate")) Then
                            Dim tempDate3 As DateTime
                            tempDate3 = CDate(rsData.Item("EmpNextImpDate"))
                            txtNextReminderDate.Text = CStr(tempDate3)
                        Else
                            txtNextReminderDate.Text = ""
                        End If

                        If Not IsDBNull(rsData.Item("EmpLoadReminder")) Then
                            chkEmpRemind.Checked = CStr(CType(rsData.Item("EmpLoadReminder"), Boolean) & "")
                        End If

                        txtEmpRemindMess.Text = CStr(rsData.Item("EmpReminderMessage") & "")

                        'MNO-55, fix the mising properties.
                        txtEmpOther3.Text = CStr(rsData.Item("EmpOther3") & "")
                        txtEmpOther4.Text = CStr(rsData.Item("EmpOther4") & "")
                        txtEmpOther5.Text = CStr(rsData.Item("EmpOther5") & "")

                        ' OrElse skips the comparison with 0 when the column is null, because
                        ' comparing DBNull to a number would throw. Any non-zero value, such as 1
                        ' or -1, ticks the box.
                        If rsData.Item("AutoApproveTime") Is DBNull.Value OrElse rsData.Item("AutoApproveTime") = 0 Then
                            chkAutoApproveTE.Checked = False
                        Else
                            chkAutoApproveTE.Checked = True
                        End If

                        'auto approve expense
                        If rsData.Item("AutoApproveExpense") Is DBNull.Value OrElse rsData.Item("AutoApproveExpense") = 0 Then
                            chkAutoApproveEL.Checked = False
                        Else
                            chkAutoApproveEL.Checked = True
                        End If

                        If Not IsDBNull(rsData.Item("LoginID")) Then
                            txtLogin.Text = rsData.Item("LoginID") & ""
                        End If

                        ' The default group is only replaced when the row has one, so a null keeps
                        ' "ALL" from a reset or the previous text otherwise.
                        If Not IsDBNull(rsData.Item("DefaultGroupID")) Then
                            txtEmployeeDefaultGroup.Text = rsData.Item("DefaultGroupID") & ""
                        End If

                        If Not IsDBNull(rsData.Item("APAccountID")) Then
                            ' The accounts-payable value must match an item in the list, or the
                            ' assignment throws. It is the last column mapped, so such a failure
                            ' skips only the web-user check that follows.
                            ddAccountsPayable.SelectedValue = rsData.Item("APAccountID")
                        End If

                    End While

                    ' The reader is closed before the second query is run on the same connection.
                    Call mdlGProc.gp_CloseReader(rsData)

                    'Check if this item has webusers rights or not.
                    lsSQL = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & pID.Replace("'", "''") & "';"
                    lsTemp = gf_ExecuteQueryScalar(lsSQL, CType(Session("CnGlobal"), OleDbConnection))


                    ' An empty scalar result is taken as no matching WebUsers row, so the box is
                    ' cleared. Any returned key ticks it.
                    If lsTemp = "" Then
                        chkWebUser.Checked = False
                    Else
                        chkWebUser.Checked = True
                    End If


                Catch _err As Exception
                    ' Exceptions from either query or any mapping step are passed to
                    ' gp_ExceptionHandler here and are not rethrown to the caller.
                    Call mdlGProc.gp_ExceptionHandler(_err, False, "")
                Finally
                    ' The reader is closed again on every path, including when the load failed
                    ' part way through the loop.
                    Call mdlGProc.gp_CloseReader(rsData)
                    lsSQL = Nothing
                    lsMemo = Nothing
                End Try

            End If

        End If

    End Sub

#End Region

#End Region

End Class
