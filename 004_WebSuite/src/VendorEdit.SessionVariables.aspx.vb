' Resets a vendor edit form's controls to defaults, fills them from an Employee row found by ID,
' or both in that order, and then flags whether the vendor has a WebUsers login for the current
' product. Edit state passes to the rest of the page through Session keys: "EmpMode" ("New" or
' "Edit"), "txtEmpID", "VendorID" and "ddEmpSecurity". Both queries run on the connection held in
' Session("cnGlobal"). When both flags are set, the reset values stay in place for every column
' the load skips because it is null or empty.
Imports BQTimeLock2015Netx64.Time
Imports System.Runtime.InteropServices
Imports BQ.Vendor
Imports BQApp.Common
Imports System.Web.UI.WebControls
Imports BQTimeLock2015Netx64
Imports BQApp.Admin
Imports Microsoft.VisualBasic.ControlChars
Partial Public Class Vendor_VendorEdit
    Inherits BasePage

#Region "Vendor"


#Region "Form Procedures"


    ''' <summary>
    ''' pDoReset blanks the controls and sets mode to New, and pNewMode is only read inside that
    ''' reset. pDoFlood loads the row for pID. Reset always runs before flood, so a found row
    ''' overwrites the defaults.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "", Optional ByVal pNewMode As Boolean = False)
        ' Holds the default vendor term read from settings; it is only assigned in new mode.
        Dim lSettings As String

        If pDoReset = True Then

            ' "New" stays in the session unless a later flood finds a matching row and switches it
            ' to "Edit".
            Session("EmpMode") = "New"

            txtEmpID.Text = ""
            txtEmpSS.Text = ""
            txtEmpFName.Text = ""
            txtEmpMI.Text = ""
            txtEmpLName.Text = ""
            txtCompany.Text = ""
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
            txtEmpPerDay.Text = ""
            txtEmpPerWeek.Text = ""
            chkEmpAutoOvertime.Checked = False
            ' Assigning SelectedValue requires an item with that value in the list; ASP.NET throws
            ' ArgumentOutOfRangeException otherwise. The same holds for "Default" and "Anyone"
            ' below.
            ddEmpStatus.SelectedValue = "Active"
            ddVendorCurrency.SelectedIndex = 0
            ddVendorTerm.SelectedIndex = 0
            ddVendorType.SelectedIndex = 0
            ddEmpSecurity.SelectedValue = "Default"
            txtEmpMemo.Text = ""
            Session("ddEmpSecurity") = ""
            ddEmpRole.SelectedIndex = 0
            ddSubmitTo.SelectedValue = "Anyone"
            chkEmpBQUser.Checked = False
            chkWebUser.Checked = False
            txtEmpBR.Text = ""
            txtEmpBROT.Text = ""
            txtEmpCR.Text = ""
            txtEmpCROT.Text = ""
            ' Both values are converted to text implicitly: the overhead multiplier shows "1", and
            ' today's date uses the current culture's short date format.
            txtOverHeadMult.Text = 1
            txtHiredDate.Text = Today
            txtReleaseDate.Text = ""
            ' The setting falls back to "0" and is converted to Boolean on assignment, so a
            ' missing setting leaves the box unchecked.
            chkAutoApproveTE.Checked = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, "")
            chkAutoApproveEL.Checked = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, "")
            txtEmpDetFName.Text = ""
            txtEmpRelation.Text = ""
            txtEmpPh.Text = ""
            txtMangr.Text = ""
            chkEmpDate.Checked = False
            txtReminderDate.Text = ""
            txtNextReminderDate.Text = ""
            chkEmpRemind.Checked = False
            txtEmpRemindMess.Text = ""
            txtEmpOther3.Text = ""
            txtEmpOther4.Text = ""
            txtEmpOther5.Text = ""
            txtLogin.Text = ""
            txtVendorDefaultGroup.Text = "All Vendors"
            Session("ddEmpSecurity") = ""

            If pNewMode = True Then
                lSettings = mdlGProc.gf_GetSettings(Session("cnGlobal"), "GENERAL_VENDOR_TERM", "", False, "")
                ' A stored term equal to the empty GUID string, or an empty string, counts as
                ' unset and uses the "Net 30" fallback.
                If lSettings <> Guid.Empty.ToString AndAlso lSettings <> String.Empty Then
                    ' Hands the stored term to gf_HandleMissingComboItem for ddVendorTerm instead
                    ' of selecting by text.
                    mdlWebUI.gf_HandleMissingComboItem(ddVendorTerm, lSettings, False, False)
                Else
                    ' If no item has the text "Net 30", FindByText returns Nothing, IndexOf gives
                    ' -1, and the selection is cleared.
                    ddVendorTerm.SelectedIndex = ddVendorTerm.Items.IndexOf(ddVendorTerm.Items.FindByText("Net 30"))
                    lSettings = ddVendorTerm.SelectedValue
                End If
            End If
        End If

        If pDoFlood = True Then

            Dim rsTemp As IDataReader = Nothing
            ' The requested ID goes into the session even if no row matches. A match replaces it
            ' with the trimmed ID.
            Session("txtEmpID") = pID
            ' An empty ID skips both queries and leaves every control as it was.
            If pID <> "" Then


                Dim lcSQL As String
                Dim lcEmpDesc As String
                ' Single quotes are doubled so the ID stays inside the literal. For example,
                ' O'Neil becomes 'O''Neil'.
                lcSQL = "SELECT * FROM Employee WHERE EmployeeID = " & "'" & pID.Replace("'", "''") & "'" & ";"

                Try

                    rsTemp = mdlGDataAccess.gf_ExecuteReader(lcSQL, Session("cnGlobal"))
                    ' Only the first row is read. With no row, the controls and mode are left
                    ' alone, but the WebUsers check below still runs.
                    If rsTemp.Read Then

                        Session("EmpMode") = "Edit"
                        txtEmpID.Text = rsTemp("EmployeeID") & ""
                        lblSelectedVendor.Visible = True
                        lblSelectedVendor.Text = rsTemp("EmployeeID") & " - " & rsTemp("EmpFName") & " " & rsTemp("EmpLName")
                        Session("txtEmpID") = txtEmpID.Text.Trim
                        Session("VendorID") = txtEmpID.Text.Trim
                        ' The key box is disabled once a record is loaded, so the ID being edited
                        ' cannot change.
                        txtEmpID.Enabled = False
                        txtEmpSS.Text = rsTemp("EmpSSN") & ""
                        ' The combo helper is called only for a non-empty salutation. The Text
                        ' assignment after it then picks the matching item.
                        If rsTemp("EmpSalt") & "" <> "" Then
                            mdlWebUI.gf_HandleMissingComboItem(ddEmpName, rsTemp("EmpSalt"), False, True)
                        End If
                        ddEmpName.Text = rsTemp("EmpSalt") & ""
                        txtMangr.Text = rsTemp("EmpManager") & ""
                        txtEmpFName.Text = rsTemp("EmpFName") & ""
                        txtEmpMI.Text = rsTemp("EmpMI") & ""
                        txtEmpLName.Text = rsTemp("EmpLName") & ""
                        txtCompany.Text = rsTemp("EmpCompany") & ""
                        txtEmpTitle.Text = rsTemp("EmpTitle") & ""
                        txtEmpStreet.Text = rsTemp("EmpStreet") & ""
                        txtEmpstreet2.Text = rsTemp("EmpStreet2") & ""
                        txtEmpCity.Text = rsTemp("EmpCity") & ""
                        txtEmpState.Text = rsTemp("EmpState") & ""
                        ' Zip, phone, mobile and fax pass through gf_FormatPhoneNumber2 with
                        ' per-field format values held in the session.
                        txtEmpZip.Text = mdlWebUI.gf_FormatPhoneNumber2(rsTemp("EmpZip") & "", Session("Ven_Zip"), "Zip")
                        txtEmpCountry.Text = rsTemp("EmpCountry") & ""
                        txtEmpPhone.Text = mdlWebUI.gf_FormatPhoneNumber2(rsTemp("EmpHPhone") & "", Session("VenPhone"), "Phone")
                        txtMobNo.Text = mdlWebUI.gf_FormatPhoneNumber2(rsTemp("MobileNumber") & "", Session("VenMobile"), "Phone")
                        txtEmpExt.Text = rsTemp("EmpExtension") & ""
                        txtEmpFax.Text = mdlWebUI.gf_FormatPhoneNumber2(rsTemp("EmpHFax") & "", Session("VenFax"), "Phone")
                        txtEmpEmail.Text = rsTemp("EmpEmail") & ""
                        txtEmpOther1.Text = rsTemp("EmpOther1") & ""
                        txtEmpOther2.Text = rsTemp("EmpOther2") & ""
                        ddEmpStatus.SelectedValue = rsTemp("Status") & ""
                        lcEmpDesc = rsTemp("EmpMemo") & ""
                        ' The memo column is treated as RTF and converted to plain text. An empty
                        ' memo leaves the box untouched, and a prior reset has already blanked it.
                        If lcEmpDesc.Length > 0 Then txtEmpMemo.Text = CRTF2Text(lcEmpDesc)

                        txtMangr.Text = rsTemp("EmpManager") & ""
                        If rsTemp("EmpNSS") & "" <> "" Then
                            mdlWebUI.gf_HandleMissingComboItem(ddEmpSecurity, rsTemp("EmpNSS"), False, True)
                        End If
                        ddEmpSecurity.Text = rsTemp("EmpNSS") & ""
                        Session("ddEmpSecurity") = ddEmpSecurity.Text
                        ' EmpRole holds a list position, not a value. A null or empty column is
                        ' skipped, and the list keeps its current selection.
                        If rsTemp("EmpRole") & "" <> "" Then ddEmpRole.SelectedIndex = rsTemp("EmpRole") & ""
                        ' Like EmpRole, SubmitTo stores a list position. For example, "2" selects
                        ' the third item.
                        If rsTemp("SubmitTo") & "" <> "" Then ddSubmitTo.SelectedIndex = rsTemp("SubmitTo") & ""
                        If Not IsDBNull(rsTemp("BQUser")) Then
                            ' CBool followed by & "" yields "True" or "False", which converts back
                            ' to Boolean when assigned to Checked.
                            chkEmpBQUser.Checked = (CBool(rsTemp("BQUser")) & "")
                        End If
                        ' A null rate becomes "0" before formatting, with gs_DecimalPlacesForRates
                        ' digits in the current culture. For example, with two digits in an en-US
                        ' culture, 0 shows as "$0.00".
                        txtEmpBR.Text = FormatCurrency(IIf(IsDBNull(rsTemp("EmpBillRate")), "0", rsTemp("EmpBillRate")),
                                                            gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault,
                                                            TriState.UseDefault)
                        txtEmpBROT.Text = FormatCurrency(IIf(IsDBNull(rsTemp("EmpOTBillRate")), "0", rsTemp("EmpOTBillRate")),
                            gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                        txtEmpCR.Text = FormatCurrency(IIf(IsDBNull(rsTemp("EmpCostRate")), "0", rsTemp("EmpCostRate")),
                            gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                        txtEmpCROT.Text = FormatCurrency(IIf(IsDBNull(rsTemp("EmpOTCostRate")), "0", rsTemp("EmpOTCostRate")),
                            gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                        txtOverHeadMult.Text = rsTemp("OverheadFactor") & ""
                        ' Currency, term and type are matched by the key's string form. A null key
                        ' keeps the current selection.
                        If Not IsDBNull(rsTemp("CurrencyID")) Then ddVendorCurrency.SelectedValue = rsTemp("CurrencyID").ToString()
                        If Not IsDBNull(rsTemp("TermID")) Then ddVendorTerm.SelectedValue = rsTemp("TermID").ToString()
                        If Not IsDBNull(rsTemp("VendorType")) Then ddVendorType.SelectedValue = rsTemp("VendorType").ToString()

                        ' OrElse short-circuits, so the comparison with 0 never runs on DBNull.
                        ' Any non-zero value checks the box.
                        If rsTemp("AutoApproveTime") Is DBNull.Value OrElse rsTemp("AutoApproveTime") = 0 Then

                            chkAutoApproveTE.Checked = False
                        Else
                            chkAutoApproveTE.Checked = True
                        End If
                        If rsTemp("AutoApproveExpense") Is DBNull.Value OrElse rsTemp("AutoApproveExpense") = 0 Then
                            chkAutoApproveEL.Checked = False
                        Else
                            chkAutoApproveEL.Checked = True

                        End If
                        txtEmpPerDay.Text = rsTemp("StandardDayHours") & ""
                        txtEmpPerWeek.Text = rsTemp("StandardHours") & ""
                        If Not IsDBNull(rsTemp("AutoOTCheck")) Then
                            chkEmpAutoOvertime.Checked = (CBool(rsTemp("AutoOTCheck")) & "")
                        End If
                        ' Null dates clear their boxes; other dates are shown in the current
                        ' culture's date format.
                        If Not IsDBNull(rsTemp("EmpDateHired")) Then
                            Dim ldDate As Date = rsTemp("EmpDateHired")
                            txtHiredDate.Text = ldDate
                        Else
                            txtHiredDate.Text = ""
                        End If
                        If Not IsDBNull(rsTemp("EmpDateReleased")) Then
                            Dim ldDate As Date = rsTemp("EmpDateReleased")
                            txtReleaseDate.Text = ldDate
                        Else
                            txtReleaseDate.Text = ""
                        End If
                        If Not IsDBNull(rsTemp("EmpReminderDate")) Then
                            Dim ldDate As Date = rsTemp("EmpReminderDate")
                            txtReminderDate.Text = ldDate
                        Else
                            txtReminderDate.Text = ""
                        End If
                        If Not IsDBNull(rsTemp("EmpNextImpDate")) Then
                            Dim ldDate As Date = rsTemp("EmpNextImpDate")
                            txtNextReminderDate.Text = ldDate
                        Else
                            txtNextReminderDate.Text = ""
                        End If

                        txtEmpDetFName.Text = rsTemp("EmpContact") & ""
                        txtEmpRelation.Text = rsTemp("EmpContactRelation") & ""
                        ' The contact phone is set only when present, and the plain
                        ' gf_FormatPhoneNumber is used here rather than the session-driven
                        ' variant.
                        If Not IsDBNull(rsTemp("EmpContactPhone")) Then
                            txtEmpPh.Text = mdlWebUI.gf_FormatPhoneNumber(rsTemp("EmpContactPhone")) & ""
                        End If

                        ' The reminder checkboxes change only when their columns are not null.
                        ' Otherwise they keep their earlier state.
                        If Not IsDBNull(rsTemp("EmpReminderOnOff")) Then
                            chkEmpDate.Checked = CBool(rsTemp("EmpReminderOnOff")) & ""
                        End If
                        If Not IsDBNull(rsTemp("EmpReminderDate")) Then
                            Dim ldDate As Date = rsTemp("EmpReminderDate")
                            txtReminderDate.Text = ldDate
                        End If
                        If Not IsDBNull(rsTemp("EmpNextImpDate")) Then
                            Dim ldDate As Date = rsTemp("EmpNextImpDate")
                            txtNextReminderDate.Text = ldDate
                        End If
                        If Not IsDBNull(rsTemp("EmpLoadReminder")) Then
                            chkEmpRemind.Checked = CBool(rsTemp("EmpLoadReminder")) & ""
                        End If
                        ' A null LoginID or DefaultGroupID keeps the current text, which is the
                        ' reset's blank login or "All Vendors" when a reset ran first.
                        If Not IsDBNull(rsTemp("LoginID")) Then
                            txtLogin.Text = rsTemp("LoginID") & ""
                        End If
                        If Not IsDBNull(rsTemp("DefaultGroupID")) Then
                            txtVendorDefaultGroup.Text = rsTemp("DefaultGroupID") & ""
                        End If
                        txtEmpRemindMess.Text = rsTemp("EmpReminderMessage") & ""
                        txtEmpOther3.Text = rsTemp("EmpOther3") & ""
                        txtEmpOther4.Text = rsTemp("EmpOther4") & ""
                        txtEmpOther5.Text = rsTemp("EmpOther5") & ""
                        ' Converted with CStr so the account key matches the list's string values.
                        If Not IsDBNull(rsTemp("APAccountID")) Then ddAccountsPayable.SelectedValue = CStr(rsTemp("APAccountID"))
                    End If

                    ' The reader is closed before the second query runs on the same connection
                    ' object. The Finally block also handles the path where an exception skips
                    ' this line.
                    Call mdlGProc.gp_CloseReader(rsTemp)


                    Dim lcSQLText As String


                    ' A vendor counts as a web user when a WebUsers row exists for both the
                    ' session's product code and this ID.
                    lcSQLText = "SELECT EmployeeID FROM WebUsers WHERE " & _
                     " WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" _
                      & pID.Replace("'", "''") & "';"

                    Dim lcQuery As String = mdlGDataAccess.gf_ExecuteQueryScalar(lcSQLText, Session("cnGlobal"))
                    ' An empty scalar result means no matching row, so the box is unchecked. Any
                    ' returned ID checks it.
                    If lcQuery = "" Then
                        chkWebUser.Checked = False
                    Else
                        chkWebUser.Checked = True
                    End If

                Catch ex As Exception
                    ' A failure in either query goes to gp_ExceptionHandler. Controls already
                    ' filled keep their new values, and the rest stay as before.
                    gp_ExceptionHandler(ex, False, "")
                Finally
                    ' Runs on every path, so the reader is closed even when a query or conversion
                    ' throws.
                    Call mdlGProc.gp_CloseReader(rsTemp)
                    lcSQL = Nothing
                    lcEmpDesc = Nothing
                End Try

            End If

        End If

    End Sub





#End Region


#End Region

End Class
